' Carries one link between a version and a product mode over the WCF service contract, holding
' only the two linked ids and its own Id.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization

#Region "WCF"
#End Region
<DataContract()>
<MetadataType(GetType(POCOversionproductmodes.versionproductmodesMetaData))>
Public Class POCOversionproductmodes

#Region "WCF"
    <DataMember()> _
    <DisplayName("Id")> _
    Public Property Id As Int32

    ''' <summary>
    ''' Both link ids are Nullable, so either side of the link may be sent as nil.
    ''' </summary>
    <DataMember()> _
    <DisplayName("Id Versión")> _
    Public Property IdVersion As Nullable(Of Int32)

    <DataMember()> _
    <DisplayName("Id Modalidad")> _
    Public Property IdProductMode As Nullable(Of Int32)

#End Region

#Region "METADATA"
    Public Class versionproductmodesMetaData
        Public Property Id As Int32
        Public Property IdVersion As Nullable(Of Int32)
        Public Property IdProductMode As Nullable(Of Int32)

    End Class
#End Region

End Class
