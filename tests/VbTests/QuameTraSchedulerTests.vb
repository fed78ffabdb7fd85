' These tests run scheduler tasks of QuameTra in two ways: through the Planificador form, which is
' shown and pumped with DoEvents until a result file appears or a time limit passes, or directly
' through subclasses that expose DoRealWork. Network traffic is sent to a local server by
' replacing WebRequest.DefaultWebProxy, which is put back in a Finally block along with any
' registry key the test created. Every test starts from NuevaConfiguracion. Where the timer
' decides what runs, the test writes UpdatesInfo.DefaultPath to list the one task it wants.
Imports System.IO
Imports Lorvivex.Actualizar.LibreriaBase
Imports Xunit

<Collection("Actualizador")>
Public Class QuameTraSchedulerTests

    <Fact>
    Public Sub Scheduler_RunsADueTaskOnItsTimer()
        Dim dir = NuevaConfiguracion()
        ' Only ChangeInstallationGuidTask is listed, with selective set to false, so it is the
        ' task the timer runs.
        File.WriteAllText(UpdatesInfo.DefaultPath, "<updates><ilorvivex-tasks><ilorvivex-task name='ChangeInstallationGuidTask' selective='false'/></ilorvivex-tasks></updates>")
        Dim ini = Path.Combine(dir, "Datos", "ConfiguracionGeneral.ini")

        ' The form's timer fires only while messages are pumped, so the loop calls DoEvents until
        ' the ini appears or 30 seconds pass. Disposing the form stops it before the assertion
        ' reads the file.
        Using form As New QuameTra.Scheduler.Planificador
            form.Show()
            Dim limite = DateTime.Now.AddSeconds(30)
            While Not File.Exists(ini) AndAlso DateTime.Now < limite
                Application.DoEvents()
                Threading.Thread.Sleep(100)
            End While
        End Using

        ' Thirty-six characters of upper-case hex digits and hyphens inside braces is the
        ' registry-style GUID form.
        Assert.Matches("installation-guid=\{[0-9A-F-]{36}\}", File.ReadAllText(ini))
    End Sub

    <Fact>
    Public Sub DigiGenTask_SendsItsReportToTheMensajeroThroughTheProxy()
        NuevaConfiguracion()
        LicenceAgentEnvironment.Prepare()
        File.WriteAllText(UpdatesInfo.DefaultPath, "<updates><ilorvivex-tasks><ilorvivex-task name='ArchivosDigGenTask' selective='false'/></ilorvivex-tasks></updates>")
        Dim clave = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\LorvivexDigigen_is1"
        ' Uninstall key with DisplayVersion 4.2.1; DeleteSubKeyTree with False does not throw if
        ' the key is already gone.
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey(clave).SetValue("DisplayVersion", "4.2.1")
        Dim datos = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex")
        Directory.CreateDirectory(datos)
        File.Delete(Path.Combine(datos, "QuameTra", "Data", "DigiGenConfInfo.xml")) ' a report not sent yet
        Dim mensajes = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "men_" & Guid.NewGuid.ToString("N"))).FullName
        ' Next excludes its upper bound, so the port falls between 20000 and 39999.
        Dim puerto = New Random().Next(20000, 40000)
        Dim servidor As New Mensajero.Servidor(puerto, mensajes)
        servidor.Iniciar()
        Dim proxy = Net.WebRequest.DefaultWebProxy
        Try
            ' As http_proxy does for the program: the service's own address goes through the stand-in.
            Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:" & puerto)
            Using form As New QuameTra.Scheduler.Planificador
                form.Show()
                Dim limite = DateTime.Now.AddSeconds(40)
                ' Waits up to 40 seconds for the server to record a file named with
                ' _EnviarMensajeSync_.
                While Directory.GetFiles(mensajes, "*_EnviarMensajeSync_*").Length = 0 AndAlso DateTime.Now < limite
                    Application.DoEvents()
                    Threading.Thread.Sleep(100)
                End While
            End Using
        Finally
            Net.WebRequest.DefaultWebProxy = proxy
            servidor.Detener()
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(clave, False)
        End Try
        ' Single also requires that exactly one message reached the server.
        Assert.Contains("archivos-digigen-v1", File.ReadAllText(Directory.GetFiles(mensajes, "*_EnviarMensajeSync_*").Single()))
    End Sub

    <Fact>
    Public Sub DigiGenTask_ResendsAReportTheMensajeroDidNotTake()
        NuevaConfiguracion()
        LicenceAgentEnvironment.Prepare()
        Dim clave = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\LorvivexDigigen_is1"
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey(clave).SetValue("DisplayVersion", "4.2.1")
        Dim datos = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex")
        Directory.CreateDirectory(datos)
        File.Delete(Path.Combine(datos, "QuameTra", "Data", "DigiGenConfInfo.xml"))
        Dim mensajes = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "men_" & Guid.NewGuid.ToString("N"))).FullName
        Dim puerto = New Random().Next(20000, 40000)
        Dim proxy = Net.WebRequest.DefaultWebProxy
        Dim tarea As New DigiGenEnPrueba
        Try
            Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:" & puerto)
            ' Record.Exception absorbs whatever the unreachable server causes, so the test
            ' continues to the second run.
            Record.Exception(Sub() tarea.Ejecutar()) ' the service is not up yet: the report is not taken
            Dim servidor As New Mensajero.Servidor(puerto, mensajes)
            servidor.Iniciar()
            Try
                ' The single recorded message shows that this run sent the report the first run
                ' could not deliver.
                tarea.Ejecutar() ' next run, the service is back and the sources have not changed
            Finally
                servidor.Detener()
            End Try
        Finally
            Net.WebRequest.DefaultWebProxy = proxy
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(clave, False)
        End Try
        Assert.Contains("archivos-digigen-v1", File.ReadAllText(Directory.GetFiles(mensajes, "*_EnviarMensajeSync_*").Single()))
    End Sub

    ''' <summary>
    ''' Calling DoRealWork through this subclass runs one pass of the task at once, without waiting
    ''' for the scheduler's timer.
    ''' </summary>
    Private Class DigiGenEnPrueba
        Inherits QuameTra.Scheduler.ArchivosDigGenTask
        Sub Ejecutar()
            DoRealWork()
        End Sub
    End Class

    <Fact>
    Public Sub AdditionalFilesTask_LeavesNoTemporaryList()
        Dim dir = NuevaConfiguracion()
        Directory.CreateDirectory(Path.Combine(dir, "instalar", "Archivos_Adicionales"))
        File.WriteAllText(Path.Combine(dir, "archivos-adicionales.xml"), "<ARCHIVOS_ADICIONALES/>")
        Dim srv = Servidor(dir)
        Dim proxy = Net.WebRequest.DefaultWebProxy
        ' Any XML file in the temp folder that is not in this snapshot must have been created
        ' during the run.
        Dim antes = Directory.GetFiles(Path.GetTempPath(), "*.xml")
        Try
            ' With BypassOnLocal set to True, requests for local addresses skip the proxy, and
            ' everything else goes through the server on srv.Port.
            Net.WebRequest.DefaultWebProxy = New Net.WebProxy($"http://127.0.0.1:{srv.Port}", True)
            Call New ArchivosAdicionalesEnPrueba().Ejecutar()

            Assert.Empty(Directory.GetFiles(Path.GetTempPath(), "*.xml").Except(antes))
        Finally
            Net.WebRequest.DefaultWebProxy = proxy
            srv.Stop()
        End Try
    End Sub

    Private Class ArchivosAdicionalesEnPrueba
        Inherits QuameTra.Scheduler.ArchivosAdicionalesTask
        Sub Ejecutar()
            DoRealWork()
        End Sub
    End Class

End Class
