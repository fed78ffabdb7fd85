' Defines a serializable data contract for an administrative user account: login name, password,
' display name, mail address, and role and ban flags. Properties are DataMembers with Spanish
' DisplayName captions, while the validation rules live on the nested metadata class linked
' through MetadataType.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization

<DataContract()> _
<MetadataType(GetType(POCOAdminlorvivex.POCOAdminlorvivexMetaData))> _
Public Class POCOAdminlorvivex


    Public Sub New()

    End Sub

    Public Class POCOAdminlorvivexMetaData

        Public Sub New()

        End Sub

        Public Property Id As Integer

        ''' <summary>
        ''' Required rules here apply to the outer UserName, Name and Mail properties by matching
        ''' names, and validation reports their Spanish ErrorMessage text when a value is missing.
        ''' </summary>
        <Required(ErrorMessage:="El Usuario es obligatorio")> _
        Public Property UserName As String

        Public Property Password As String

        <Required(ErrorMessage:="El Nombre es obligatorio")> _
        Public Property Name As String

        ''' <summary>
        ''' Mail is checked by both attributes, so an absent value fails Required and a present
        ''' value must also pass the Mail attribute.
        ''' </summary>
        <Mail(ErrorMessage:="No es un Email Válido")> _
        <Required(ErrorMessage:="El Mail es obligatorio")> _
        Public Property Mail As String

        ''' <summary>
        ''' The order here differs from the outer class, which does no harm because matching is by
        ''' name, not by position.
        ''' </summary>
        Public Property SuperUser As Boolean

        Public Property Technician As Boolean

        Public Property Administrator As Boolean

        Public Property Ban As Boolean

    End Class

    <DataMember()> _
    <DisplayName("Id")> _
    Public Property Id As Integer

    <DataMember()> _
    <DisplayName("Usuario")> _
    Public Property UserName As String


    <DataMember()> _
    <DisplayName("Password")> _
    Public Property Password As String


    <DataMember()> _
    <DisplayName("Nombre")> _
    Public Property Name As String

    <DataMember()> _
    <DisplayName("Mail")> _
    Public Property Mail As String


    <DataMember()> _
    <DisplayName("Técnico")> _
    Public Property Technician As Boolean


    <DataMember()> _
    <DisplayName("SuperUser")> _
    Public Property SuperUser As Boolean


    <DataMember()> _
    <DisplayName("Administrador")> _
    Public Property Administrator As Boolean


    <DataMember()> _
    <DisplayName("Baneado")> _
    Public Property Ban As Boolean

End Class
