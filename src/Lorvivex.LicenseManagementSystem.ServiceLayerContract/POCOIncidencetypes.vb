Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Same shape as POCOIncidencestatus: every property is a DataMember, and the nested metadata class
''' is matched to the properties by name.
''' </summary>
<DataContract()> _
<MetadataType(GetType(POCOIncidencetypes.POCOIncidencetypesMetaData))> _
Public  Class POCOIncidencetypes

#Region "Private fields"

    Private _Id As Integer

    Private _IncidenceType As String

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
    <DisplayName("Tipo")>
    Public Property IncidenceType() As String
        Set(ByVal value As String)
            _IncidenceType = value
        End Set
        Get
            Return _IncidenceType
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Los metadatos se definen en una clase anidada,
    ''' </summary>
    Public Class POCOIncidencetypesMetaData
        ''' <summary>
        ''' Names here must match the outer class exactly, because a metadata property with no
        ''' counterpart is rejected when the metadata is read. With no attributes, IncidenceType may
        ''' be empty or Nothing.
        ''' </summary>
        Public Property Id As Integer

        Public Property IncidenceType As String
    End Class

End Class
