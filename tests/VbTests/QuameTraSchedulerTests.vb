Imports System.IO
Imports Lorvivex.Actualizar.LibreriaBase
Imports Xunit

<Collection("Actualizador")>
Public Class QuameTraSchedulerTests

    <Fact>
    Public Sub Scheduler_RunsADueTaskOnItsTimer()
        Dim dir = NuevaConfiguracion()
        File.WriteAllText(UpdatesInfo.DefaultPath, "<updates><ilorvivex-tasks><ilorvivex-task name='ChangeInstallationGuidTask' selective='false'/></ilorvivex-tasks></updates>")
        Dim ini = Path.Combine(dir, "Datos", "ConfiguracionGeneral.ini")

        Using form As New QuameTra.Scheduler.Planificador
            form.Show()
            Dim limite = DateTime.Now.AddSeconds(30)
            While Not File.Exists(ini) AndAlso DateTime.Now < limite
                Application.DoEvents()
                Threading.Thread.Sleep(100)
            End While
        End Using

        Assert.Matches("installation-guid=\{[0-9A-F-]{36}\}", File.ReadAllText(ini))
    End Sub

End Class
