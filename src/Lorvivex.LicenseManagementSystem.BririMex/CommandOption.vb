''' <summary>
''' Holds one command-line option and its parameters. Validate returns an empty string when the
''' option has a name and enough parameters.
''' </summary>
Public Class CommandOption

    Public Property OptionName As String

    Public Property OptionParams As New List(Of String)

    Public Property RequiredParams As Integer = 0


    Public Function Validate() As String

        Dim ErrorList As String = String.Empty

        If String.IsNullOrEmpty(OptionName) Then
            ErrorList = "El nombre de la opción no puede ser nulo ni vacío"
            Return ErrorList
        End If

        ' For example, RequiredParams 2 with one parameter gives "Se requieren 2 Parametros y se
        ' han suministrado 1".
        If OptionParams.Count < RequiredParams Then
            ErrorList = "Se requieren " & CStr(RequiredParams) & " Parametros y se han suministrado " & OptionParams.Count
            Return ErrorList
        End If

        Return ErrorList

    End Function

End Class
