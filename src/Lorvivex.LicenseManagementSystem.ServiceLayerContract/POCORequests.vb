' Describes one license request as a data contract: which computer, version, agent, reason,
' license type and mode it concerns, when it was made, whether and how it was attended, and the
' authorized key. The keys travel alongside the linked license, computer and client objects, which
' are serialized as part of the same graph. The nested metadata class repeats most scalar
' properties without attributes, so it adds no validation.
Option Explicit On
Option Strict On

Imports System.Runtime.Serialization
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel

<DataContract()> _
<MetadataType(GetType(POCORequests.POCORequestsMetaData))> _
Public Class POCORequests

#Region " Metadata "

    Public Sub New()
    End Sub


    <DataMember()>
    <DisplayName("Id")>
    Public Property Id As Integer

    ''' <summary>
    ''' Nullable, so a request may exist without a computer; the same holds for the attending user
    ''' and distributor below.
    ''' </summary>
    <DataMember()>
    <DisplayName("Id Equipo")>
    Public Property IdComputer As Integer?

    <DataMember()>
    <DisplayName("Id Version")>
    Public Property IdVersion As Integer

    <DataMember()>
    <DisplayName("Id Agente")>
    Public Property IdAgent As Integer

    <DataMember()>
    <DisplayName("Id Rázón de la petición")>
    Public Property IdRequestReason As Integer

    <DataMember()>
    <DisplayName("Id Tipo de Licencia")>
    Public Property IdLicenseType As Integer

    ''' <summary>
    ''' A plain Date, so a request built without setting it carries Date.MinValue rather than no
    ''' value.
    ''' </summary>
    <DataMember()>
    <DisplayName("Fecha de petición")>
    Public Property RequestDate As Date

    <DataMember()>
    <DisplayName("Concedida")>
    Public Property Granted As Boolean

    <DataMember()>
    <DisplayName("Atención Automática")>
    Public Property AutomatedAttend As Boolean

    ''' <summary>
    ''' Nullable, so it can stay empty while RequestDate cannot.
    ''' </summary>
    <DataMember()>
    <DisplayName("Fecha de Atención")>
    Public Property AttendedDate As Date?

    <DataMember()>
    <DisplayName("Id Atendido por")>
    Public Property IdAttendedBy As Integer?

    <DataMember()>
    <DisplayName("Id Distribuidor")>
    Public Property IdDistributor As Integer?

    <DataMember()>
    <DisplayName("Id Modalidad")>
    Public Property IdMode As Integer

    <DataMember()>
    <DisplayName("AuthorizedKey")>
    Public Property AuthorizedKey As String

    <DataMember()>
    <DisplayName("Id Versión Instalada")>
    Public Property IdInstalledVersion As Integer

    ''' <summary>
    ''' Linked objects carry DataMember too, so sending a request also serializes whatever license,
    ''' computer and client objects are attached; null ones go as empty members.
    ''' </summary>
    <DataMember()>
    <DisplayName("Licencia")>
    Public Property License As POCOLicenses

    <DataMember()>
    <DisplayName("Equipo")>
    Public Property Computer As POCOComputers

    <DataMember()>
    <DisplayName("Cliente")>
    Public Property Client As POCOClients

#End Region

#Region " Class MetaData "

    Public Class POCORequestsMetaData
        Public Sub New()
        End Sub


        Public Property Id As Integer

        Public Property IdComputer As Integer?

        Public Property IdVersion As Integer

        Public Property IdAgent As Integer

        Public Property IdRequestReason As Integer

        Public Property IdLicenseType As Integer

        Public Property RequestDate As Date

        Public Property Granted As Boolean

        Public Property AutomatedAttend As Boolean

        Public Property AttendedDate As Date?

        Public Property IdAttendedBy As Integer?

        Public Property IdDistributor As Integer?

        Public Property IdMode As Integer

        Public Property IdInstalledVersion As Integer

    End Class

#End Region

End Class
