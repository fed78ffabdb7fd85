''' <summary>
''' Forwards a message to the text log, falling back to the console.
''' </summary>
Public Class QuararelLog
    Public Sub New()

    End Sub

    Public Shared Sub LogServidor(Cadena As String)
        Try
            Log(Cadena)
        Catch
            Console.WriteLine(Cadena & vbNewLine)
        End Try
    End Sub

End Class
