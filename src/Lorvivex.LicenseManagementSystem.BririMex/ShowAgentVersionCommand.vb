' Prints the version and file location of the assembly that defines AgentConfig, together with the
' agent id from the shared AgentConfig instance.
Imports System.ServiceProcess
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

''' <summary>
''' Shows the version of the installed agent.
''' </summary>
Public Class ShowAgentVersionCommand
    Inherits BaseCommand

    Public Sub New()
        CommandName = "ShowAgentVersion"
        MinOptions = 0
    End Sub

    Public Overrides Function Execute() As Boolean
        Dim AgentAssembly = GetType(AgentConfig).Assembly
        Console.WriteLine("obmezaAgent " & AgentAssembly.GetName().Version.ToString & " (Id de agente " & AgentConfig.Instance.IDAgent & ")")
        Console.WriteLine(AgentAssembly.Location)
        Return True
    End Function

End Class
