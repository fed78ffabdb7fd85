Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Lapse and InformationProfileConfigs have no DataMember and are not sent over WCF; the other
''' fields are.
''' </summary>
<DataContract()> _
<MetadataType(GetType(POCOInformationprofile.InformationprofileMetaData))> _
Public Class POCOInformationprofile

#Region "Private fields"

    Private _Id As Integer

    Private _Name As String

    Private _Description As String

    ''' <summary>
    ''' Lapse is in days by its label. Without DataMember it arrives as 0 at the receiver, even
    ''' though the metadata marks it required.
    ''' </summary>
    Private _Lapse As Integer

    ''' <summary>
    ''' StartInterval, EndInterval and RetryTime are minutes by their labels, and the Integers carry
    ''' no unit. Comparing them with Lapse needs a conversion: 2 days is 2880 minutes.
    ''' </summary>
    Private _StartInterval As Integer

    ''' <summary>
    ''' Nothing here requires EndInterval to be at or above StartInterval, or any value to be
    ''' positive. 0 and negatives pass the Required checks.
    ''' </summary>
    Private _EndInterval As Integer

    Private _Retries As Integer

    Private _RetryTime As Integer

    ''' <summary>
    ''' The initializer gives a newly constructed profile an empty list. DataContractSerializer
    ''' creates instances without running initializers, and this member is not serialized, so a
    ''' received profile holds Nothing here. The setter also accepts Nothing.
    ''' </summary>
    Private _InformationProfileConfigs As New List(Of POCOInformationProfileConfig)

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
    <DisplayName("Nombre")>
    Public Property Name() As String
        Set(ByVal value As String)
            _Name = value
        End Set
        Get
            Return _Name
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
    '''       CharMaxLen: 255
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DataMember()>
    <DisplayName("Descripción")>
    Public Property Description() As String
        Set(ByVal value As String)
            _Description = value
        End Set
        Get
            Return _Description
        End Get
    End Property

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: int
    '''       SysTypeName: System.Int32
    '''       CsTypeName: Int32
    '''       Nullable: False
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 0
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DisplayName("Lapso (En Días)")>
    Public Property Lapse() As Integer
        Set(ByVal value As Integer)
            _Lapse = value
        End Set
        Get
            Return _Lapse
        End Get
    End Property

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: int
    '''       SysTypeName: System.Int32
    '''       CsTypeName: Int32
    '''       Nullable: False
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 0
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DataMember()>
    <DisplayName("Minutos de espera")>
    Public Property StartInterval() As Integer
        Set(ByVal value As Integer)
            _StartInterval = value
        End Set
        Get
            Return _StartInterval
        End Get
    End Property

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: int
    '''       SysTypeName: System.Int32
    '''       CsTypeName: Int32
    '''       Nullable: False
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 0
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DataMember()>
    <DisplayName("Minutos de límite")>
    Public Property EndInterval() As Integer
        Set(ByVal value As Integer)
            _EndInterval = value
        End Set
        Get
            Return _EndInterval
        End Get
    End Property

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: int
    '''       SysTypeName: System.Int32
    '''       CsTypeName: Int32
    '''       Nullable: False
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 0
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DataMember()>
    <DisplayName("Num. De Reintentos")>
    Public Property Retries() As Integer
        Set(ByVal value As Integer)
            _Retries = value
        End Set
        Get
            Return _Retries
        End Get
    End Property

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: int
    '''       SysTypeName: System.Int32
    '''       CsTypeName: Int32
    '''       Nullable: False
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 0
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DataMember()>
    <DisplayName("Minutos entre reintentos")>
    Public Property RetryTime() As Integer
        Set(ByVal value As Integer)
            _RetryTime = value
        End Set
        Get
            Return _RetryTime
        End Get
    End Property

#End Region

    Public Property InformationProfileConfigs As List(Of POCOInformationProfileConfig)
        Set(ByVal value As List(Of POCOInformationProfileConfig))
            _InformationProfileConfigs = value
        End Set
        Get
            Return _InformationProfileConfigs
        End Get
    End Property

    ''' <summary>
    ''' Los metadatos se definen en una clase anidada,
    ''' </summary>
    Public Class InformationprofileMetaData
        Public Property Id As Integer

        ''' <summary>
        ''' Required rejects Nothing, empty and whitespace-only strings for Name and Description.
        ''' Length against the 50 and 255 column limits is not checked.
        ''' </summary>
        <Required(ErrorMessage:="El Nombre es obligatorio")>
        Public Property Name As String

        <Required(ErrorMessage:="Una descripción es obligatoria")>
        Public Property Description As String

        ''' <summary>
        ''' Required on these Integers never rejects 0, because an Integer is never Nothing; it only
        ''' fails on a missing posted value.
        ''' </summary>
        <Required(ErrorMessage:="Una lapso es obligatorio")>
        Public Property Lapse As Integer

        <Required(ErrorMessage:="El intervalo es obligatorio")>
        Public Property StartInterval As Integer

        <Required(ErrorMessage:="Una lapso es obligatorio")>
        Public Property EndInterval As Integer

        <Required(ErrorMessage:="El num. de reintentos es obligatorio")>
        Public Property Retries As Integer

        <Required(ErrorMessage:="El tiempo entre reintentos es obligatorio")>
        Public Property RetryTime As Integer
    End Class
End Class
