' Asks a licensing agent whether a program may run. Comprobar checks its inputs, creates a new
' agent on each call, and passes the program name and three numeric ids to one remote function as
' strings. It returns that function's Response. Any failure gives False and leaves the exception
' message in ultimoError.
Imports Lorvivex.LicenseManagementSystem.ZaldaRen

Public Class ScanDocLicControlador
    Const NombreMetodo As String = "CanIRun"
    Public ultimoError As String
    Sub New()
        ultimoError = ""
    End Sub
    Private Function CreateAgent() As Lorvivex.LicenseManagementSystem.ZaldaRen.Main.Agent
        Return New Lorvivex.LicenseManagementSystem.ZaldaRen.Main.Agent()
    End Function
    ''' <summary>
    ''' Negative ids or an empty name return False without contacting the agent. ultimoError is set
    ''' only when an exception occurs, so after a later successful call it can still hold an older
    ''' message.
    ''' </summary>
    Function Comprobar(versionId As Integer, MayorVersion As Integer, ModeId As Integer, ProgramName As String) As Boolean
        If versionId < 0 OrElse MayorVersion < 0 OrElse ModeId < 0 OrElse String.IsNullOrEmpty(ProgramName) Then
            Return 0
        End If

        Try
            Dim codeResponse As Object
            Dim oAgent As Object = CreateAgent()
            Dim codeParams As List(Of String) = New List(Of String)

            codeParams.Add(ProgramName)
            codeParams.Add(versionId.ToString())
            codeParams.Add(MayorVersion.ToString())
            codeParams.Add(ModeId.ToString())
            codeResponse = oAgent.InvokeFunction(NombreMetodo, codeParams.ToArray())

            Return codeResponse.Response

        Catch ex As Exception
            ultimoError = ex.Message
            Return 0
        End Try
    End Function
End Class
