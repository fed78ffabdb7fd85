' Carries per-product licence timing settings: a determinant product id with update and caducity
' day counts, sent as a data contract.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

<DataContract> _
<MetadataType(GetType(POCODeterminantlicenseproduct.POCODeterminantlicenseproductMetaData))> _
Public Class POCODeterminantlicenseproduct

    <DataMember, DisplayName("Id")> _
    Public Property Id() As Integer

    <DataMember, DisplayName("IdDeterminantProduct")> _
    Public Property IdDeterminantProduct() As Integer

    <DataMember, DisplayName("Días de Actualización")> _
    Public Property UpdateDays() As Integer

    <DataMember, DisplayName("Dias de caducidad")> _
    Public Property CaducityDays() As Integer

    ''' <summary>
    ''' This property has no DataMember and no metadata entry, so it is dropped on serialization and
    ''' receivers see its default of 0.
    ''' </summary>
    <DisplayName("Producto Relacionado")> _
    Public Property IdRelatedProduct() As Integer

    Public Class POCODeterminantlicenseproductMetaData
        Public Property Id As Integer
        Public Property IdDeterminantProduct As Integer
        Public Property UpdateDays As Integer
        Public Property CaducityDays As Integer
    End Class

End Class
