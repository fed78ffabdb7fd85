' Describes a licensing algorithm record for the service contract, holding its name, information
' text, description, observations, a version-product key and the authorized keys linked to it.
' Only members marked as data members travel through data contract serialization.
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations
Imports Lorvivex.Misc.Validation
Imports System.Runtime.Serialization
Imports System.ComponentModel

<DataContract()>
<MetadataType(GetType(POCOAlgorithms.POCOAlgorithmsMetaData))>
Public Class POCOAlgorithms
    'Datos Simples
    <DataMember>
    <DisplayName("Id")>
    Public Property Id() As Integer

    <DataMember()>
    <DisplayName("Algoritmo")>
    Public Property Algorithm() As String

    <DataMember()>
    <DisplayName("Información")>
    Public Property AlgorithmInformation() As String

    ''' <summary>
    ''' Description has no DataMember attribute, so the data contract serializer skips it when it
    ''' writes or reads this class. The version-product key and the AuthorizedKeys list below are
    ''' skipped too. A deserialized copy holds Nothing or zero for these.
    ''' </summary>
    <DisplayName("Descripción")>
    Public Property Description() As String

    <DataMember()>
    <DisplayName("Observaciones")>
    Public Property Observations() As String

    'Llaves Foráneas
    <DisplayName("Versión-Producto")>
    Public Property IdVersionProductmode() As Integer

    'Propiedad de Navegación

    <DisplayName("Licencias Preactivadas")>
    Public Property AuthorizedKeys() As List(Of POCOAuthorizedkeys)

    Public Class POCOAlgorithmsMetaData
        'Datos Simples
        Public Property Id() As Integer

        Public Property Algorithm() As String

        Public Property AlgorithmInformation() As String

        Public Property Description() As String

        Public Property Observations() As String

        'Llaves Foráneas
        Public Property IdVersionProductmode() As Integer
    End Class
End Class
