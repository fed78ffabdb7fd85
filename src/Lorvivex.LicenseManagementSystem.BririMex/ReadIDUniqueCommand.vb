Imports System.ServiceProcess
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

''' <summary>
''' Shows the unique id of this computer that the licences are bound to.
''' </summary>
Public Class ReadIDUniqueCommand
    Inherits BaseCommand

    Public Sub New()
        CommandName = "CheckIdPC"
        MinOptions = 0
    End Sub

    Public Overrides Function Execute() As Boolean
        Console.WriteLine("ID única del equipo: " & AgentConfig.Instance.IdUniqueComputer)
        Return True
    End Function

End Class
