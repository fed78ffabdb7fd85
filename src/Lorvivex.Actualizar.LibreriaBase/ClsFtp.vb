Imports System.Net

''' <summary>
''' Downloads a file from an ftp:// or http(s):// address through WebClient.
''' </summary>
Public Class ClsFtp

    ''' <summary>
    ''' Empty user name: anonymous. On failure mensaje gets the error and False is returned.
    ''' </summary>
    Public Function DownloadFromFtp(ByVal url As String, ByVal destino As String, ByRef mensaje As String,
                                    ByVal usuario As String, ByVal password As String) As Boolean
        Try
            Using wc As New WebClient
                If Not String.IsNullOrEmpty(usuario) Then wc.Credentials = New NetworkCredential(usuario, password)
                wc.DownloadFile(url, destino)
            End Using
            Return True
        Catch ex As Exception
            mensaje = "Error descargando " & url & ": " & ex.Message
            SimpleLog.Log(mensaje)
            Return False
        End Try
    End Function

End Class
