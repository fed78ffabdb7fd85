' Describes one computer known to a client, sent as a data contract whose validation rules live in
' the nested metadata class linked by MetadataType. DataAnnotations validators match metadata
' properties to the outer ones by name, so renaming one side silently drops its rules. Only
' members with DataMember are serialized, so FirstRequest, IdInformationProfile and
' ComputerInformation stay local to each side.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports N= Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main

<DataContract> _
<MetadataType(GetType(POCOComputers.POCOComputersMetaData))> _
Public Class POCOComputers

    <DataMember, DisplayName("Id")> _
    Public Property Id() As Integer

    <DataMember, DisplayName("Id de Cliente")> _
    Public Property IdClient() As Integer?

    <DataMember, DisplayName("Id de Equipo")> _
   Public Property IdUnique() As String

    <DataMember, DisplayName("Equipo")> _
   Public Property Name() As String

    <DataMember, DisplayName("Usuario")> _
   Public Property UserName() As String

    <DisplayName("F.Alta")> _
   Public Property FirstRequest() As Date?

    <DataMember, DisplayName("Ult.Contacto")> _
   Public Property LastContact() As Date?

    <DisplayName("IdInformationProfile")> _
    Public Property IdInformationProfile() As Integer?

    ''' <summary>
    ''' The list starts empty, so code can add entries without a null check.
    ''' </summary>
    Public Property ComputerInformation() As New List(Of POCOComputersinformation)

    Public Class POCOComputersMetaData

        Public Property Id As Integer
        <Required(ErrorMessage:="El ID de Cliente es obligatorio")> _
        Public Property IdClient As Integer
        <Required(ErrorMessage:="El ID de Equipo es obligatorio")> _
        <StringLength(128, MinimumLength:=128, ErrorMessage:="El formato de ID Unico no es correcto")> _
        Public Property IdUnique As String
        <Required(ErrorMessage:="El Nombre de Equipo es obligatorio")> _
        Public Property Name As String
        <Required(ErrorMessage:="El Usuario del Equipo es obligatorio")> _
        Public Property UserName As String
        <N.Date(ErrorMessage:="No es una Fecha Válida (dd/mm/aaaa)"), DataType(DataType.Date)> _
        Public Property FirstRequest As Date?
        <N.Date(ErrorMessage:="No es una Fecha Válida (dd/mm/aaaa)"), DataType(DataType.Date)> _
        Public Property LastContact As Date?
        Public Property IdInformationProfile() As Integer?

    End Class


End Class
