Imports System.IO
Imports Lorvivex.DigiFactIn.HotFolder.Config

''' <summary>
''' The hot-folder watcher that the console (034) starts with a profile's file: each PDF that appears in the
''' profile's folder, or below it, is handed to the certifier (043) beside this program with the hot-folder token.
''' </summary>
Module Vigilante
    Private Const Token As String = "/token-digifactin.digitalizar.HotFolder"
    Private ReadOnly Certificador As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Lorvivex.DigiFactIn.HotFolder.Certificar.exe")

    Sub Main(Args As String())
        Dim Configuracion As String = Args(0)
        Dim Conf As HotFolderConfig = New FactoriaHotFolderConfig().ObtenerConfiguracionArchivo(Configuracion)
        Using Carpeta As New FileSystemWatcher(Conf.RutaCarpetaMonitorizar, "*.pdf") With {.IncludeSubdirectories = True}
            AddHandler Carpeta.Created, Sub(s, e) Certificar(e.FullPath, Configuracion)
            AddHandler Carpeta.Renamed, Sub(s, e) Certificar(e.FullPath, Configuracion)
            Carpeta.EnableRaisingEvents = True
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
        End Using
    End Sub

    ' Waits while the scanner still writes the file; the certifier reads "*" as a space.
    Private Sub Certificar(Pdf As String, Configuracion As String)
        For Intento As Integer = 1 To 30
            Try
                Using File.Open(Pdf, FileMode.Open, FileAccess.Read, FileShare.None)
                End Using
                Exit For
            Catch ex As IOException
                Threading.Thread.Sleep(1000)
            End Try
        Next
        Process.Start(Certificador, String.Join(" ", {Pdf, Configuracion, Token}.Select(Function(a) """" & a.Replace(" ", "*") & """")))
    End Sub
End Module
