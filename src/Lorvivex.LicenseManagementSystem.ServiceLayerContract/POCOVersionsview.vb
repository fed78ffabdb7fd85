' Carries a flattened version row over the WCF service contract, combining version ids and version
' text with the product name, description and product mode. Ids sit beside their display text,
' such as IdProductMode with ProductMode and IdProduct with Product.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization

#Region "WCF"
#End Region
<DataContract()>
<MetadataType(GetType(POCOVersionsview.POCOVersionsviewMetaData))>
Public Class POCOVersionsview

#Region "WCF"
    <DataMember()> _
    <DisplayName("Id")> _
    Public Property Id As Int32

    <DataMember()> _
    <DisplayName("IdProducto")> _
    Public Property IdProduct As Int32

    <DataMember()> _
    <DisplayName("Id Versión Menor")> _
    Public Property MinorVersionId As Int32

    <DataMember()> _
    <DisplayName("Id Versión Mayor")> _
    Public Property MayorVersionId As Int32

    <DataMember()> _
    <DisplayName("Versión")> _
    Public Property CompleteVersion As String

    <DataMember()> _
    <DisplayName("Comentarios")> _
    Public Property Comments As String

    <DataMember()> _
    <DisplayName("Producto")> _
    Public Property Product As String

    <DataMember()> _
    <DisplayName("Descripción")> _
    Public Property Description As String

    ''' <summary>
    ''' Nullable, so a row with no product mode can carry nil here.
    ''' </summary>
    <DataMember()> _
    <DisplayName("Id Modalidad")> _
    Public Property IdProductMode As Nullable(Of Int32)

    <DataMember()> _
    <DisplayName("Modalidad")> _
    Public Property ProductMode As String

    ''' <summary>
    ''' With no DataMember, DataContractSerializer leaves this property out, so it never crosses the
    ''' WCF boundary and holds its default of 0 on the receiving side.
    ''' </summary>
    <DisplayName("MajorVersion")>
    Public Property MajorVersion As Integer

#End Region

#Region "METADATA"
    ''' <summary>
    ''' Matched by name only, so the Nullable types declared here for the ids do not change the
    ''' outer Int32 properties that are serialized.
    ''' </summary>
    Public Class POCOVersionsviewMetaData
        Public Property Id As Int32
        Public Property IdProduct As Nullable(Of Int32)
        Public Property MinorVersionId As Nullable(Of Int32)
        Public Property MayorVersionId As Nullable(Of Int32)
        Public Property CompleteVersion As String
        Public Property Comments As String
        Public Property Product As String
        Public Property Description As String
        Public Property IdProductMode As Nullable(Of Int32)
        Public Property ProductMode As String
        Public Property MajorVersion As Int32

    End Class
#End Region

End Class
