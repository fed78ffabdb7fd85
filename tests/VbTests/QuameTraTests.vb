' Drives the updater's startup and its download grid against a local test server created on a
' fresh configuration folder. The first test writes an update list holding product version 7.0 and
' points the process-wide default web proxy at the server before checking connectivity. The second
' builds a list whose two entries share one URL, but only the first carries the real SHA-1 of
' setup.exe, and then downloads everything from the grid. Both tests replace the static
' QuameTra.Main.MainObject, and each stops its server in Finally.
Imports System.IO
Imports System.Net
Imports Lorvivex.Actualizar.LibreriaBase
Imports QuameTra
Imports Xunit

<Collection("Actualizador")>
Public Class QuameTraTests

    <Fact>
    Public Sub Startup_ChecksConnectivityAndDownloadsTheUpdateList()
        Dim dir = NuevaConfiguracion()
        File.WriteAllText(Path.Combine(dir, "lorvivex-updates.xml"), "<updates>" & Producto("lorvivex.updater", "7.0", "s", "h") & "</updates>")
        Dim srv = Servidor(dir)
        ' Kept so the Finally can restore the process-wide proxy for tests that run afterwards.
        Dim proxy = WebRequest.DefaultWebProxy
        Try
            ' Requests to this machine (other tests' servers) go on without the proxy.
            WebRequest.DefaultWebProxy = New WebProxy($"http://127.0.0.1:{srv.Port}", True)
            QuameTra.Main.MainObject = New MainClass()

            Assert.True(QuameTra.Main.MainObject.CheckConnectivity())
            Assert.Equal("7.0", New UpdatesInfo().FindProduct("lorvivex.updater", "").Version)
        Finally
            WebRequest.DefaultWebProxy = proxy
            srv.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub Grid_DownloadAll_KeepsOnlyTheUpdateWhoseHashMatches()
        Dim dir = NuevaConfiguracion()
        Dim srv = Servidor(dir)
        Try
            Dim url = $"http://127.0.0.1:{srv.Port}/setup.exe"
            Dim lista = Path.Combine(dir, "lista.xml")
            File.WriteAllText(lista, "<updates>" & Producto("lorvivex.updater", "2.0", url, New ClsHash().ComputeSha1(Path.Combine(dir, "setup.exe"))) &
                                     Producto("lorvivex.agente", "1.0", url, "0000") & "</updates>")
            QuameTra.Main.MainObject = New MainClass With {.UpdatesInfo = New UpdatesInfo(lista)}

            Using form As New MainUpdater
                form.Show()
                Dim filas = form.GridProductos.Rows.Cast(Of DataGridViewRow)
                Assert.Equal({"Actualizaciones Lorvivex", "Agente de licencias"}, filas.Select(Function(r) CStr(r.Cells(0).Value)))

                form.CmdDescargarTodo.PerformClick()

                ' Statuses are read from the available-version column once the download has
                ' finished.
                Dim estado = filas.Select(Function(r) CStr(r.Cells(form.AvailableVersionColumn.Name).Value)).ToList
                Assert.Equal("Descargado", estado(0))
                Assert.Contains("no coincide con su hash", estado(1))
            End Using
        Finally
            srv.Stop()
        End Try
    End Sub

End Class
