Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Each row pairs one IdInformationProfile with one IdInformationType, and POCOInformationprofile
''' holds a list of these. All three properties are DataMembers.
''' </summary>
<DataContract()> _
<MetadataType(GetType(POCOInformationProfileConfig.POCOInformationProfileConfigMetaData))> _
Public Class POCOInformationProfileConfig

#Region "Private fields"

    Private _Id As Integer

    Private _IdInformationProfile As Integer

    Private _IdInformationType As Integer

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
    <DisplayName("IdInformationProfile")>
    Public Property IdInformationProfile() As Integer
        Set(ByVal value As Integer)
            _IdInformationProfile = value
        End Set
        Get
            Return _IdInformationProfile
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
    <DisplayName("IdInformationType")>
    Public Property IdInformationType() As Integer
        Set(ByVal value As Integer)
            _IdInformationType = value
        End Set
        Get
            Return _IdInformationType
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Los metadatos se definen en una clase anidada,
    ''' </summary>
    Public Class POCOInformationProfileConfigMetaData

        ''' <summary>
        ''' No attributes, so ids of 0 and duplicate profile and type pairs pass. Nothing in this
        ''' class checks that the ids exist or that a pair is unique.
        ''' </summary>
        Public Property Id As Integer

        Public Property IdInformationProfile As Integer

        Public Property IdInformationType As Integer
    End Class

End Class
