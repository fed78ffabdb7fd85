' Carries one client record between layers. DataContract and DataMember choose which properties
' are serialized, and DisplayName gives the Spanish labels that views show. The validation rules
' sit on the nested metadata class, not on these properties, and MetadataType applies them by
' matching property names, so a rename has to be made in both classes. The CIF and UserName rules
' also call the Clients controller through Remote and send the record's Id with the value. Ten of
' the fifteen properties are data members; the contact fields, the profile id and the product list
' are left out of data-contract serialization.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports System.Web.Mvc
Imports Misc

<Serializable()> _
<DataContract()> _
<MetadataType(GetType(POCOClients.POCOClientsMetaData))> _
Public Class POCOClients
    ''' <summary>
    ''' Every new instance starts with an empty list rather than Nothing, so callers can Add hired
    ''' products straight away. DataContractSerializer does not run constructors, and this list is
    ''' not a data member, so on an object rebuilt by that serializer the field stays Nothing.
    ''' </summary>
    Public Sub New()
        ListOfHiredProducts = New List(Of POCOHiredproducts)
    End Sub

    Private _Id As Integer
    ''' <summary>
    ''' An unset Id holds 0, the Integer default, and that 0 is what the Remote checks on CIF and
    ''' UserName send as their extra field.
    ''' </summary>
    <DataMember()>
    <DisplayName("Id")>
    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property

    Private _CIF As String
    ''' <summary>
    ''' The label reads NIF/CIF; the exact-length and availability rules for this value are on the
    ''' metadata class's CIF property.
    ''' </summary>
    <DataMember()>
    <DisplayName("NIF/CIF")>
    Public Property CIF As String
        Get
            Return _CIF
        End Get
        Set(value As String)
            _CIF = value
        End Set
    End Property

    Private _Name As String
    <DataMember()>
    <DisplayName("Nombre")>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    Private _Address As String
    <DataMember()>
    <DisplayName("Dirección")>
    Public Property Address As String
        Get
            Return _Address
        End Get
        Set(value As String)
            _Address = value
        End Set
    End Property

    Private _City As String
    <DataMember()>
    <DisplayName("Ciudad")>
    Public Property City As String
        Get
            Return _City
        End Get
        Set(value As String)
            _City = value
        End Set
    End Property

    Private _Mail As String
    <DataMember()>
    <DisplayName("Mail")> _
    Public Property Mail As String
        Get
            Return _Mail
        End Get
        Set(value As String)
            _Mail = value
        End Set
    End Property

    Private _Phone As String
    <DataMember()>
    <DisplayName("Teléfono")> _
    Public Property Phone As String
        Get
            Return _Phone
        End Get
        Set(value As String)
            _Phone = value
        End Set
    End Property

    Private _PaymentsUpToDate As Boolean
    <DataMember()>
     <DisplayName("Al corriente de Pago")>
    Public Property PaymentsUpToDate As Boolean
        Get
            Return _PaymentsUpToDate
        End Get
        Set(value As Boolean)
            _PaymentsUpToDate = value
        End Set
    End Property

    Private _UserName As String
    <DataMember()>
    <DisplayName("Usuario")>
    Public Property UserName As String
        Get
            Return _UserName
        End Get
        Set(value As String)
            _UserName = value
        End Set
    End Property

    ''' <summary>
    ''' The password is serialized like the other data members, and its mirror in the metadata class
    ''' has no attributes, so no required or length rule applies to it.
    ''' </summary>
    Private _Password As String
    <DataMember()>
    <DisplayName("Password")>
    Public Property Password As String
        Get
            Return _Password
        End Get
        Set(value As String)
            _Password = value
        End Set
    End Property

    ''' <summary>
    ''' This property has no DataMember, so data-contract serialization skips it and the receiving
    ''' side reads 0.
    ''' </summary>
    Private _IdInformationProfile As Integer
    <DisplayName("IdInformationProfile")>
    Public Property IdInformationProfile As Integer
        Get
            Return _IdInformationProfile
        End Get
        Set(value As Integer)
            _IdInformationProfile = value
        End Set
    End Property

    ''' <summary>
    ''' POC_Name, POC_Phone and POC_Mail have no DataMember and no mirror in the metadata class, so
    ''' they are neither sent by data contract nor validated by annotations.
    ''' </summary>
    Private _POC_Name As String
    <DisplayName("Nombre de Contacto")>
    Public Property POC_Name As String
        Get
            Return _POC_Name
        End Get
        Set(value As String)
            _POC_Name = value
        End Set
    End Property

    Private _POC_Phone As String
    <DisplayName("Teléfono de Contacto")>
    Public Property POC_Phone As String
        Get
            Return _POC_Phone
        End Get
        Set(value As String)
            _POC_Phone = value
        End Set
    End Property

    Private _POC_Mail As String
    <DisplayName("Mail de Contacto")>
    Public Property POC_Mail As String
        Get
            Return _POC_Mail
        End Get
        Set(value As String)
            _POC_Mail = value
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts Nothing, which undoes the empty list the constructor sets up, so a reader
    ''' cannot assume the list exists.
    ''' </summary>
    Private _ListOfHiredProducts As List(Of POCOHiredproducts)
    Public Property ListOfHiredProducts As List(Of POCOHiredproducts)
        Get
            Return _ListOfHiredProducts
        End Get
        Set(value As List(Of POCOHiredproducts))
            _ListOfHiredProducts = value
        End Set
    End Property

    ''' <summary>
    ''' This class only holds attributes, and its backing fields are never read by POCOClients. The
    ''' metadata provider requires each property here to have a property of the same name on
    ''' POCOClients and throws when it first reads the type's metadata if one is missing.
    ''' </summary>
    Public Class POCOClientsMetaData
        Private _Id As Integer
        Public Property Id As Integer
            Get
                Return _Id
            End Get
            Set(value As Integer)
                _Id = value
            End Set
        End Property

        Private _CIF As String
        ''' <summary>
        ''' Required rejects Nothing and blank text. StringLength with 9 as both bounds then demands
        ''' exactly nine characters, so an 8-character value fails and so does a 10-character one.
        ''' Remote makes the browser POST the value, together with the form's Id, to CifExists on
        ''' Clients, and the reply decides validity. Remote only runs client-side: on the server its
        ''' IsValid always passes.
        ''' </summary>
        <Required(ErrorMessage:="El CIF es obligatorio")>
        <StringLength(9, MinimumLength:=9, ErrorMessage:="El CIF debe tener 9 dígitos exactamente")>
        <Remote("CifExists", "Clients", HttpMethod:="POST", AdditionalFields:="Id", ErrorMessage:="Nombre de usuario no disponible")>
        Public Property CIF As String
            Get
                Return _CIF
            End Get
            Set(value As String)
                _CIF = value
            End Set
        End Property

        Private _Name As String
        <Required(ErrorMessage:="El nombre es obligatorio")> _
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        Private _Address As String
        <Required(ErrorMessage:="La dirección es obligatoria")>
        Public Property Address As String
            Get
                Return _Address
            End Get
            Set(value As String)
                _Address = value
            End Set
        End Property

        Private _City As String
        <Required(ErrorMessage:="La ciudad es obligatoria")>
        Public Property City As String
            Get
                Return _City
            End Get
            Set(value As String)
                _City = value
            End Set
        End Property

        Private _Mail As String
        ''' <summary>
        ''' No Required is attached, so only the Mail attribute's own rules apply to the address.
        ''' </summary>
        <Mail(ErrorMessage:="No es un Email Válido")>
        Public Property Mail As String
            Get
                Return _Mail
            End Get
            Set(value As String)
                _Mail = value
            End Set
        End Property

        Private _Phone As String
        ''' <summary>
        ''' StringLength allows 6 to 10 characters. For example, a 9-digit number passes and "12345"
        ''' fails. StringLength treats Nothing as valid, so an empty phone is allowed.
        ''' </summary>
        <StringLength(10, MinimumLength:=6, ErrorMessage:="Formato de teléfono incorrecto")>
        Public Property Phone As String
            Get
                Return _Phone
            End Get
            Set(value As String)
                _Phone = value
            End Set
        End Property

        Private _PaymentsUpToDate As Boolean
        <Required(ErrorMessage:="El Estado de Pago es obligatorio")> _
        Public Property PaymentsUpToDate As Boolean
            Get
                Return _PaymentsUpToDate
            End Get
            Set(value As Boolean)
                _PaymentsUpToDate = value
            End Set
        End Property

        Private _UserName As String
        ''' <summary>
        ''' This follows the same Remote pattern as CIF, but posts to UserNameExists with the Id;
        ''' Required rejects a blank name first.
        ''' </summary>
        <Required(ErrorMessage:="El nombre de usuario es obligatorio")> _
        <Remote("UserNameExists", "Clients", HttpMethod:="POST", AdditionalFields:="Id", ErrorMessage:="Nombre de usuario no disponible")>
        Public Property UserName As String
            Get
                Return _UserName
            End Get
            Set(value As String)
                _UserName = value
            End Set
        End Property

        Private _Password As String
        Public Property Password As String
            Get
                Return _Password
            End Get
            Set(value As String)
                _Password = value
            End Set
        End Property

        ''' <summary>
        ''' A mirror property with no attributes adds no rule, but it must keep the client
        ''' property's exact name or the provider throws.
        ''' </summary>
        Private _IdInformationProfile As Integer
        Public Property IdInformationProfile As Integer
            Get
                Return _IdInformationProfile
            End Get
            Set(value As Integer)
                _IdInformationProfile = value
            End Set
        End Property

    End Class

End Class
