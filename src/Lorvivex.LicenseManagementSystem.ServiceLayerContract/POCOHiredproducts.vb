Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Web.Mvc
Imports Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main

''' <summary>
''' Serializable and DataContract both apply. DataContractSerializer sends only DataMember
''' properties, while binary serialization copies every private field, including _Distributor.
''' </summary>
<Serializable()> _
<DataContract()> _
<MetadataType(GetType(POCOHiredproducts.POCOHiredproductsMetaData))> _
Public Class POCOHiredproducts

#Region "Private fields"

    Private _Id As Integer

    Private _IdClient As Integer

    Private _IdVersion As Integer

    ''' <summary>
    ''' Nothing means no distributor. This is the only nullable id here; the other Id fields read 0
    ''' when unset.
    ''' </summary>
    Private _IdDistributor As Nullable(Of Integer)

    ''' <summary>
    ''' Unset Date fields hold Date.MinValue (1/1/0001), not Nothing; only _RenewDate can be empty.
    ''' DataType(DataType.Date) is a display hint and rejects nothing by itself.
    ''' </summary>
    Private _CaducityDate As Date

    Private _AmmountLicenses As Integer

    ''' <summary>
    ''' UnlimitedLicenses and AmmountLicenses are not cross-checked, so the 0 to 99999 range still
    ''' applies when unlimited is True.
    ''' </summary>
    Private _UnlimitedLicenses As Boolean

    ''' <summary>
    ''' The Remote rule on IdProductMode runs only through client script. The browser posts
    ''' IdProductMode together with IdVersion to ModeExists, and server-side validation does not
    ''' repeat the check. Action, controller and IdVersion are named by strings, so renaming any of
    ''' them is not caught by the compiler.
    ''' </summary>
    Private _IdProductMode As Integer

    ''' <summary>
    ''' UpdateDateLimit, OriginalLicenses, CreationDate, IdLicenseType and Distributor carry no
    ''' DataMember, so WCF does not send them. The receiving side gets 0, Date.MinValue or Nothing
    ''' instead.
    ''' </summary>
    Private _UpdateDateLimit As Date

    Private _OriginalLicenses As Integer

    ''' <summary>
    ''' CanAutoRenew, AutoRenewed and RenewDate are independent here, so nothing stops AutoRenewed
    ''' being True while RenewDate is Nothing.
    ''' </summary>
    Private _CanAutoRenew As Boolean

    Private _AutoRenewed As Boolean

    Private _RenewDate As Nullable(Of Date)

    Private _CreationDate As Date

    Private _IdLicenseType As Integer

    Private _Distributor As POCODistributors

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
    <DisplayName("IdCliente")>
    Public Property IdClient() As Integer
        Set(ByVal value As Integer)
            _IdClient = value
        End Set
        Get
            Return _IdClient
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
    <DisplayName("IdVersion")>
    Public Property IdVersion() As Integer
        Set(ByVal value As Integer)
            _IdVersion = value
        End Set
        Get
            Return _IdVersion
        End Get
    End Property

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: int
    '''       SysTypeName: System.Int32
    '''       CsTypeName: Int32
    '''       Nullable: True
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 0
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DataMember()>
    <DisplayName("IdDistribuidor")>
    Public Property IdDistributor() As Nullable(Of Integer)
        Set(ByVal value As Nullable(Of Integer))
            _IdDistributor = value
        End Set
        Get
            Return _IdDistributor
        End Get
    End Property

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: date
    '''       SysTypeName: System.DateTime
    '''       CsTypeName: Date
    '''       Nullable: False
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 0
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DataMember()>
    <DisplayName("Fecha de Caducidad")>
    <DataType(DataType.Date)>
    <[Date](ErrorMessage:="No es una Fecha Válida (dd/mm/aaaa)")>
    Public Property CaducityDate() As Date
        Set(ByVal value As Date)
            _CaducityDate = value
        End Set
        Get
            Return _CaducityDate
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
    <DisplayName("Licencias Restantes")>
    Public Property AmmountLicenses() As Integer
        Set(ByVal value As Integer)
            _AmmountLicenses = value
        End Set
        Get
            Return _AmmountLicenses
        End Get
    End Property

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: bool
    '''       SysTypeName: System.Boolean
    '''       CsTypeName: Boolean
    '''       Nullable: False
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 0
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DataMember()>
    <DisplayName("Licencias Ilimitadas")>
    Public Property UnlimitedLicenses() As Boolean
        Set(ByVal value As Boolean)
            _UnlimitedLicenses = value
        End Set
        Get
            Return _UnlimitedLicenses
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
    <DisplayName("IdProductMode")>
    Public Property IdProductMode() As Integer
        Set(ByVal value As Integer)
            _IdProductMode = value
        End Set
        Get
            Return _IdProductMode
        End Get
    End Property

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: date
    '''       SysTypeName: System.DateTime
    '''       CsTypeName: Date
    '''       Nullable: False
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 0
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <[Date](ErrorMessage:="No es una Fecha Válida (dd/mm/aaaa)")>
    <DisplayName("Limite de actualización")>
    <DataType(DataType.Date)>
    Public Property UpdateDateLimit() As Date
        Set(ByVal value As Date)
            _UpdateDateLimit = value
        End Set
        Get
            Return _UpdateDateLimit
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
    <DisplayName("Licencias Originales")>
    Public Property OriginalLicenses() As Integer
        Set(ByVal value As Integer)
            _OriginalLicenses = value
        End Set
        Get
            Return _OriginalLicenses
        End Get
    End Property

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: bool
    '''       SysTypeName: System.Boolean
    '''       CsTypeName: Boolean
    '''       Nullable: False
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 0
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DataMember()>
    <DisplayName("Es auto-renovable")>
    Public Property CanAutoRenew() As Boolean
        Set(ByVal value As Boolean)
            _CanAutoRenew = value
        End Set
        Get
            Return _CanAutoRenew
        End Get
    End Property

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: bool
    '''       SysTypeName: System.Boolean
    '''       CsTypeName: Boolean
    '''       Nullable: False
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 0
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DataMember()>
    <DisplayName("Se autorenovó")>
    Public Property AutoRenewed() As Boolean
        Set(ByVal value As Boolean)
            _AutoRenewed = value
        End Set
        Get
            Return _AutoRenewed
        End Get
    End Property

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: date
    '''       SysTypeName: System.DateTime
    '''       CsTypeName: Date
    '''       Nullable: True
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 0
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DataMember()>
    <DisplayName("Fecha de renovación")>
    Public Property RenewDate() As Nullable(Of Date)
        Set(ByVal value As Nullable(Of Date))
            _RenewDate = value
        End Set
        Get
            Return _RenewDate
        End Get
    End Property

    ''' <summary>
    '''   DB Column Definition:
    '''       DbTypeName: date
    '''       SysTypeName: System.DateTime
    '''       CsTypeName: Date
    '''       Nullable: False
    '''       Precision: 0
    '''       Scale: 0
    '''       CharMaxLen: 0
    '''       IsStoreGenerated: False
    '''       IsIdentity: False
    ''' </summary>
    <DisplayName("Fecha de alta")>
    <DataType(DataType.Date)>
    Public Property CreationDate() As Date
        Set(ByVal value As Date)
            _CreationDate = value
        End Set
        Get
            Return _CreationDate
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
    <DisplayName("Tipo de Licencia")>
    Public Property IdLicenseType() As Integer
        Set(ByVal value As Integer)
            _IdLicenseType = value
        End Set
        Get
            Return _IdLicenseType
        End Get
    End Property

    ''' <summary>
    ''' Not a DataMember and has no metadata entry. IdDistributor is what crosses the service
    ''' boundary, and nothing here keeps the two in step.
    ''' </summary>
    Public Property Distributor() As POCODistributors
        Set(ByVal value As POCODistributors)
            _Distributor = value
        End Set
        Get
            Return _Distributor
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Los metadatos se definen en una clase anidada,
    ''' </summary>
    Public Class POCOHiredproductsMetaData

        Public Property Id As Integer

        ''' <summary>
        ''' An Integer is never Nothing, so Required does not reject 0 here or on IdVersion and
        ''' IdLicenseType. It only matters for an empty posted field.
        ''' </summary>
        <Required(ErrorMessage:="El Identificador de Cliente es obligatorio")>
        Public Property IdClient As Integer

        <Required(ErrorMessage:="La versión es obligatorio")>
        Public Property IdVersion As Integer

        Public Property CaducityDate As Date

        ''' <summary>
        ''' Range is inclusive: 0 and 99999 pass, while -1 and 100000 fail with that message.
        ''' </summary>
        <Required(ErrorMessage:="La Cantidad de licencias es obligatoria")>
        <Range(0, 99999, ErrorMessage:="Cantidad de licencias incorrecta")>
        Public Property AmmountLicenses As Integer

        Public Property UnlimitedLicenses As Boolean

#Region "Validaciones"

        '=================================================================================
        ' Válidación asíncrona en backend usando ajax
        ' "ModeExists" => Acción del controlador HiredProducts que aloja la validación
        ' IdVersion => Campo adicional de productos contratados con el que se relacione el modo
        '=================================================================================
        <Remote("ModeExists", "HiredProducts", AdditionalFields:="IdVersion")>
        Public Property IdProductMode As Integer

        Public Property UpdateDateLimit As Date

        Public Property CanAutoRenew As Boolean

        Public Property AutoRenewed As Boolean

        Public Property RenewDate As Nullable(Of Date)

        Public Property CreationDate As Date

        <Required(ErrorMessage:="El tipo de licencia es obligatorio")>
        Public Property IdLicenseType As Integer

#End Region
    End Class
End Class
