' Carries a license type's id and name as a WCF data contract; both members are serialized, and
' the nested metadata class adds no attributes.
Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

<DataContract()>
<MetadataType(GetType(POCOLicensetypes.POCOLicensetypesMetaData))>
Public Class POCOLicensetypes

    <DataMember()> <DisplayName("Id")> Public Property Id As Integer
    <DataMember()> <DisplayName("Tipo de Licencia")> Public Property LicenseType As String

    Public Class POCOLicensetypesMetaData
        Public Property Id As Integer
        Public Property LicenseType As String
    End Class
End Class
