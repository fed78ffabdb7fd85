' Fills a server-information response from host detection: a fresh ServerInformation is created on
' each call, and its six environment flags are copied onto a new ServerInformationResponse.
Imports Lorvivex.LicenseManagementSystem.Misc.Main

Namespace Controllers
Public Class InformationController
    Implements IInformationController

    Public Function ServerInformation() As Interfaces.IServerInformationResponse Implements IInformationController.ServerInformation
        Dim Response As Interfaces.IServerInformationResponse _
        = New Main.ServerInformationResponse

        Dim ServerInfo As ServerInformation _
            = New ServerInformation

        ' OtherData is never set here, so AttentionRequired on the returned object depends only on
        ' these six copied flags.
        Response.RunningInApache = ServerInfo.RunningInApache
        Response.RunningInAServerOS = ServerInfo.RunningInAServerOS
        Response.RunningInCitrix = ServerInfo.RunningInCitrix
        Response.RunningInIIS = ServerInfo.RunningInIIS
        Response.RunningInRDP = ServerInfo.RunningInRDP
        Response.RunningInTerminalServer = ServerInfo.RunningInTerminalServer

        Return Response
    End Function


End Class
End Namespace
