' Declares the operations the agent calls on the licence web service. ServiceFactory builds a
' channel for this interface over BasicHttpBinding and wraps it so each call runs on a pool
' thread. WCF builds each SOAP action from the contract namespace, the contract name set in
' ServiceContract and the method name, and it wraps arguments in elements named after the
' parameters, so renaming either breaks the match with the service.
Imports System.ServiceModel
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main

Namespace Global.Lorvivex.LicenseManagementSystem.ServiceProxy

    ''' <summary>
    ''' Client side of the licence web service's contract (same operations, parameter names and
    ''' wire names as the service's IMasterLicensesWebservice).
    ''' </summary>
    <ServiceContract(Name:="IMasterLicensesWebservice")>
    Public Interface IMasterLicensesWebservice
        ''' <summary>
        ''' Returns the licence file as raw bytes, and ServiceFactory's binding raises
        ''' MaxReceivedMessageSize to Integer.MaxValue, so large arrays here and from
        ''' SearchPackagesForPrinting are not rejected.
        ''' </summary>
        <OperationContract()> Function GetLicenseFile(Computers As POCOComputers, Agents As POCOVersions) As Byte()
        <OperationContract()> Function GetDisplayLists() As POCODisplaylistsview()
        <OperationContract()> Function RecoveryClientData(Client As POCOClients, CurrentUser As POCOUsers) As POCOClients
        <OperationContract()> Function GetComputersByClientCIF(Client As POCOClients) As POCOComputers()
        <OperationContract()> Function MakeRequests(Computer As POCOComputers, Untrustedclient As POCOUntrustedclients, RequestList As POCORequests()) As POCOResponseToRequest()
        <OperationContract()> Function LoginDistributor(Distributor As POCODistributors) As POCODistributors
        <OperationContract()> Function LoginAdmin(Administrator As POCOAdminlorvivex) As POCOAdminlorvivex
        <OperationContract()> Function Ping(PingInformation As Ping) As AgentServiceConfiguration
        <OperationContract()> Function MainRequestAgent(RequestData As RequestFromAgentInformation, UntrustedClient As POCOUntrustedclients) As POCOResponseToRequest
        <OperationContract()> Function BackwardcompatibilityProcess(Computer As POCOComputers, OldIdUniques As String(), VersionId As Integer, ModeId As Integer, AgentId As Integer, ExtraData As String) As String
        <OperationContract()> Function SearchPackagesForPrinting(Administrator As POCOAdminlorvivex, Cif As String, idProduct As Integer, ClientName As String) As Byte()
        ''' <summary>
        ''' Subs without IsOneWay are still request-reply, so the caller waits for the service's
        ''' empty reply and a service fault reaches it, as with ComputerChangeIdUnique.
        ''' </summary>
        <OperationContract()> Sub SetPackageAsPrinted(Administrator As POCOAdminlorvivex, IdPackage As Integer, sendToClientDate As Date?)
        <OperationContract()> Function CheckService() As Boolean
        <OperationContract()> Function LoginClient(pocoUser As POCOClients) As Boolean
        <OperationContract()> Function GetLastUpdateAgent() As POCOAgentupdates
        <OperationContract()> Function GetServiceStatus(user As POCOAdminlorvivex) As String()
        <OperationContract()> Sub ComputerChangeIdUnique(oldIdUnique As String, newIdUnique As String, currentUser As POCOUsers)
    End Interface

End Namespace
