' Exposes server information as a typed IServerInformationResponse.
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces

Public Interface IInformationController

    Function ServerInformation() As IServerInformationResponse

End Interface
