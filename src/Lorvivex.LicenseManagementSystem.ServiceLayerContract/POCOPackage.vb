' Describes a license package issued to one client: its dates, counts, print and send state, owner
' and authorized keys. It travels as a data contract, and the Serializable mark also lets
' field-based formatters handle it. Validation attributes sit on the nested metadata class and
' reach the outer properties by matching names, so both classes must keep the same property names.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.ComponentModel.DataAnnotations
Imports Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main

<Serializable>
<DataContract()>
<MetadataType(GetType(POCOPackage.POCOPackageMetaData))>
Public Class POCOPackage
#Region "Constructor"
    Public Sub New()
        'La acción a realizar en el New
    End Sub
#End Region

#Region "Propiedades de datos"
    <DataMember()>
    <DisplayName("Id")>
    Public Property Id As Integer

    <DataMember()>
    <DisplayName("Descripción del paquete")>
    Public Property Name As String

    <DataMember()>
    <DisplayName("Id Cliente")>
    Public Property IdClient As Integer

    <DataMember()>
    <DisplayName("Comentarios")>
    Public Property Comments As String

    ''' <summary>
    ''' This date is nullable and can be left unset. The metadata class attaches a DateOnly check
    ''' with a dd/mm/aaaa message.
    ''' </summary>
    <DataMember()>
    <DisplayName("Fecha de Caducidad")>
    Public Property CaducityDate As Nullable(Of Date)

    <DataMember()>
    <DisplayName("Fecha de Generación")>
    Public Property GenerationDate As Date

    <DataMember()>
    <DisplayName("Fecha de Actualización")>
    Public Property UpdateLimitdate As Nullable(Of Date)

    <DataMember()>
    <DisplayName("Id Algoritmo")>
    Public Property IdAlgorithm As Nullable(Of Integer)

    ''' <summary>
    ''' IdVersionProductmode and NumLicenses have no DataMember, so data contract serialization
    ''' omits both and a receiver sees 0.
    ''' </summary>
    <DisplayName("Id Version-Productmode")>
    Public Property IdVersionProductmode As Integer

    <DisplayName("Número de Licencias")>
    Public Property NumLicenses As Integer

    <DataMember()>
    <DisplayName("Impreso")>
    Public Property Printed As Boolean

    <DataMember()>
    <DisplayName("Fecha de impresión")>
    Public Property PrintDate As Nullable(Of Date)

    <DataMember()>
    <DisplayName("Fecha de envío al cliente")>
    Public Property SendToCustomerDate As Nullable(Of Date)

    <DataMember()>
    <DisplayName("Días de Caducidad relativos")>
    Public Property RelativeCadDays As Nullable(Of Integer)

    <DataMember()>
    <DisplayName("Días de actualización relativos")>
    Public Property RelativeUpDays As Nullable(Of Integer)

    <DataMember()>
    <DisplayName("Máximo número de activaciones")>
    Public Property MaxTimesUsed As Integer
#End Region

#Region "Otras Propiedades"
    ''' <summary>
    ''' This is set separately from IdClient, and nothing in this class keeps the two in step.
    ''' </summary>
    <DataMember()>
    <DisplayName("Datos del cliente propietario")>
    Public Property Client As POCOClients
#End Region

#Region "SubObjetos de la Entidad"
    ''' <summary>
    ''' This key list is serialized with the package. It stays Nothing until assigned, because the
    ''' constructor creates nothing.
    ''' </summary>
    <DataMember()>
    <DisplayName("Datos del cliente propietario")>
    Public Property ListOfKeys As List(Of POCOAuthorizedkeys)
#End Region

#Region "MetaData"
    Public Class POCOPackageMetaData

        Public Property Id As Integer

        ''' <summary>
        ''' Name and Comments are strings, so Required rejects Nothing and, by default, empty or
        ''' whitespace text.
        ''' </summary>
        <Required(ErrorMessage:="El Nombre es obligatorio")>
        Public Property Name As String

        Public Property IdClient As Integer

        <Required(ErrorMessage:="El Comentario es obligatorio")>
        Public Property Comments As String

        <DateOnly(ErrorMessage:="No es una Fecha Válida (dd/mm/aaaa)")>
        Public Property CaducityDate As Nullable(Of Date)

        Public Property GenerationDate As Date

        <DateOnly(ErrorMessage:="No es una Fecha Válida (dd/mm/aaaa)")>
        Public Property UpdateLimitdate As Nullable(Of Date)
        Public Property RelativeCadDays As Nullable(Of Integer)
        Public Property RelativeUpDays As Nullable(Of Integer)

        Public Property IdAlgorithm As Nullable(Of Integer)

        Public Property IdVersionProductmode As Integer

        Public Property NumLicenses As Integer

        Public Property Printed As Boolean
        ''' <summary>
        ''' PrintDate and SendToCustomerDate use the Date attribute plus DataType.Date, which marks
        ''' them as date-only for display and editing templates.
        ''' </summary>
        <[Date](ErrorMessage:="No es una Fecha Válida (dd/mm/aaaa)")>
        <DataType(DataType.Date)>
        Public Property PrintDate As Nullable(Of Date)
        <[Date](ErrorMessage:="No es una Fecha Válida (dd/mm/aaaa)")>
        <DataType(DataType.Date)>
        Public Property SendToCustomerDate As Nullable(Of Date)
    End Class
#End Region

End Class
