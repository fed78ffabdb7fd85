' Describes a tag, optionally tied to a product, through Id, a nullable IdProduct and the Tag
' text, all three sent as data members. The metadata class mirrors them without attributes, so no
' annotation validation runs on them.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports System.Web.Mvc
Imports Misc

<DataContract()> _
<MetadataType(GetType(POCOConfigdatatags.POCOConfigdatatagsMetaData))> _
Public Class POCOConfigdatatags
#Region "Properties"
    Private _Id As Integer
    <DataMember()>
    <DisplayName("Id")>
    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property

    ''' <summary>
    ''' Integer? lets the product link be Nothing, unlike Id, which defaults to 0. Readers should
    ''' check HasValue before reading Value, because Value throws when there is no product.
    ''' </summary>
    Private _IdProduct As Integer?
    <DataMember()>
    <DisplayName("IdProduct")>
    Public Property IdProduct As Integer?
        Get
            Return _IdProduct
        End Get
        Set(value As Integer?)
            _IdProduct = value
        End Set
    End Property

    Private _Tag As String
    <DataMember()>
    <DisplayName("Tag")>
    Public Property Tag As String
        Get
            Return _Tag
        End Get
        Set(value As String)
            _Tag = value
        End Set
    End Property
#End Region

#Region "MetaData"

    ''' <summary>
    ''' Its three properties mirror the outer class by name; the provider throws for any name here
    ''' that has no counterpart.
    ''' </summary>
    Public Class POCOConfigdatatagsMetaData
        Private _Id As Integer
        Public Property Id As Integer
            Get
                Return _Id
            End Get
            Set(value As Integer)
                _Id = value
            End Set
        End Property

        Private _IdProduct As Integer?
        Public Property IdProduct As Integer?
            Get
                Return _IdProduct
            End Get
            Set(value As Integer?)
                _IdProduct = value
            End Set
        End Property

        Private _Tag As String
        Public Property Tag As String
            Get
                Return _Tag
            End Get
            Set(value As String)
                _Tag = value
            End Set
        End Property

    End Class
#End Region

End Class
