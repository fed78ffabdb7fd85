' Carries one incidence record across the service boundary as a WCF data contract, with Spanish
' display labels and a nested metadata class matched to properties by name. Only members marked
' DataMember are serialized, so the four related-object properties stay local to the process that
' fills them.
Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

<DataContract()>
<MetadataType(GetType(POCOIncidences.POCOIncidencesMetaData))>
Public Class POCOIncidences

    <DataMember()> <DisplayName("Id")> Public Property Id As Integer
    <DataMember()> <DisplayName("Fecha")> Public Property IncidenceDate As Date
    <DataMember()> <DisplayName("Id Tipo Incidencia")> Public Property IdIncidenceType As Integer
    <DataMember()> <DisplayName("Id Status Indidencia")> Public Property IdIncidenceStatus As Integer
    ''' <summary>
    ''' IdUser, IdAttendedby and CloseDate are nullable, so readers must handle Nothing, while the
    ''' other value members read as 0 or Date.MinValue when unset.
    ''' </summary>
    <DataMember()> <DisplayName("Id Usuario")> Public Property IdUser As Nullable(Of Integer)
    <DataMember()> <DisplayName("Rol")> Public Property Role As String
    <DataMember()> <DisplayName("Id Atendido por")> Public Property IdAttendedby As Nullable(Of Integer)
    <DataMember()> <DisplayName("Incidencia")> Public Property Incidence As String
    <DataMember()> <DisplayName("Comentarios del administrador")> Public Property AdminComments As String
    <DataMember()> <DisplayName("Fecha de Cierre")> Public Property CloseDate As Nullable(Of Date)
    <DataMember()> <DisplayName("Gravedad")> Public Property Severity As Integer

    ''' <summary>
    ''' Each related object starts as an empty instance rather than Nothing, but
    ''' DataContractSerializer skips initializers, so on a deserialized copy these are Nothing.
    ''' </summary>
    Public Property User As POCOUsers = New POCOUsers
    Public Property IncidenceType As POCOIncidencetypes = New POCOIncidencetypes
    Public Property Status As POCOIncidencestatus = New POCOIncidencestatus
    Public Property AttendedAdmin As POCOAdminlorvivex = New POCOAdminlorvivex

    ''' <summary>
    ''' Metadata is matched by property name, and these members carry no attributes.
    ''' </summary>
    Public Class POCOIncidencesMetaData
        Public Property Id As Integer
        Public Property IncidenceDate As Date
        Public Property IdIncidenceType As Integer
        Public Property IdIncidenceStatus As Integer
        Public Property IdUser As Integer
        Public Property Role As String
        Public Property IdAttendedby As Nullable(Of Integer)
        Public Property Incidence As String
        Public Property AdminComments As String
        Public Property CloseDate As Nullable(Of Date)
        Public Property Severity As Integer
    End Class

End Class
