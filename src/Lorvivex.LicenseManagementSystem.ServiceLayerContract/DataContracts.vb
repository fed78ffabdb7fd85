' Defines the data objects that the license management service layer exchanges with its callers.
' Classes marked DataContract are serialized by the data contract serializer, and only their
' DataMember properties are included. The DisplayName attributes supply the Spanish labels that UI
' code shows for each field. Each MetadataType attribute points at a nested class whose properties
' mirror the outer class by name. The plain classes have no serialization attributes, and Profile
' is marked Serializable for binary or runtime serialization.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports System.ServiceModel
''' <summary>
''' One row that joins a client, a product, a license type and an optional configuration.
''' </summary>
<DataContract>
<MetadataType(GetType(POCOlicenseconfigbyclientview.POCOlicenseconfigbyclientviewMetaData))>
Public Class POCOlicenseconfigbyclientview
    <DataMember>
    <DisplayName("Id")>
    Public Property Id As Integer
    <DataMember>
    <DisplayName("Id Cliente")>
    Public Property IdClient As Integer
    <DataMember>
    <DisplayName("NIF/CIF")>
    Public Property CIF As String
    <DataMember>
    <DisplayName("Id Producto")>
    Public Property IdProduct As Integer
    <DataMember>
    <DisplayName("Producto")>
    Public Property Product As String
    <DataMember>
    <DisplayName("Es Condicionante")>
    Public Property isDeterminant As Boolean
    <DataMember>
    <DisplayName("Id Tipo Licencia")>
    Public Property IdLicenseType As Integer
    <DataMember>
    <DisplayName("Tipo de Licencia")>
    Public Property Licensetype As String
    ''' <summary>
    ''' UpdateDays, CaducityDays and IdConfig are nullable, so a row can exist with no configuration
    ''' values, and Nothing goes over the wire as null.
    ''' </summary>
    <DataMember>
    <DisplayName("Dias de Actualización")>
    Public Property UpdateDays As Integer?
    <DataMember>
    <DisplayName("Días de Caducidad")>
    Public Property CaducityDays As Integer?
    <DataMember>
    <DisplayName("Id Configuración")>
    Public Property IdConfig As Integer?
    <DataMember>
    <DisplayName("Tabla de Origen de la Configuración")>
    Public Property TableSource As String

    ''' <summary>
    ''' MetadataType matches these properties to the outer class by name, so a rename on either side
    ''' must be made on both. Any DataAnnotations attribute placed here applies to the matching
    ''' outer property. None are present yet.
    ''' </summary>
    Public Class POCOlicenseconfigbyclientviewMetaData
        Public Property Id As Integer
        Public Property IdClient As Integer
        Public Property CIF As String
        Public Property IdProduct As Integer
        Public Property Product As String
        Public Property isDeterminant As Boolean
        Public Property IdLicenseType As Integer
        Public Property Licensetype As String
        Public Property UpdateDays As Integer?
        Public Property CaducityDays As Integer?
        Public Property IdConfig As Integer?
        Public Property TableSource As String
    End Class
End Class
''' <summary>
''' One configuration entry: an item and its value, with a mnemonic and a description.
''' </summary>
<DataContract>
<MetadataType(GetType(POCOWebconfiguration.POCOWebconfigurationMetaData))>
Public Class POCOWebconfiguration
    <DataMember>
    <DisplayName("Id")>
    Public Property Id As Integer
    <DataMember>
    <DisplayName("Mnemotécnico")>
    Public Property Mnemo As String
    <DataMember>
    <DisplayName("Clave")>
    Public Property Item As String
    <DataMember>
    <DisplayName("Valor")>
    Public Property Value As String
    <DataMember>
    <DisplayName("Descripción")>
    Public Property Description As String

    ''' <summary>
    ''' Mirrors the outer properties by name for MetadataType, the same way as the license view
    ''' metadata class.
    ''' </summary>
    Public Class POCOWebconfigurationMetaData
        Public Property Id As Integer
        Public Property Mnemo As String
        Public Property Item As String
        Public Property Value As String
        Public Property Description As String
    End Class


End Class
''' <summary>
''' Has no DataContract attribute, so if it is sent through the service, the serializer includes
''' every public read/write property. RequestsPerday is Decimal, so it can hold a fractional daily
''' rate.
''' </summary>
Public Class POCORequestBasicStats
    Public Property RequestCount As Integer
    Public Property LicensesCount As Integer
    Public Property DeniedLicensesCount As Integer
    Public Property DaysInTheInterval As Integer
    Public Property RequestsPerday As Decimal
    Public Property DemoClientCount As Integer
    Public Property FinalClientCount As Integer
    Public Property DemoDistributorCount As Integer
    Public Property FinalDistributorCount As Integer
    Public Property DemoIntegratorCount As Integer
    Public Property FinalIntegratorCount As Integer
End Class
''' <summary>
''' The constructor fills RequiredInformation and ExecuteActions with empty lists, so callers can
''' add to them straight away. Others is not set and stays Nothing until it is assigned.
''' </summary>
<Serializable()>
Public Class Profile

    Public Sub New()
        RequiredInformation = New List(Of Misc.SysInfoEnum)
        ExecuteActions = New List(Of AgentServiceAction)
    End Sub
    Public Property ProfileName As String
    Public Property RequiredInformation As List(Of Misc.SysInfoEnum)
    Public Property ExecuteActions As List(Of AgentServiceAction)
    Public Property Others As List(Of String)
End Class

''' <summary>
''' Every property here is a DataMember. A new property left without the attribute is silently
''' dropped when the object is serialized.
''' </summary>
<DataContract>
Public Class RequestFromAgentInformation
    <DataMember>
    Public Property IdUniqueComputer As String
    <DataMember>
    Public Property IdVersion As Integer
    <DataMember>
    Public Property IdLicenseType As Integer
    <DataMember>
    Public Property IdMode As Integer
    <DataMember>
    Public Property ComputerName As String
    <DataMember>
    Public Property ComputerUserName As String
    <DataMember>
    Public Property IdAgent As Integer
    <DataMember>
    Public Property ImADistributor As Boolean
    <DataMember>
    Public Property TheLicenseIsForADistributor As Boolean
    <DataMember>
    Public Property DistributorUsername As String
    <DataMember>
    Public Property DistributorPassword As String
    <DataMember>
    Public Property ImAClient As Boolean
    <DataMember>
    Public Property ClientUsername As String
    <DataMember>
    Public Property ClientPassword As String
    <DataMember>
    Public Property IHaveAnAuthKey As Boolean
    <DataMember>
    Public Property AuthKey As String
    <DataMember>
    Public Property AllowDemo As Boolean
End Class

''' <summary>
''' Search criteria with no serialization attributes. SortColumn and SortDirection are bare
''' integers, so their meaning is set entirely by the code that reads them.
''' </summary>
Public Class RequestSearchInformation
    Public Property DateFrom As DateTime
    Public Property DateTo As DateTime
    Public Property IdLicenseType As Integer
    Public Property IdMode As Integer
    Public Property IdProduct As Integer
    Public Property IncludeRelatedLicenseData As Boolean
    Public Property JustAnonymous As Boolean
    Public Property JustDemos As Boolean
    Public Property JustGranted As Boolean
    Public Property Qty As Integer
    Public Property Skip As Integer
    Public Property SortColumn As Integer
    Public Property SortDirection As Integer

End Class
