' Represents an authorized license key within a package, with its usage count, a revocation flag
' and optional expiry and update end dates. The class is marked both as a data contract and as
' Serializable, so the two serialization paths see different sets of members.
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations
Imports Lorvivex.Misc.Validation
Imports System.Runtime.Serialization
Imports System.ComponentModel

<DataContract()>
<Serializable>
<MetadataType(GetType(POCOAuthorizedkeys.POCOAuthorizedkeysMetaData))>
Public Class POCOAuthorizedkeys
    'Datos Simples
    <DataMember()>
    <DisplayName("Id")>
    Public Property Id() As Integer

    <DataMember()>
    <DisplayName("IdPackage")>
    Public Property IdPackage() As Integer

    <DataMember()>
    <DisplayName("Clave Autorizada")>
    Public Property AuthorizedKey() As String

    <DataMember()>
    <DisplayName("Veces Usada")>
    Public Property TimesUsed() As Integer

    ''' <summary>
    ''' Revoked has no DataMember attribute, so data contract serialization skips it and a received
    ''' copy reads False. Formatters that rely on Serializable still write its backing field along
    ''' with the rest.
    ''' </summary>
    <DisplayName("Revocada")>
    Public Property Revoked() As Boolean

    ''' <summary>
    ''' Nullable, so a key can carry no expiry date at all, and Nothing here is distinct from any
    ''' real date.
    ''' </summary>
    <DataMember()>
    <DisplayName("Fecha Final de Caducidad")>
    Public Property FinalCadDate() As Nullable(Of Date)

    <DataMember()>
    <DisplayName("Fecha Final de Actualización")>
    Public Property FinalUpDate() As Nullable(Of Date)

    Public Class POCOAuthorizedkeysMetaData
        'Datos Simples
        Public Property Id() As Integer

        Public Property IdPackage() As Integer

        Public Property AuthorizedKey() As String

        Public Property TimesUsed() As Integer

        Public Property FinalCadDate() As Nullable(Of Date)

        Public Property FinalUpDate() As Nullable(Of Date)

        Public Property Revoked() As Boolean
    End Class
End Class
