' Plain data holder for the data contract serializer to move between service and caller. Each
' property is a getter and setter over its own private field, and each is marked as a data member,
' so all seven values are serialized. The nested metadata class is linked through MetadataType but
' carries no attributes, so it adds no validation or display rules.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

<DataContract()>
<MetadataType(GetType(POCODisableupdates.POCODisableupdatesMetaData))> _
Public Class POCODisableupdates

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
    Private _IdLicense As Integer
    <DataMember(), DisplayName("IdLicense")>
    Public Property IdLicense() As Integer
        Get
            Return _IdLicense
        End Get
        Set(ByVal value As Integer)
            _IdLicense = value
        End Set
    End Property
    Private _Reason As String
    <DataMember(), DisplayName("Reason")>
    Public Property Reason() As String
        Get
            Return _Reason
        End Get
        Set(ByVal value As String)
            _Reason = value
        End Set
    End Property
    Private _IdDisableBy As Integer
    <DataMember(), DisplayName("IdDisableBy")>
    Public Property IdDisableBy() As Integer
        Get
            Return _IdDisableBy
        End Get
        Set(ByVal value As Integer)
            _IdDisableBy = value
        End Set
    End Property
    Private _DateSince As Date
    <DataMember(), DisplayName("DateSince")>
    Public Property DateSince() As Date
        Get
            Return _DateSince
        End Get
        Set(ByVal value As Date)
            _DateSince = value
        End Set
    End Property
    ''' <summary>
    ''' Nullable, so a record may have no DateUntil at all, and callers must check HasValue before
    ''' reading Value. DateSince, by contrast, always holds a Date, which is DateTime.MinValue when
    ''' never set.
    ''' </summary>
    Private _DateUntil As Nullable(Of Date)
    <DataMember(), DisplayName("DateUntil")>
    Public Property DateUntil() As Nullable(Of Date)
        Get
            Return _DateUntil
        End Get
        Set(ByVal value As Nullable(Of Date))
            _DateUntil = value
        End Set
    End Property
    ''' <summary>
    ''' Nullable like DateUntil, so Nothing means no IdReactivatedBy is recorded. IdDisableBy, by
    ''' contrast, is a plain Integer that defaults to 0.
    ''' </summary>
    Private _IdReactivatedBy As Nullable(Of Integer)
    <DataMember(), DisplayName("IdReactivatedBy")>
    Public Property IdReactivatedBy() As Nullable(Of Integer)
        Get
            Return _IdReactivatedBy
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _IdReactivatedBy = value
        End Set
    End Property
#End Region

#Region "MetaData"
    ''' <summary>
    ''' For MetadataType to pair the properties, their names must match the outer class exactly.
    ''' Attributes added here are read as if they were placed on the matching outer property.
    ''' </summary>
    Public Class POCODisableupdatesMetaData
        Public Property Id() As Integer
        Public Property IdLicense() As Integer
        Public Property Reason() As String
        Public Property IdDisableBy() As Integer
        Public Property DateSince() As Date
        Public Property DateUntil() As Nullable(Of Date)
        Public Property IdReactivatedBy() As Nullable(Of Integer)
    End Class
#End Region

End Class
