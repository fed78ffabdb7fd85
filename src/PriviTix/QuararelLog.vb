''' <summary>
''' Passes the server message unchanged to the shared Log routine.
''' </summary>
Public Class QuararelLog
    Public Shared Sub LogServidor(ByVal Cadena As String)
        Log(Cadena)
    End Sub
End Class
