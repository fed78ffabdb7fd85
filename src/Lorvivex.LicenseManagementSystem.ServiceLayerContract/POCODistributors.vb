' Data contract for a distributor record, used by the service layer and by ASP.NET MVC forms. The
' outer class holds the values and the serializer marks. The nested metadata class, attached
' through MetadataType, supplies the Required, StringLength, Remote and Mail rules that MVC model
' validation applies to outer properties by matching name. Most properties are plain getter/setter
' pairs; CCC also feeds four read-only slices and a formatting function that cut the same stored
' string at fixed offsets. Fax and CCC have no DataMember, so the data contract serializer leaves
' them out.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Web.Mvc
Imports System.ComponentModel.DataAnnotations

<Serializable()>
<DataContract()>
<MetadataType(GetType(POCODistributors.POCODistributorsMetaData))> _
Public Class POCODistributors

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
    Private _CIF As String
    <DataMember(), DisplayName("NIF/CIF")>
    Public Property CIF() As String
        Get
            Return _CIF
        End Get
        Set(ByVal value As String)
            _CIF = value
        End Set
    End Property

    Private _Name As String
    <DataMember(), DisplayName("Nombre")>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    Private _Address As String
    <DataMember(), DisplayName("Dirección")>
    Public Property Address() As String
        Get
            Return _Address
        End Get
        Set(ByVal value As String)
            _Address = value
        End Set
    End Property
    Private _City As String
    <DataMember(), DisplayName("Ciudad")>
    Public Property City() As String
        Get
            Return _City
        End Get
        Set(ByVal value As String)
            _City = value
        End Set
    End Property
    Private _Mail As String
    <DataMember(), DisplayName("Mail")>
    Public Property Mail() As String
        Get
            Return _Mail
        End Get
        Set(ByVal value As String)
            _Mail = value
        End Set
    End Property
    Private _Phone As String
    <DataMember(), DisplayName("Teléfono")>
    Public Property Phone() As String
        Get
            Return _Phone
        End Get
        Set(ByVal value As String)
            _Phone = value
        End Set
    End Property

    Private _InstallationKey As String
    <DataMember(), DisplayName("Código de Instalador")>
    Public Property InstallationKey() As String
        Get
            Return _InstallationKey
        End Get
        Set(ByVal value As String)
            _InstallationKey = value
        End Set
    End Property
    Private _UserName As String
    <DataMember(), DisplayName("Usuario")>
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    ''' <summary>
    ''' Password is a data member like the other fields, so its value travels in the serialized
    ''' contract. The metadata class gives it no rule, so an empty Password passes validation.
    ''' </summary>
    Private _Password As String
    <DataMember(), DisplayName("Password")>
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property
    ''' <summary>
    ''' Fax has no DataMember, so the data contract serializer drops it. The field arrives as
    ''' Nothing on the receiving side.
    ''' </summary>
    Private _Fax As String
    <DisplayName("Fax")>
    Public Property Fax() As String
        Get
            Return _Fax
        End Get
        Set(ByVal value As String)
            _Fax = value
        End Set
    End Property
    Private _PostalCode As String
    <DataMember(), DisplayName("Código Postal")>
    Public Property PostalCode() As String
        Get
            Return _PostalCode
        End Get
        Set(ByVal value As String)
            _PostalCode = value
        End Set
    End Property
    Private _Notes As String
    <DataMember(), DisplayName("Anotaciones")>
    Public Property Notes() As String
        Get
            Return _Notes
        End Get
        Set(ByVal value As String)
            _Notes = value
        End Set
    End Property

    ''' <summary>
    ''' The POCA_ and POCT_ groups reuse the display labels Nombre, Teléfono and Mail from the main
    ''' Name, Phone and Mail properties. Generated labels alone therefore cannot tell the three
    ''' groups apart, and a view must supply its own context.
    ''' </summary>
    Private _POCA_Name As String
    <DataMember(), DisplayName("Nombre")>
    Public Property POCA_Name() As String
        Get
            Return _POCA_Name
        End Get
        Set(ByVal value As String)
            _POCA_Name = value
        End Set
    End Property
    Private _POCA_Phone As String
    <DataMember(), DisplayName("Teléfono")>
    Public Property POCA_Phone() As String
        Get
            Return _POCA_Phone
        End Get
        Set(ByVal value As String)
            _POCA_Phone = value
        End Set
    End Property
    Private _POCA_Mail As String
    <DataMember(), DisplayName("Mail")>
    Public Property POCA_Mail() As String
        Get
            Return _POCA_Mail
        End Get
        Set(ByVal value As String)
            _POCA_Mail = value
        End Set
    End Property
    Private _POCT_Name As String
    <DataMember(), DisplayName("Nombre")>
    Public Property POCT_Name() As String
        Get
            Return _POCT_Name
        End Get
        Set(ByVal value As String)
            _POCT_Name = value
        End Set
    End Property
    Private _POCT_Phone As String
    <DataMember(), DisplayName("Teléfono")>
    Public Property POCT_Phone() As String
        Get
            Return _POCT_Phone
        End Get
        Set(ByVal value As String)
            _POCT_Phone = value
        End Set
    End Property
    Private _POCT_Mail As String
    <DataMember(), DisplayName("Mail")>
    Public Property POCT_Mail() As String
        Get
            Return _POCT_Mail
        End Get
        Set(ByVal value As String)
            _POCT_Mail = value
        End Set
    End Property

    ''' <summary>
    ''' CCC is stored as one unbroken string and, like Fax, is not a data member. The four read-only
    ''' properties below cut it at fixed positions, so a non-empty CCC must hold at least ten
    ''' characters or Substring throws ArgumentOutOfRangeException.
    ''' </summary>
    Private _CCC As String
    <DisplayName("CCC")>
    Public Property CCC() As String
        Get
            Return _CCC
        End Get
        Set(ByVal value As String)
            _CCC = value
        End Set
    End Property
    ''' <summary>
    ''' Takes characters 0 to 3, so CCC "12345678901234567890" gives "1234". A null or empty CCC
    ''' gives an empty string instead of throwing.
    ''' </summary>
    <DisplayName("Entidad")>
    Public ReadOnly Property CCC_Entity() As String
        Get
            If String.IsNullOrEmpty(Me.CCC) Then
                Return String.Empty
            Else
                Return CCC.Substring(0, 4)
            End If
        End Get
    End Property
    <DisplayName("Oficina")>
    Public ReadOnly Property CCC_Office() As String
        Get
            If String.IsNullOrEmpty(Me.CCC) Then
                Return String.Empty
            Else
                ' Takes characters 4 to 7, which gives "5678" for the same example.
                Return CCC.Substring(4, 4)
            End If
        End Get
    End Property
    <DisplayName("D.C.")>
    Public ReadOnly Property CCC_Control() As String
        Get
            If String.IsNullOrEmpty(Me.CCC) Then
                Return String.Empty
            Else
                ' Takes characters 8 and 9, which gives "90" for the same example.
                Return CCC.Substring(8, 2)
            End If
        End Get
    End Property
    <DisplayName("Cuenta")>
    Public ReadOnly Property CCC_Number() As String
        Get
            If String.IsNullOrEmpty(Me.CCC) Then
                Return String.Empty
            Else
                ' Takes everything from character 10 onward, so the length is not fixed here. The
                ' example yields "1234567890", and a CCC of exactly ten characters yields an empty
                ' string.
                Return CCC.Substring(10)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Joins the four slices with the given separator, so with '-' the example becomes
    ''' "1234-5678-90-1234567890". A null or empty CCC returns an empty string, not three bare
    ''' separators.
    ''' </summary>
    Public Function CCC_Formated(ByVal separator As Char) As String
        If String.IsNullOrEmpty(Me.CCC) Then
            Return String.Empty
        Else
            Return CCC_Entity & separator & CCC_Office & separator & CCC_Control & separator & CCC_Number
        End If

    End Function
#End Region

#Region "MetaData"
    Public Class POCODistributorsMetaData

        Public Property Id() As Integer

        ''' <summary>
        ''' The CIF must be exactly nine characters, since maximum and minimum are both 9. Remote
        ''' makes client-side validation POST the value, with Id via AdditionalFields, to the
        ''' CifExists action of the Distributors controller. The given message is shown when that
        ''' action reports failure.
        ''' </summary>
        <Required(ErrorMessage:="El NIF/CIF es obligatorio"),
        StringLength(9, MinimumLength:=9, ErrorMessage:="El NIF/CIF debe tener 9 dígitos exactamente"),
        Remote("CifExists", "Distributors", ErrorMessage:="CIF ya existente", HTTPMethod:="POST", AdditionalFields:="Id")>
        Public Property CIF() As String
        <Required(ErrorMessage:="El nombre es obligatorio")>
        Public Property Name() As String
        <Required(ErrorMessage:="La dirección es obligatoria")>
        Public Property Address() As String
        <Required(ErrorMessage:="La ciudad es obligatoria")>
        Public Property City() As String

        ''' <summary>
        ''' Mail has no Required, so only the Mail attribute decides whether an empty value is
        ''' accepted.
        ''' </summary>
        <Mail(ErrorMessage:="No es un Email Válido")>
        Public Property Mail() As String

        ''' <summary>
        ''' Phone length must be between 6 and 10 characters inclusive. A 5-character value and an
        ''' 11-character value fail with the same message.
        ''' </summary>
        <Required(ErrorMessage:="El teléfono es obligatorio"),
        StringLength(10, MinimumLength:=6, ErrorMessage:="Formato de teléfono incorrecto")>
        Public Property Phone() As String


        Public Property InstallationKey() As String
        ''' <summary>
        ''' Uses the same remote check as CIF, calling UserNameExists with Id, but sets no length
        ''' limit.
        ''' </summary>
        <Required(ErrorMessage:="El nombre de usuario es obligatorio"),
        Remote("UserNameExists", "Distributors", ErrorMessage:="Nombre de usuario no disponible", HTTPMethod:="POST", AdditionalFields:="Id")>
        Public Property UserName() As String
        Public Property Password() As String
        Public Property Fax() As String
        Public Property PostalCode() As String
        Public Property Notes() As String

        Public Property POCA_Name() As String
        Public Property POCA_Phone() As String
        <Mail(ErrorMessage:="No es un Email Válido")>
        Public Property POCA_Mail() As String
        Public Property POCT_Name() As String
        Public Property POCT_Phone() As String
        <Mail(ErrorMessage:="No es un Email Válido")>
        Public Property POCT_Mail() As String

        ''' <summary>
        ''' The metadata class gives CCC no format or length rule. The ten-character minimum that
        ''' the CCC slices rely on is therefore not enforced by these annotations.
        ''' </summary>
        <DisplayName("CCC")>
        Public Property CCC() As String
    End Class
#End Region

End Class
