' Records a dependence between a product and another item by their ids, with free-text comments,
' for the service data contract.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

<DataContract> _
<MetadataType(GetType(POCODependences.POCODependencesMetaData))> _
Public Class POCODependences

    <DataMember, DisplayName("Id")> _
    Public Property Id() As Integer

    ''' <summary>
    ''' Both ids are nullable, so either side of the link may be absent in a serialized record.
    ''' </summary>
    <DataMember, DisplayName("IdProduct")> _
    Public Property IdProduct() As Integer?

    <DataMember, DisplayName("IdDependence")> _
    Public Property IdDependence() As Integer?

    <DataMember, DisplayName("Comments")> _
    Public Property Comments() As String

    Public Class POCODependencesMetaData
        Public Property Id As Integer
        Public Property IdProduct As Integer?
        Public Property IdDependence As Integer?
        Public Property Comments As String
    End Class

End Class
