Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Id and InformationType are DataMembers. Description is not, so WCF leaves it Nothing on the
''' receiving side.
''' </summary>
<DataContract()> _
<MetadataType(GetType(POCOInformationtypes.POCOInformationtypesMetaData))> _
Public Class POCOInformationtypes

#Region "Private fields"

    Private _Id As Integer

    Private _InformationType As String

    ''' <summary>
    ''' The column note marks Description nullable, up to 150 characters, so Nothing is an expected
    ''' value rather than an error.
    ''' </summary>
    Private _Description As String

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
    '''       CharMaxLen: 100
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DataMember()>
    <DisplayName("Tipo")>
    Public Property InformationType() As String
        Set(ByVal value As String)
            _InformationType = value
        End Set
        Get
            Return _InformationType
        End Get
    End Property

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: varchar
    '''       SysTypeName: System.String
    '''       CsTypeName: String
    '''       Nullable: True
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 150
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DisplayName("Descripción")>
    Public Property Description() As String
        Set(ByVal value As String)
            _Description = value
        End Set
        Get
            Return _Description
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Los metadatos se definen en una clase anidada,
    ''' </summary>
    Public Class POCOInformationtypesMetaData
        ''' <summary>
        ''' No attributes, so InformationType may be empty, and neither its 100-character limit nor
        ''' uniqueness is checked here.
        ''' </summary>
        Public Property Id As Integer

        Public Property InformationType As String

        Public Property Description As String
    End Class


End Class
