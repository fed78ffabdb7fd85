' Data contract for one string Value tied to an IdLicenseConfig and an IdConfigDataTag, with an
' optional POCOConfigdatatags object held in ConfigDataTag. The four scalar properties are data
' members and pass through the data contract serializer. ConfigDataTag is not a data member, so it
' is left out and arrives as Nothing unless the receiving side fills it.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

<DataContract()>
<MetadataType(GetType(POCOGenericdatavalues.POCOGenericdatavaluesMetaData))> _
Public Class POCOGenericdatavalues

#Region "Public Members"
    Private _Id As Integer
    <DataMember(), DisplayName("Id")>
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Private _IdLicenseConfig As Integer
    <DataMember(), DisplayName("Id LicenseConfig")>
    Public Property IdLicenseConfig() As Integer
        Get
            Return _IdLicenseConfig
        End Get
        Set(ByVal value As Integer)
            _IdLicenseConfig = value
        End Set
    End Property

    Private _IdConfigDataTag As Integer
    <DataMember(), DisplayName("Id ConfigDataTag")>
    Public Property IdConfigDataTag() As Integer
        Get
            Return _IdConfigDataTag
        End Get
        Set(ByVal value As Integer)
            _IdConfigDataTag = value
        End Set
    End Property

    Private _Value As String
    <DataMember(), DisplayName("Valor")>
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal value As String)
            _Value = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing in this class keeps ConfigDataTag in step with IdConfigDataTag; setting one does not
    ''' change the other.
    ''' </summary>
    Private _ConfigDataTag As POCOConfigdatatags
    Public Property ConfigDataTag() As POCOConfigdatatags
        Get
            Return _ConfigDataTag
        End Get
        Set(ByVal value As POCOConfigdatatags)
            _ConfigDataTag = value
        End Set
    End Property
#End Region

#Region "MetaData"
    ''' <summary>
    ''' The metadata class declares no attributes and omits ConfigDataTag, so it adds no validation
    ''' or display rules.
    ''' </summary>
    Public Class POCOGenericdatavaluesMetaData

        Public Property Id() As Integer
        Public Property IdLicenseConfig() As Integer
        Public Property IdConfigDataTag() As Integer
        Public Property Value() As String

    End Class
#End Region

End Class
