' Carries an agent update record across the service contract: its update code, launch date,
' download address, release text fields, the version id it belongs to and a list of extra strings.
' Every property is marked as a data member, so data contract serialization includes each one.
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports System.ComponentModel

<DataContract()>
<MetadataType(GetType(POCOAgentupdates.POCOAgentupdatesMetaData))>
Public Class POCOAgentupdates
    'Datos Simples
    <DataMember>
    <DisplayName("Id")>
    Public Property Id() As Integer

    <DataMember()>
    <DisplayName("Código de Actualización")>
    Public Property UpdateCode() As Integer

    <DataMember()>
    <DisplayName("Fecha de Lanzamiento")>
    Public Property LaunchDate() As Date

    <DataMember()>
    <DisplayName("Url")>
    Public Property Url() As String

    <DataMember()>
    <DisplayName("Mejoras")>
    Public Property Enhancements() As String

    <DataMember()>
    <DisplayName("Errores Conocidos")>
    Public Property KnownIssues() As String

    <DataMember()>
    <DisplayName("Notas")>
    Public Property Notes() As String

    <DataMember()>
    <DisplayName("Id Version")>
    Public Property IdVersion() As Integer

    <DataMember()>
    <DisplayName("Id Version")>
    Public Property AdditionalData() As List(Of String)

    ''' <summary>
    ''' The MetadataType attribute on the outer class names this metadata companion, and its
    ''' properties are matched to the outer ones by name. Any annotation placed here applies to the
    ''' outer property of the same name. AdditionalData has no counterpart here.
    ''' </summary>
    Public Class POCOAgentupdatesMetaData
        'Datos Simples
        Public Property Id() As Integer

        Public Property UpdateCode() As Integer

        Public Property LaunchDate() As Date

        Public Property Url() As String

        Public Property Enhancements() As String

        Public Property KnownIssues() As String

        Public Property Notes() As String

        Public Property IdVersion() As Integer
    End Class
End Class
