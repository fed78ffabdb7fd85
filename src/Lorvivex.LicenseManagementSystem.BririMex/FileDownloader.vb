Public Class FileDownloader

    Public Property SourcePath As String
    Public Property DestinationPath As String

    Public Function DownloadFile() As Boolean

        Dim MyUri As Uri

        Try
            'comprobamos que la ubicación es correcta.
            MyUri = New Uri(SourcePath)
            'Si ya existe el archivo lo borramos
            If System.IO.File.Exists(DestinationPath) Then
                System.IO.File.Delete(DestinationPath)
            End If
            ' Descargar archivo al destino.
            My.Computer.Network.DownloadFile(MyUri, DestinationPath)
        Catch
            Return False
        End Try


        Return True

    End Function

End Class
