' Declares the remote service operations: downloading and saving the license file, fetching
' display lists, and looking up clients, computers and distributors. It also covers sending
' request lists or automatic requests, logging in a client, the compatibility process, and
' changing a computer's unique id. All contract types come from the service proxy namespaces
' imported here.
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts

Public Interface IWebServicesController

    ''' <summary>
    ''' Returns only a success flag, while the bytes to persist go through TrySaveLicenseFile.
    ''' </summary>
    Function TryDownloadLicenseFile() As Boolean
    Sub TrySaveLicenseFile(bytearray As Byte())
    Function TryDownloadDisplayLists() As IEnumerable(Of POCODisplaylistsview)
    Function GetClientData(Cif As String, UserName As String, Passwd As String) As POCOClients
    Function GetComputersByClientCif(Cif As String) As IEnumerable(Of POCOComputers)
    Function GetDistributor(Distributor As POCODistributors) As POCODistributors
    ''' <summary>
    ''' Sends a batch of requests with the computer and untrusted client records, and gets back a
    ''' list of responses.
    ''' </summary>
    Function SendRequestList(POCOComputers As POCOComputers, UntrustedClient As POCOUntrustedclients, ListOfRequest As List(Of POCORequests)) As List(Of POCOResponseToRequest)
    Function MakeAnAutomaticRequest(RequestData As RequestFromAgentInformation, UClient As POCOUntrustedclients) As POCOResponseToRequest
    Function LoginClient(ClientName As String, ClientPassword As String) As Boolean
    Function StartCompatibilityProcess(VersionId As Integer, ModeId As Integer, ExtraData As String) As String
    Sub ComputerChangeIdUnique(oldIdUnique As String, newIdUnique As String, ClientUserName As String, ClientPassword As String)

End Interface
