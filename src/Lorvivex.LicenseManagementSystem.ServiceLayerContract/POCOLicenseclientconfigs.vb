' Carries a client's license settings for one product and license type as a WCF data contract,
' with validation rules supplied through the nested metadata class.
Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

<DataContract()>
<MetadataType(GetType(POCOLicenseclientconfigs.POCOLicenseclientconfigsMetaData))>
Public Class POCOLicenseclientconfigs

    <DataMember()> <DisplayName("Id")> Public Property Id As Integer
    <DataMember()> <DisplayName("Producto")> Public Property IdProduct As Integer
    <DataMember()> <DisplayName("Tipo de Licencia")> Public Property IdLicenseType As Integer
    <DataMember()> <DisplayName("Id Cliente")> Public Property IdClient As Integer
    <DataMember()> <DisplayName("Días de Actualización")> Public Property UpdateDays As Integer
    <DataMember()> <DisplayName("Días de Caducidad")> Public Property CaducityDays As Integer

    ''' <summary>
    ''' Without DataMember this list is not serialized, and with no initializer it is Nothing until
    ''' assigned.
    ''' </summary>
    Public Property ClientDataValues As List(Of POCOClientdatavalues)

    Public Class POCOLicenseclientconfigsMetaData
        Public Property Id As Integer
        Public Property IdProduct As Integer
        Public Property IdLicenseType As Integer
        Public Property IdClient As Integer

        ''' <summary>
        ''' Range bounds are inclusive: 0 and 99999 pass, while -1 or 100000 fail with the Spanish
        ''' message.
        ''' </summary>
        <Required()> <Range(0, 99999, ErrorMessage:="El valor introducido no es válido")> Public Property UpdateDays As Integer
        <Required()> <Range(0, 99999, ErrorMessage:="El valor introducido no es válido")> Public Property CaducityDays As Integer
    End Class
End Class
