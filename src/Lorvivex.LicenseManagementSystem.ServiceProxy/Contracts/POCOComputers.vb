' Data contracts for the computers, clients, untrusted clients, versions, display lists, requests
' and users that the agent's calls to the licence web service carry. Each class fixes its wire
' name and namespace in DataContract. Each property is a DataMember with no Name, so the property
' name is the element name the serializer writes and matches, and renaming one, even changing its
' case, means the service no longer sees that value. POCORequests nests the licence, computer and
' client contracts, so one request carries all three.
Imports System.Runtime.Serialization

Namespace Contracts

    ' Client copies of the service's data contracts that the agent sends and receives; same names
    ' and wire namespace as the service's classes.
    <DataContract(Name:="POCOComputers", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts")>
    Public Class POCOComputers
        <DataMember()> Public Property Id As Integer
        ''' <summary>
        ''' Nullable, like LastContact, IdParent and IdComputer, so the service may send no value
        ''' here instead of 0, and readers must check HasValue.
        ''' </summary>
        <DataMember()> Public Property IdClient As Integer?
        <DataMember()> Public Property IdUnique As String
        <DataMember()> Public Property Name As String
        <DataMember()> Public Property UserName As String
        <DataMember()> Public Property LastContact As Date?
    End Class

    <DataContract(Name:="POCOClients", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts")>
    Public Class POCOClients
        <DataMember()> Public Property Id As Integer
        <DataMember()> Public Property CIF As String
        <DataMember()> Public Property Name As String
        <DataMember()> Public Property Address As String
        <DataMember()> Public Property City As String
        <DataMember()> Public Property Mail As String
        <DataMember()> Public Property Phone As String
        ''' <summary>
        ''' Not nullable, so a reply that omits this member leaves it False.
        ''' </summary>
        <DataMember()> Public Property PaymentsUpToDate As Boolean
        <DataMember()> Public Property UserName As String
        <DataMember()> Public Property Password As String
    End Class

    <DataContract(Name:="POCOUntrustedclients", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts")>
    Public Class POCOUntrustedclients
        <DataMember()> Public Property Id As Integer
        <DataMember()> Public Property IdAuthorizedKey As Integer
        ''' <summary>
        ''' Not nullable, so an omitted value reads as Date.MinValue.
        ''' </summary>
        <DataMember()> Public Property ActivationDate As Date
        <DataMember()> Public Property CIF As String
        <DataMember()> Public Property Name As String
        <DataMember()> Public Property Address As String
        <DataMember()> Public Property City As String
        <DataMember()> Public Property Mail As String
        <DataMember()> Public Property Phone As String
    End Class

    <DataContract(Name:="POCOVersions", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts")>
    Public Class POCOVersions
        <DataMember()> Public Property Id As Integer
        <DataMember()> Public Property Version As Integer
        <DataMember()> Public Property IdProduct As Integer
        <DataMember()> Public Property IdParent As Integer?
        <DataMember()> Public Property Comments As String
    End Class

    <DataContract(Name:="POCODisplaylistsview", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts")>
    Public Class POCODisplaylistsview
        <DataMember()> Public Property Id As Integer
        <DataMember()> Public Property Value As Integer
        <DataMember()> Public Property Display As String
        <DataMember()> Public Property DisplayListType As String
        <DataMember()> Public Property AdditionalData As String
    End Class

    <DataContract(Name:="POCORequests", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts")>
    Public Class POCORequests
        <DataMember()> Public Property Id As Integer
        <DataMember()> Public Property IdComputer As Integer?
        ''' <summary>
        ''' IdComputer above is nullable, but these Id members are plain Integer and are always
        ''' written, as 0 when unset.
        ''' </summary>
        <DataMember()> Public Property IdVersion As Integer
        <DataMember()> Public Property IdAgent As Integer
        <DataMember()> Public Property IdRequestReason As Integer
        <DataMember()> Public Property IdLicenseType As Integer
        <DataMember()> Public Property RequestDate As Date
        <DataMember()> Public Property Granted As Boolean
        <DataMember()> Public Property AutomatedAttend As Boolean
        <DataMember()> Public Property AttendedDate As Date?
        <DataMember()> Public Property IdAttendedBy As Integer?
        <DataMember()> Public Property IdDistributor As Integer?
        <DataMember()> Public Property IdMode As Integer
        <DataMember()> Public Property AuthorizedKey As String
        <DataMember()> Public Property IdInstalledVersion As Integer
        ''' <summary>
        ''' A nested contract left as Nothing is written as a nil element, not dropped.
        ''' </summary>
        <DataMember()> Public Property License As POCOLicenses
        <DataMember()> Public Property Computer As POCOComputers
        <DataMember()> Public Property Client As POCOClients
    End Class

    <DataContract(Name:="POCOUsers", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts")>
    Public Class POCOUsers
        <DataMember()> Public Property Id As Integer
        <DataMember()> Public Property Password As String
        <DataMember()> Public Property Role As String
        <DataMember()> Public Property UserName As String
        ''' <summary>
        ''' The element name follows this lower-case spelling exactly, and matching is
        ''' case-sensitive, so capitalising it would stop the service's mail value arriving.
        ''' </summary>
        <DataMember()> Public Property mail As String
    End Class

End Namespace
