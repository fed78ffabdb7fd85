Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts

''' <summary>
''' Exposes the POCOUntrustedclients record edited by this form.
''' </summary>
Public Interface IfrmUntrustedClientData

    Property CurrentItem() As POCOUntrustedclients

End Interface
