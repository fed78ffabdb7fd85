' Carries one license type's update and expiry day counts as a data contract. The nested metadata
' class supplies validation attributes, which MetadataType applies to the outer properties by
' matching names.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization

<DataContract()>
<MetadataType(GetType(POCOLicenseconfigs.POCOLicenseconfigsMetaData))>
Public Class POCOLicenseconfigs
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
    <DisplayName("Id LicenseType")>
    Public Property IdLicenseType As Integer

    <DataMember()>
    <DisplayName("Días de Actualización")>
    Public Property UpdateDays As Integer

    <DataMember()>
    <DisplayName("Días de Caducidad")>
    Public Property CaducityDays As Integer

    ''' <summary>
    ''' This list has no DataMember, so data contract serialization leaves it out and a receiver
    ''' gets Nothing.
    ''' </summary>
    Public Property GenericDataValues As List(Of POCOGenericdatavalues)
#End Region

#Region "MetaData"
Public Class POCOLicenseconfigsMetaData
  Public Property Id As Integer
  Public Property IdLicenseType As Integer
  Public Property UpdateDays As Integer
  Public Property CaducityDays As Integer
End Class
#End Region

End Class
