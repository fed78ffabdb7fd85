' Carries a user account over the WCF service contract as id, user name, mail, role and password,
' each serialized as its own DataMember.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization

#Region "WCF"
#End Region
<DataContract()>
<MetadataType(GetType(POCOUsers.POCOUsersMetaData))>
Public Class POCOUsers


#Region "WCF"
    <DataMember()> _
    <DisplayName("Id")> _
    Public Property Id As Int32

    <DataMember()> _
    <DisplayName("Password")> _
    Public Property Password As String

    <DataMember()> _
    <DisplayName("Rol")> _
    Public Property Role As String

    <DataMember()> _
    <DisplayName("Usuario")> _
    Public Property UserName As String

    ''' <summary>
    ''' With no Name on DataMember, the name on the wire is the lowercase property name, so renaming
    ''' this property changes the contract.
    ''' </summary>
    <DataMember()> _
    <DisplayName("Mail")> _
    Public Property mail As String

#End Region

    ''' <summary>
    ''' Members count up from 1: Administrator 1, Technician 2, Distributor 3, Client 4, SuperUser
    ''' 5, while the Role property itself stays a String.
    ''' </summary>
    Enum RoleUser
        Administrator = 1
        Technician
        Distributor
        Client
        SuperUser
    End Enum

    Public Class POCOUsersMetaData

#Region "METADATA"

        Public Property Id As Int32

        Public Property Password As String

        Public Property Role As String

        Public Property UserName As String

        Public Property mail As String


#End Region


    End Class

End Class
