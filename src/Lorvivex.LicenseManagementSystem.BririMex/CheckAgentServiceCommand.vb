' Looks the agent's service up by name among the services ServiceController lists. It prints
' whether that service was found and returns the answer as the command result. ForcePingCommand
' reuses the same lookup.
Imports System.ServiceProcess
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

''' <summary>
''' Tells whether the agent's Windows service is installed on this computer.
''' </summary>
Public Class CheckAgentServiceCommand
    Inherits BaseCommand

    Friend Const AgentServiceName As String = "obmezaAgent"

    Public Sub New()
        CommandName = "CheckAgentService"
        MinOptions = 0
    End Sub

    Public Overrides Function Execute() As Boolean
        Dim Installed As Boolean = Not IsNothing(FindAgentService())
        Console.WriteLine(If(Installed, "El servicio agente está instalado en el equipo", "El servicio agente no está instalado en el equipo"))
        Return Installed
    End Function

    Friend Shared Function FindAgentService() As ServiceController
        Try
            ' The name match ignores case. Any exception while listing services yields Nothing, so
            ' callers see the same result as when the service is absent.
            Return ServiceController.GetServices().FirstOrDefault(Function(s) s.ServiceName.Equals(AgentServiceName, StringComparison.OrdinalIgnoreCase))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
