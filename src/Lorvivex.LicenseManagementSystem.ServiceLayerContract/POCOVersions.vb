' Carries a product version over the WCF service contract as a version number, its owning product
' id, an optional parent version id and comments.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization

#Region "WCF"
#End Region
<DataContract()>
<MetadataType(GetType(POCOVersions.POCOVersionsMetaData))>
Public Class POCOVersions

#Region "WCF"
    <DataMember()> _
    <DisplayName("Id")> _
    Public Property Id As Int32

    <DataMember()> _
    <DisplayName("Version")> _
    Public Property Version As Int32

    <DataMember()> _
    <DisplayName("IdProduct")> _
    Public Property IdProduct As Int32

    ''' <summary>
    ''' Nullable, so a version with no parent serializes this member as nil rather than as a zero
    ''' id.
    ''' </summary>
    <DataMember()> _
    <DisplayName("IdParent")> _
    Public Property IdParent As Nullable(Of Int32)

    <DataMember()> _
    <DisplayName("Comments")> _
    Public Property Comments As String

#End Region

#Region "METADATA"
    ''' <summary>
    ''' Attributes added here apply to the same-named outer properties.
    ''' </summary>
    Public Class POCOVersionsMetaData
        Public Property Id As Int32
        Public Property Version As Int32
        Public Property IdProduct As Int32
        Public Property IdParent As Nullable(Of Int32)
        Public Property Comments As String


    End Class
#End Region

End Class
