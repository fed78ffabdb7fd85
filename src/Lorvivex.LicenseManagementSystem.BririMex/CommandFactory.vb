''' <summary>
''' Turns a command name, in any letter case, into a new instance of the matching BaseCommand
''' subclass. AvailableCommands lists every accepted name and alias, and BaseCommand.Validate checks
''' names against it. Each entry in that list has a matching Case in GetCommand, and the two must be
''' kept in step. For example, "cu" is upper-cased to "CU" and yields a CheckUpdateCommand.
''' </summary>
Public Module CommandFactory

    ''' <summary>
    ''' Entries are upper case because both GetCommand and BaseCommand.Validate upper-case the
    ''' incoming name before comparing.
    ''' </summary>
    Public Property AvailableCommands As New List(Of String) From {"HELP", "H", "DELLICFILE", "DELETELICENSEFILE", "DLF", _
                                                                 "DELCLIFILE", "DCF", "DELETECLIENTFILE", "DELDISFILE", "DDF", "DELETEDISTRIBFILE", _
                                                                 "CHECKUPDATE", "CU", "MAKEUPDATE", "MU", "SHOWAGENTVERSION", "VER", "FORCEPING", "F", _
                                                                 "CHECKAGENTSERVICE", "CAS", "CHECKIDPC", "ID"}

    Public Function GetCommand(ByVal CommandName As String) As BaseCommand

        ' ToUpper is called directly on the argument, so the name must not be Nothing.
        Select Case CommandName.ToUpper

            Case "HELP", "H"
                Return New HelpCommand

            Case "DELLICFILE", "DLF", "DELETELICENSEFILE"
                Return New DelLicenseFileCommand

            Case "DELCLIFILE", "DCF", "DELETECLIENTFILE"
                Return New DelClientFileCommand

            Case "DELDISFILE", "DDF", "DELETEDISTRIBFILE"
                Return New DelDistribFileCommand

            Case "CHECKUPDATE", "CU"
                Return New CheckUpdateCommand

            Case "MAKEUPDATE", "MU"
                Return New MakeUpdateCommand

            Case "SHOWAGENTVERSION", "VER"
                Return New ShowAgentVersionCommand

            Case "FORCEPING", "F"
                Return New ForcePingCommand

            Case "CHECKAGENTSERVICE", "CAS"
                Return New CheckAgentServiceCommand

            Case "CHECKIDPC", "ID"
                Return New ReadIDUniqueCommand

            ' Unknown names return Nothing, so callers must check the result before calling
            ' Validate or Execute.
            Case Else
                Return Nothing

        End Select

    End Function

End Module
