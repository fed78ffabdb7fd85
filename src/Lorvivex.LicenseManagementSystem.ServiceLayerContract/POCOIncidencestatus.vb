Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Only members marked DataMember cross the WCF boundary. MetadataType points DataAnnotations and
''' MVC at the nested class below for their attributes.
''' </summary>
<DataContract()> _
<MetadataType(GetType(POCOIncidencestatus.POCOIncidencestatusMetaData))> _
Public Class POCOIncidencestatus

#Region "Private fields"

    Private _Id As Integer

    Private _Status As String

#End Region

#Region "Property Declarations"

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: int
    '''       SysTypeName: System.Int32
    '''       CsTypeName: Int32
    '''       Nullable: False
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 0
    '''       IsStoreGenerated: True
    '''       IsIdentity: True
    '''       StoreGeneratedPattern: Identity
    ''' </summary>
    <DataMember()>
    <DisplayName("Id")>
    Public Property Id() As Integer
        Set(ByVal value As Integer)
            _Id = value
        End Set
        Get
            Return _Id
        End Get
    End Property

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: varchar
    '''       SysTypeName: System.String
    '''       CsTypeName: String
    '''       Nullable: false
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 50
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DataMember()>
    <DisplayName("Estado")>
    Public Property Status() As String
        Set(ByVal value As String)
            _Status = value
        End Set
        Get
            Return _Status
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Los metadatos se definen en una clase anidada,
    ''' </summary>
    Public Class POCOIncidencestatusMetaData
        ''' <summary>
        ''' The nested class adds no rules, so an empty or Nothing Status passes validation. The
        ''' 50-character column limit is not checked here.
        ''' </summary>
        Public Property Id As Integer

        Public Property Status As String
    End Class
End Class
