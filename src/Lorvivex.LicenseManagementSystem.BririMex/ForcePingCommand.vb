' Restarts the service found by CheckAgentServiceCommand.FindAgentService, stopping it first when
' it is running. It returns True only once the service reaches Running.
Imports System.ServiceProcess
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

''' <summary>
''' Restarts the agent's service, which then contacts the licence server.
''' </summary>
Public Class ForcePingCommand
    Inherits BaseCommand

    Public Sub New()
        CommandName = "ForcePing"
        MinOptions = 0
    End Sub

    Public Overrides Function Execute() As Boolean
        Dim Service As ServiceController = CheckAgentServiceCommand.FindAgentService()
        If IsNothing(Service) Then
            Console.WriteLine("El servicio agente no está instalado en el equipo")
            Return False
        End If
        Try
            ' A service in any state other than Running is started directly; a running one is
            ' stopped first because Start throws on a running service.
            If Service.Status = ServiceControllerStatus.Running Then
                Service.Stop()
                ' WaitForStatus throws a timeout exception after 30 seconds, and the catch below
                ' reports it and returns False.
                Service.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30))
            End If
            Service.Start()
            Service.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(30))
            Console.WriteLine("Servicio agente reiniciado")
            Return True
        Catch ex As Exception
            Console.WriteLine("No se ha podido reiniciar el servicio agente: " & ex.Message)
            Return False
        End Try
    End Function

End Class
