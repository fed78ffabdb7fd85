''' <summary>
''' Base class for the console commands. Subclasses set CommandName, MinOptions and AvailableOptions
''' in their constructors and implement Execute. Options holds the options that were actually
''' supplied. Validate runs its checks in a fixed order: the name is present, the name is a known
''' command, there are enough options, each option name is accepted, and each option passes its own
''' Validate. It returns the message of the first check that fails, or an empty string when all of
''' them pass.
''' </summary>
Public MustInherit Class BaseCommand

    Public Property CommandName As String

    Public Property Options As New List(Of CommandOption)

    Public Property AvailableOptions As New List(Of String)

    Public Property MinOptions As Integer = 0


    Public MustOverride Function Execute() As Boolean

    Public Overridable Function Validate() As String

        Dim ErrorList As String = String.Empty

        If String.IsNullOrEmpty(CommandName) Then
            ErrorList = "Es necesario un nombre para el comando"
            Return ErrorList
        End If

        ' CommandName is upper-cased before the lookup, so "DelLicFile" matches the "DELLICFILE"
        ' entry in CommandFactory.AvailableCommands.
        If Not CommandFactory.AvailableCommands.Contains(CommandName.ToUpper) Then
            ErrorList = "El comando " & CommandName & " no se admite, al menos en esta versión del programa"
            Return ErrorList
        End If

        If Options.Count < MinOptions Then
            ErrorList = "No ha indicado todas las opciones necesarias para la ejecución del comando: " & CommandName
            Return ErrorList
        End If


        'Comprobamos que las opciones son admitidas por el comando
        For Each UserOption As CommandOption In Options
            ' Only the user's option name is upper-cased, so entries in AvailableOptions must be
            ' stored in upper case, as HelpCommand does with "CLEAN".
            If Not AvailableOptions.Contains(UserOption.OptionName.ToUpper) Then
                ErrorList = "La opcion " & UserOption.OptionName & " para el comando " & CommandName & " no se admite o se desconoce."
                Return ErrorList
            End If
        Next

        'Comprobamos que las opciones son válidas
        For Each UserOption As CommandOption In Options

            ' Per-option checks start only after every option name has been accepted, so an
            ' unknown option is reported before any parameter-count problem.
            Dim CurrentOptionError As String = UserOption.Validate

            If CurrentOptionError <> String.Empty Then
                ErrorList = "La opción " & UserOption.OptionName & " No es correcta, se ha encontrado el siguiente problema" & Environment.NewLine
                ErrorList = ErrorList & vbTab & " -" & CurrentOptionError
                Return ErrorList
            End If

        Next

        ' Reaching this line means ErrorList is still String.Empty, which signals that the command
        ' is valid.
        Return ErrorList

    End Function


End Class
