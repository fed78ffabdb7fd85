' Describes a product by name and description for the service contract. IsDeterminant and
' DeterminantLicenseProduct have no DataMember, so data contract serialization leaves them out.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.ComponentModel.DataAnnotations

<DataContract()>
<MetadataType(GetType(POCOProducts.POCOProductsMetaData))>
Public Class POCOProducts
#Region "Constructor"
    Public Sub New()

    End Sub
#End Region

#Region "Propiedades"
    <DataMember()>
    <DisplayName("Id")>
    Public Property Id As Integer

    <DataMember()>
    <DisplayName("Producto")>
    Public Property Product As String

    <DataMember()>
    <DisplayName("Descripcion")>
    Public Property Description As String

    <DisplayName("Es Condicionante")>
    Public Property IsDeterminant As Boolean
#End Region

#Region "Propiedades Extendidas"
    ''' <summary>
    ''' This stays Nothing unless a caller assigns it.
    ''' </summary>
    Public Property DeterminantLicenseProduct As POCODeterminantlicenseproduct
#End Region

#Region "MetaData"
    Public Class POCOProductsMetaData
        Public Property Id As Integer

        ''' <summary>
        ''' Required rejects Nothing and, by default, empty or whitespace text for both Product and
        ''' Description.
        ''' </summary>
        <Required(ErrorMessage:="El nombre es obligatorio")>
        Public Property Product As String

        <Required(ErrorMessage:="La descripción es obligatoria")>
        Public Property Description As String

        Public Property IsDeterminant As Boolean
    End Class
#End Region


End Class
