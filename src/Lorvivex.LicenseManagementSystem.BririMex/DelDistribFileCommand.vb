Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

''' <summary>
''' Forgets the distributor's user and password that the agent keeps (Distributor.bin).
''' </summary>
Public Class DelDistribFileCommand
    Inherits BaseCommand

    Public Sub New()
        CommandName = "DelDisFile"
        MinOptions = 0
    End Sub

    Public Overrides Function Execute() As Boolean
        Return DelClientFileCommand.DeleteFiles(AgentConfig.Instance.DistributorFilePathList)
    End Function

End Class
