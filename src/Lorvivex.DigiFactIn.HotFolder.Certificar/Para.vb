''' <summary>
''' Shared holder of the parsed command-line values for the whole process.
''' </summary>
Public Class Para

    Public Shared ProcesarParametros As New ProcesarParametros

End Class
