' Wraps the remote master-licenses web service for the agent. Each operation gets a fresh client
' from the service factory, makes one remote call and passes the client to CloseAndDispose, so no
' client is kept between calls. Agent identity, meaning IDAgent and IdUniqueComputer, comes from
' the AgentConfig singleton. The license download fetches the file bytes and hands them to
' TrySaveLicenseFile, which writes them to every configured destination. Only the download and
' save paths swallow exceptions; the remaining calls let service errors reach the caller.
Imports System.IO
Imports Microsoft.Practices.Unity
Imports Lorvivex.LicenseManagementSystem.Misc
Imports Lorvivex.LicenseManagementSystem.Misc.Main
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main
Imports Lorvivex.LicenseManagementSystem.ServiceProxy
Imports co = Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts
Imports com = Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main

Namespace Controllers
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class WebServicesController
    Implements IWebServicesController

    ''' <summary>
    ''' Set once by either constructor and used by every method to create and release service
    ''' clients.
    ''' </summary>
    Private ReadOnly _ServiceFactory As IServiceFactory

    ''' <summary>
    ''' The parameterless form pulls the factory from the agent's Unity container, so that container
    ''' must be configured before this controller is built.
    ''' </summary>
    Sub New()
        _ServiceFactory = AgentIoC.Container.Resolve(Of IServiceFactory)
    End Sub

    ''' <summary>
    ''' Uses the supplied factory instead of the container.
    ''' </summary>
    Sub New(ServiceFactory As IServiceFactory)
        _ServiceFactory = ServiceFactory
    End Sub

    ''' <summary>
    ''' Returns False if the service returns Nothing or if any step throws, including a non-numeric
    ''' IDAgent in Integer.Parse. It returns True only after the bytes were handed to
    ''' TrySaveLicenseFile, which does not report per-file failures.
    ''' </summary>
    Public Function TryDownloadLicenseFile() As Boolean Implements IWebServicesController.TryDownloadLicenseFile
        Try
            Dim MasterLicensesWebservice = _ServiceFactory.CreateMasterLicensesWebservice
            Dim ConfigLicenseVersion = New co.POCOVersions
            Dim ComputerInformation = New co.POCOComputers
            Dim _LicenseFile As ILicenseFile = MiscIoC.Container.Resolve(Of ILicenseFile)
            Dim bytearray As Byte()
            bytearray = Nothing
            ' The service identifies the request by the agent version id and the computer's unique
            ' id; no other field of either object is filled.
            ConfigLicenseVersion.Id = Integer.Parse(AgentConfig.Instance.IDAgent)
            ComputerInformation.IdUnique = AgentConfig.Instance.IdUniqueComputer
            bytearray = MasterLicensesWebservice.GetLicenseFile(ComputerInformation, ConfigLicenseVersion)
            If IsNothing(bytearray) Then
                Return False
            End If
            TrySaveLicenseFile(bytearray)
            _ServiceFactory.CloseAndDispose(MasterLicensesWebservice)

        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Writes the same bytes to each destination in order. FileMode.Create makes a new file or
    ''' truncates an existing one. A failure on one path is swallowed and the loop moves on to the
    ''' next, so a bad path does not stop the others. A Nothing array makes every write throw, so
    ''' nothing is written.
    ''' </summary>
    Public Sub TrySaveLicenseFile(bytearray As Byte()) Implements IWebServicesController.TrySaveLicenseFile
        Dim LicenseFileDestinationList As List(Of String)
        LicenseFileDestinationList = AgentConfig.Instance.LicenseFileDestinationPathList
        For Each LicenseFileDestination As String In LicenseFileDestinationList
            Try
                Dim LicenseFileStream As FileStream = New FileStream(LicenseFileDestination, FileMode.Create, FileAccess.Write)
                LicenseFileStream.Write(bytearray, 0, bytearray.Length)
                LicenseFileStream.Close()

            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Exceptions from the remote call are not caught here.
    ''' </summary>
    Public Function TryDownloadDisplayLists() As IEnumerable(Of co.POCODisplaylistsview) Implements IWebServicesController.TryDownloadDisplayLists
        Dim client = _ServiceFactory.CreateMasterLicensesWebservice
        Dim Display = client.GetDisplayLists
        _ServiceFactory.CloseAndDispose(client)
        Return Display
    End Function

#Region "Backwardcompatibility"

    ''' <summary>
    ''' The credentials are sent twice, once on the client lookup object with the CIF and once as a
    ''' separate user object, and the service's returned client record is passed back unchanged.
    ''' </summary>
    Public Function GetClientData(Cif As String, UserName As String, Passwd As String) As co.POCOClients Implements IWebServicesController.GetClientData
        Dim Client = _ServiceFactory.CreateMasterLicensesWebservice
        Dim POCOClientToFind As co.POCOClients = New co.POCOClients
        POCOClientToFind.CIF = Cif
        POCOClientToFind.UserName = UserName
        POCOClientToFind.Password = Passwd
        Dim result As co.POCOClients = Client.RecoveryClientData(POCOClientToFind, New co.POCOUsers With {.UserName = UserName, .Password = Passwd})
        _ServiceFactory.CloseAndDispose(Client)
        Return result
    End Function

    Public Function GetComputersByClientCif(Cif As String) As IEnumerable(Of co.POCOComputers) Implements IWebServicesController.GetComputersByClientCif
        Dim client = _ServiceFactory.CreateMasterLicensesWebservice
        Dim poco As co.POCOClients = New co.POCOClients
        poco.CIF = Cif
        Dim computers = client.GetComputersByClientCIF(poco)
        _ServiceFactory.CloseAndDispose(client)
        Return computers
    End Function

    ''' <summary>
    ''' The request list is sent as an array and the response array is turned back into a List. A
    ''' Nothing ListOfRequest throws before any remote call is made.
    ''' </summary>
    Public Function SendRequestList(Computer As co.POCOComputers, UClient As co.POCOUntrustedclients, ListOfRequest As List(Of co.POCORequests)) As List(Of com.POCOResponseToRequest) Implements IWebServicesController.SendRequestList
        Dim client = _ServiceFactory.CreateMasterLicensesWebservice
        Dim result As List(Of com.POCOResponseToRequest) = client.MakeRequests(Computer, UClient, ListOfRequest.ToArray()).ToList
        _ServiceFactory.CloseAndDispose(client)
        Return result
    End Function

    Public Function GetDistributor(Distributor As co.POCODistributors) As co.POCODistributors Implements IWebServicesController.GetDistributor
        Dim client = _ServiceFactory.CreateMasterLicensesWebservice
        Dim result As co.POCODistributors = client.LoginDistributor(Distributor)
        _ServiceFactory.CloseAndDispose(client)
        Return result
    End Function

    Public Function MakeAnAutomaticRequest(RequestData As co.RequestFromAgentInformation, UClient As co.POCOUntrustedclients) As com.POCOResponseToRequest Implements IWebServicesController.MakeAnAutomaticRequest
        Dim client = _ServiceFactory.CreateMasterLicensesWebservice
        Dim result As com.POCOResponseToRequest = client.MainRequestAgent(RequestData, UClient)
        _ServiceFactory.CloseAndDispose(client)
        Return result
    End Function

    ''' <summary>
    ''' Returns the service's yes/no answer for the username and password; the password is placed
    ''' unchanged on the client object sent to the service.
    ''' </summary>
    Public Function LoginClient(ClientUserName As String, ClientPassword As String) As Boolean Implements IWebServicesController.LoginClient
        Dim client As co.POCOClients = New co.POCOClients()
        client.UserName = ClientUserName
        client.Password = ClientPassword

        Dim ServicesFactory = _ServiceFactory.CreateMasterLicensesWebservice
        Dim result As Boolean = ServicesFactory.LoginClient(client)
        _ServiceFactory.CloseAndDispose(ServicesFactory)

        Return result
    End Function

    ''' <summary>
    ''' Builds a computer descriptor from the configured unique id plus the local machine name,
    ''' current user and local time. It sends this with the keys from DeprecatedIDUniqueCalculator
    ''' and the agent id, and returns the service's string result. CInt throws on a non-numeric
    ''' IDAgent.
    ''' </summary>
    Public Function StartCompatibilityProcess(VersionId As Integer, ModeId As Integer, ExtraData As String) As String Implements IWebServicesController.StartCompatibilityProcess
        Dim ServicesFactory = _ServiceFactory.CreateMasterLicensesWebservice
        Dim IdUniqueCalculator As New DeprecatedIDUniqueCalculator
        Dim listaclaves As List(Of String) = IdUniqueCalculator.CalcularClaves
        Dim computer As New co.POCOComputers With {.IdUnique = AgentConfig.Instance.IdUniqueComputer,
                        .LastContact = DateTime.Now,
                        .Name = Environment.MachineName,
                        .UserName = Environment.UserName}

        Dim result = ServicesFactory.BackwardcompatibilityProcess(computer,
                                                                  listaclaves.ToArray,
                                                                  VersionId,
                                                                  ModeId,
                                                                  CInt(AgentConfig.Instance.IDAgent),
                                                                  ExtraData)
        _ServiceFactory.CloseAndDispose(ServicesFactory)
        Return result
    End Function

    ''' <summary>
    ''' Asks the service to replace the old unique id with the new one, authorised by the given
    ''' client credentials; nothing is returned.
    ''' </summary>
    Public Sub ComputerChangeIdUnique(oldIdUnique As String, newIdUnique As String, ClientUserName As String, ClientPassword As String) Implements IWebServicesController.ComputerChangeIdUnique
        Dim client = _ServiceFactory.CreateMasterLicensesWebservice

        Dim user As New co.POCOUsers With {.UserName = ClientUserName,
                                           .Password = ClientPassword}

        client.ComputerChangeIdUnique(oldIdUnique, newIdUnique, user)
        _ServiceFactory.CloseAndDispose(client)
    End Sub

#End Region
End Class
End Namespace
