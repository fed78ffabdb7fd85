' Holds the update and expiry day counts for one product and license type pair, and is sent as a
' data contract. DataAnnotations validation reads the range rules from the nested metadata class,
' matched to the outer properties by name.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization

<DataContract()>
<MetadataType(GetType(POCOLicenseproductconfigs.POCOLicenseproductconfigsMetaData))>
Public Class POCOLicenseproductconfigs

#Region "Constructor"
    Public Sub New()
        'La acción a realizar en el New
    End Sub
#End Region

#Region "Propiedades"
    <DataMember()>
    <DisplayName("Id")>
    Public Property Id As Integer

    <DataMember()>
    <DisplayName("Id Producto")>
    Public Property IdProduct As Integer

    <DataMember()>
    <DisplayName("Id Tipo de Licencia")>
    Public Property IdLicenseType As Integer

    <DataMember()>
    <DisplayName("Días de Actualización")>
    Public Property UpdateDays As Integer

    <DataMember()>
    <DisplayName("Días de Caducidad")>
    Public Property CaducityDays As Integer

    ''' <summary>
    ''' This list is not a DataMember, so it is dropped during data contract serialization.
    ''' </summary>
    Public Property ProductDataValues As List(Of POCOProductdatavalues)
#End Region

#Region "MetaData"
    Public Class POCOLicenseproductconfigsMetaData
        Public Property Id As Integer
        Public Property IdProduct As Integer
        Public Property IdLicenseType As Integer
        ''' <summary>
        ''' Range accepts 0 through 99999 inclusive, so 99999 passes while 100000 or -1 fails with
        ''' the message. Renaming the outer property without renaming this one silently drops the
        ''' rule.
        ''' </summary>
        <Required()>
        <Range(0, 99999, ErrorMessage:="El valor introducido no es válido")>
        Public Property UpdateDays As Integer
        <Required()>
        <Range(0, 99999, ErrorMessage:="El valor introducido no es válido")>
        Public Property CaducityDays As Integer
    End Class
#End Region
End Class
