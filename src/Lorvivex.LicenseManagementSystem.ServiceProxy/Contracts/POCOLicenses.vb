' Declares the data contracts exchanged with the license service: license records, distributor and
' administrator accounts, agent pings, agent profiles with their actions, an agent's license
' request, and agent update descriptions. Each class is a property bag over private backing
' fields. The DataContractSerializer names elements after the properties and writes them in
' ordinal order of those names. Each class implements IExtensibleDataObject so that unknown
' elements survive a round trip. Profile nests AgentServiceAction, and Ping and Profile use an
' enum from a separate Misc namespace. Profile and AgentServiceAction require every member on
' input, while the other classes fall back to type defaults when a member is absent.
Option Strict On
Option Explicit On
Option Infer Off

Imports System
Imports System.Runtime.Serialization

Namespace Contracts
    
    ''' <summary>
    ''' The element name and the ServiceLayerContract.Contracts namespace must stay
    ''' character-for-character equal to the service's. The namespace is split across two literals,
    ''' but the joined string is what counts.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="POCOLicenses", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSyst"& _ 
        "em.ServiceLayerContract.Contracts")>  _
    Public Class POCOLicenses
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        ''' <summary>
        ''' Receives elements the service sends that this class does not declare, and replays them
        ''' on the next serialization, so newer fields pass through unchanged.
        ''' </summary>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Optional member: when an incoming message omits AutoRevoked or Revoked, the property
        ''' reads False, which cannot be told apart from an explicit False.
        ''' </summary>
        Private AutoRevokedField As Boolean
        
        ''' <summary>
        ''' An omitted CaducityDate or UpdateLimitDate leaves DateTime.MinValue, so readers cannot
        ''' tell a missing date from the minimum date.
        ''' </summary>
        Private CaducityDateField As Date
        
        ''' <summary>
        ''' A string member that is omitted or nil reads as Nothing, not as an empty string.
        ''' </summary>
        Private CounterKeyField As String
        
        Private IdField As Integer
        
        ''' <summary>
        ''' Nullable(Of Integer) lets absence travel: HasValue is False when the element is missing
        ''' or nil. By contrast, IdRequest reads 0 in that case.
        ''' </summary>
        Private IdCounterKeyAlgorithmField As System.Nullable(Of Integer)
        
        Private IdHiredProductField As System.Nullable(Of Integer)
        
        Private IdRequestField As Integer
        
        ''' <summary>
        ''' Nothing in this class ties Revoked being True to IdRevokedBy having a value or
        ''' RevokedReason being set. Each member is read and written on its own.
        ''' </summary>
        Private IdRevokedByField As System.Nullable(Of Integer)
        
        Private RevokedField As Boolean
        
        Private RevokedReasonField As String
        
        Private UpdateLimitDateField As Date
        
        ''' <summary>
        ''' Browsable(false) hides the property from designer property grids. The serializer still
        ''' reaches it through the IExtensibleDataObject interface.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AutoRevoked() As Boolean
            Get
                Return Me.AutoRevokedField
            End Get
            Set
                Me.AutoRevokedField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CaducityDate() As Date
            Get
                Return Me.CaducityDateField
            End Get
            Set
                Me.CaducityDateField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CounterKey() As String
            Get
                Return Me.CounterKeyField
            End Get
            Set
                Me.CounterKeyField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A plain Integer, so a missing element reads as 0 and cannot be told apart from an
        ''' explicit 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Id() As Integer
            Get
                Return Me.IdField
            End Get
            Set
                Me.IdField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IdCounterKeyAlgorithm() As System.Nullable(Of Integer)
            Get
                Return Me.IdCounterKeyAlgorithmField
            End Get
            Set
                Me.IdCounterKeyAlgorithmField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IdHiredProduct() As System.Nullable(Of Integer)
            Get
                Return Me.IdHiredProductField
            End Get
            Set
                Me.IdHiredProductField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IdRequest() As Integer
            Get
                Return Me.IdRequestField
            End Get
            Set
                Me.IdRequestField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IdRevokedBy() As System.Nullable(Of Integer)
            Get
                Return Me.IdRevokedByField
            End Get
            Set
                Me.IdRevokedByField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Revoked() As Boolean
            Get
                Return Me.RevokedField
            End Get
            Set
                Me.RevokedField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RevokedReason() As String
            Get
                Return Me.RevokedReasonField
            End Get
            Set
                Me.RevokedReasonField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property UpdateLimitDate() As Date
            Get
                Return Me.UpdateLimitDateField
            End Get
            Set
                Me.UpdateLimitDateField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Describes a distributor account with contact details, credentials and an installation key.
    ''' Apart from Id, every member is a string that reads Nothing when omitted, so readers must
    ''' allow for Nothing as well as empty text.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="POCODistributors", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSyst"& _ 
        "em.ServiceLayerContract.Contracts")>  _
    Public Class POCODistributors
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        ''' <summary>
        ''' Keeps unrecognised incoming elements for this distributor so that re-sending the object
        ''' carries them along.
        ''' </summary>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private AddressField As String
        
        Private CIFField As String
        
        Private CityField As String
        
        ''' <summary>
        ''' An Integer identifier: it reads 0 when the element is absent.
        ''' </summary>
        Private IdField As Integer
        
        ''' <summary>
        ''' Carried as an ordinary string element. This class does not check its format or length.
        ''' </summary>
        Private InstallationKeyField As String
        
        Private MailField As String
        
        Private NameField As String
        
        Private NotesField As String
        
        ''' <summary>
        ''' The POCA_ and POCT_ prefixes are part of the element names and must stay as written. In
        ''' ordinal order they sort before Password, since 'O' (0x4F) comes before 'a' (0x61). "CIF"
        ''' sorts before "City" for the same reason ('I' &lt; 'i').
        ''' </summary>
        Private POCA_MailField As String
        
        Private POCA_NameField As String
        
        Private POCA_PhoneField As String
        
        Private POCT_MailField As String
        
        Private POCT_NameField As String
        
        Private POCT_PhoneField As String
        
        ''' <summary>
        ''' Serialized as an ordinary string element, so whatever value is set here is exactly what
        ''' goes on the wire.
        ''' </summary>
        Private PasswordField As String
        
        Private PhoneField As String
        
        Private PostalCodeField As String
        
        ''' <summary>
        ''' Last in ordinal order among this class's members, so it is the final element written.
        ''' </summary>
        Private UserNameField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Address() As String
            Get
                Return Me.AddressField
            End Get
            Set
                Me.AddressField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CIF() As String
            Get
                Return Me.CIFField
            End Get
            Set
                Me.CIFField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property City() As String
            Get
                Return Me.CityField
            End Get
            Set
                Me.CityField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Id() As Integer
            Get
                Return Me.IdField
            End Get
            Set
                Me.IdField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property InstallationKey() As String
            Get
                Return Me.InstallationKeyField
            End Get
            Set
                Me.InstallationKeyField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Mail() As String
            Get
                Return Me.MailField
            End Get
            Set
                Me.MailField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set
                Me.NameField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Notes() As String
            Get
                Return Me.NotesField
            End Get
            Set
                Me.NotesField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property POCA_Mail() As String
            Get
                Return Me.POCA_MailField
            End Get
            Set
                Me.POCA_MailField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property POCA_Name() As String
            Get
                Return Me.POCA_NameField
            End Get
            Set
                Me.POCA_NameField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property POCA_Phone() As String
            Get
                Return Me.POCA_PhoneField
            End Get
            Set
                Me.POCA_PhoneField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property POCT_Mail() As String
            Get
                Return Me.POCT_MailField
            End Get
            Set
                Me.POCT_MailField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property POCT_Name() As String
            Get
                Return Me.POCT_NameField
            End Get
            Set
                Me.POCT_NameField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property POCT_Phone() As String
            Get
                Return Me.POCT_PhoneField
            End Get
            Set
                Me.POCT_PhoneField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Password() As String
            Get
                Return Me.PasswordField
            End Get
            Set
                Me.PasswordField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Phone() As String
            Get
                Return Me.PhoneField
            End Get
            Set
                Me.PhoneField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property PostalCode() As String
            Get
                Return Me.PostalCodeField
            End Get
            Set
                Me.PostalCodeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property UserName() As String
            Get
                Return Me.UserNameField
            End Get
            Set
                Me.UserNameField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' The lower-case part of "POCOAdminlorvivex" is part of the contract name and must stay as
    ''' written. The four Boolean flags are independent members; nothing here makes them exclusive
    ''' or implies one from another.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="POCOAdminlorvivex", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSyst"& _ 
        "em.ServiceLayerContract.Contracts")>  _
    Public Class POCOAdminlorvivex
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        ''' <summary>
        ''' Preserves elements outside this contract across deserialize-then-serialize cycles of an
        ''' administrator record.
        ''' </summary>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private AdministratorField As Boolean
        
        Private BanField As Boolean
        
        ''' <summary>
        ''' Reads 0 when the element is absent, because the member is a plain Integer.
        ''' </summary>
        Private IdField As Integer
        
        Private MailField As String
        
        Private NameField As String
        
        ''' <summary>
        ''' Travels as a plain string element like the other text members. It arrives as Nothing if
        ''' omitted.
        ''' </summary>
        Private PasswordField As String
        
        Private SuperUserField As Boolean
        
        Private TechnicianField As Boolean
        
        ''' <summary>
        ''' Independent of Name and Mail. Nothing here requires any of them to be set.
        ''' </summary>
        Private UserNameField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Administrator() As Boolean
            Get
                Return Me.AdministratorField
            End Get
            Set
                Me.AdministratorField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Ban() As Boolean
            Get
                Return Me.BanField
            End Get
            Set
                Me.BanField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Id() As Integer
            Get
                Return Me.IdField
            End Get
            Set
                Me.IdField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Mail() As String
            Get
                Return Me.MailField
            End Get
            Set
                Me.MailField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set
                Me.NameField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Password() As String
            Get
                Return Me.PasswordField
            End Get
            Set
                Me.PasswordField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property SuperUser() As Boolean
            Get
                Return Me.SuperUserField
            End Get
            Set
                Me.SuperUserField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Technician() As Boolean
            Get
                Return Me.TechnicianField
            End Get
            Set
                Me.TechnicianField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property UserName() As String
            Get
                Return Me.UserNameField
            End Get
            Set
                Me.UserNameField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' A ping message: a string identifier plus an array of information kinds and an array of
    ''' string values.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Ping", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSyst"& _ 
        "em.ServiceLayerContract.Contracts")>  _
    Public Class Ping
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        ''' <summary>
        ''' Holds any extra elements in a received ping so they are not dropped when the ping is
        ''' forwarded or re-serialized.
        ''' </summary>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private IdUniqueField As String
        
        ''' <summary>
        ''' Its element type is the enum declared under Misc. An omitted or nil array reads Nothing,
        ''' which is distinct from an empty array, so check for Nothing before using Length.
        ''' </summary>
        Private InformationTypesField() As Global.Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.Misc.SysInfoEnum
        
        ''' <summary>
        ''' Nothing in this class ties the length of Values to InformationTypes. Any pairing by
        ''' position is up to the code that fills them.
        ''' </summary>
        Private ValuesField() As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IdUnique() As String
            Get
                Return Me.IdUniqueField
            End Get
            Set
                Me.IdUniqueField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property InformationTypes() As Global.Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.Misc.SysInfoEnum()
            Get
                Return Me.InformationTypesField
            End Get
            Set
                Me.InformationTypesField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Values() As String()
            Get
                Return Me.ValuesField
            End Get
            Set
                Me.ValuesField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' An agent profile: a name, the actions to execute, the information to gather, and other
    ''' strings. All four members are required, so a message lacking any of them fails to
    ''' deserialize. The arrays may still be nil and arrive as Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Profile", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSyst"& _ 
        "em.ServiceLayerContract.Contracts")>  _
    Public Class Profile
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' AgentServiceAction is written unqualified because it is declared in this same Contracts
        ''' namespace. Each entry is serialized with that class's own contract.
        ''' </summary>
        Private _ExecuteActionsField() As AgentServiceAction
        
        Private _OthersField() As String
        
        Private _ProfileNameField As String
        
        ''' <summary>
        ''' Same Misc enum array type as Ping.InformationTypes. Changing the enum affects both
        ''' contracts.
        ''' </summary>
        Private _RequiredInformationField() As Global.Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.Misc.SysInfoEnum
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property _ExecuteActions() As AgentServiceAction()
            Get
                Return Me._ExecuteActionsField
            End Get
            Set
                Me._ExecuteActionsField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property _Others() As String()
            Get
                Return Me._OthersField
            End Get
            Set
                Me._OthersField = value
            End Set
        End Property
        
        ''' <summary>
        ''' In ordinal order "_ExecuteActions" is written first and "_RequiredInformation" last,
        ''' whatever order the properties are declared in.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property _ProfileName() As String
            Get
                Return Me._ProfileNameField
            End Get
            Set
                Me._ProfileNameField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property _RequiredInformation() As Global.Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.Misc.SysInfoEnum()
            Get
                Return Me._RequiredInformationField
            End Get
            Set
                Me._RequiredInformationField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' A single action inside a profile: a command string, its arguments and a description. Each of
    ''' the three is required on input.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="AgentServiceAction", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSyst"& _ 
        "em.ServiceLayerContract.Contracts")>  _
    Public Class AgentServiceAction
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private _ActionCommandField As String
        
        ''' <summary>
        ''' The arguments stay a separate string array. This class neither joins nor quotes them.
        ''' </summary>
        Private _ArgumentsField() As String
        
        Private _DescriptionField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property _ActionCommand() As String
            Get
                Return Me._ActionCommandField
            End Get
            Set
                Me._ActionCommandField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property _Arguments() As String()
            Get
                Return Me._ArgumentsField
            End Get
            Set
                Me._ArgumentsField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property _Description() As String
            Get
                Return Me._DescriptionField
            End Get
            Set
                Me._DescriptionField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' An agent's license request: machine identity, client or distributor credentials, an optional
    ''' authorization key, numeric ids, and several Boolean flags. The namespace literal is split at
    ''' a different point than in the other classes, but it joins to the same Contracts namespace
    ''' string.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="RequestFromAgentInformation", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseMana"& _ 
        "gementSystem.ServiceLayerContract.Contracts")>  _
    Public Class RequestFromAgentInformation
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        ''' <summary>
        ''' Lets a request built by a newer sender keep its extra elements when this side
        ''' re-serializes it.
        ''' </summary>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' AuthKey and IHaveAnAuthKey are separate members. Nothing here sets one from the other or
        ''' checks that they agree.
        ''' </summary>
        Private AuthKeyField As String
        
        ''' <summary>
        ''' Client credentials and distributor credentials form two parallel pairs of strings. Each
        ''' reads Nothing if omitted.
        ''' </summary>
        Private ClientPasswordField As String
        
        Private ClientUsernameField As String
        
        Private ComputerNameField As String
        
        Private ComputerUserNameField As String
        
        Private DistributorPasswordField As String
        
        Private DistributorUsernameField As String
        
        Private IHaveAnAuthKeyField As Boolean
        
        ''' <summary>
        ''' The Id integers have no Nullable wrapper, so 0 stands both for an absent element and an
        ''' explicit zero.
        ''' </summary>
        Private IdAgentField As Integer
        
        Private IdLicenseTypeField As Integer
        
        Private IdModeField As Integer
        
        ''' <summary>
        ''' IdUniqueComputer is a string, unlike the integer Id members, and is not parsed here.
        ''' </summary>
        Private IdUniqueComputerField As String
        
        Private IdVersionField As Integer
        
        ''' <summary>
        ''' ImAClient, ImADistributor and TheLicenseIsForADistributor are independent flags, all
        ''' False when omitted. Nothing prevents several of them being True at once.
        ''' </summary>
        Private ImAClientField As Boolean
        
        Private ImADistributorField As Boolean
        
        Private TheLicenseIsForADistributorField As Boolean
        
        ''' <summary>
        ''' Though declared last, AllowDemo goes out first in ordinal order ("Al" &lt; "Au").
        ''' "IHaveAnAuthKey" precedes "IdAgent" because 'H' (0x48) &lt; 'd' (0x64).
        ''' </summary>
        Private AllowDemoField As Boolean
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AuthKey() As String
            Get
                Return Me.AuthKeyField
            End Get
            Set
                Me.AuthKeyField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ClientPassword() As String
            Get
                Return Me.ClientPasswordField
            End Get
            Set
                Me.ClientPasswordField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ClientUsername() As String
            Get
                Return Me.ClientUsernameField
            End Get
            Set
                Me.ClientUsernameField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ComputerName() As String
            Get
                Return Me.ComputerNameField
            End Get
            Set
                Me.ComputerNameField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ComputerUserName() As String
            Get
                Return Me.ComputerUserNameField
            End Get
            Set
                Me.ComputerUserNameField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DistributorPassword() As String
            Get
                Return Me.DistributorPasswordField
            End Get
            Set
                Me.DistributorPasswordField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DistributorUsername() As String
            Get
                Return Me.DistributorUsernameField
            End Get
            Set
                Me.DistributorUsernameField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IHaveAnAuthKey() As Boolean
            Get
                Return Me.IHaveAnAuthKeyField
            End Get
            Set
                Me.IHaveAnAuthKeyField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IdAgent() As Integer
            Get
                Return Me.IdAgentField
            End Get
            Set
                Me.IdAgentField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IdLicenseType() As Integer
            Get
                Return Me.IdLicenseTypeField
            End Get
            Set
                Me.IdLicenseTypeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IdMode() As Integer
            Get
                Return Me.IdModeField
            End Get
            Set
                Me.IdModeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IdUniqueComputer() As String
            Get
                Return Me.IdUniqueComputerField
            End Get
            Set
                Me.IdUniqueComputerField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IdVersion() As Integer
            Get
                Return Me.IdVersionField
            End Get
            Set
                Me.IdVersionField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ImAClient() As Boolean
            Get
                Return Me.ImAClientField
            End Get
            Set
                Me.ImAClientField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ImADistributor() As Boolean
            Get
                Return Me.ImADistributorField
            End Get
            Set
                Me.ImADistributorField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TheLicenseIsForADistributor() As Boolean
            Get
                Return Me.TheLicenseIsForADistributorField
            End Get
            Set
                Me.TheLicenseIsForADistributorField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AllowDemo() As Boolean
            Get
                Return Me.AllowDemoField
            End Get
            Set
                Me.AllowDemoField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Describes one agent update: a version id, an update code, launch date, download location,
    ''' and free text on enhancements, known issues and notes.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="POCOAgentupdates", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSyst"& _ 
        "em.ServiceLayerContract.Contracts")>  _
    Public Class POCOAgentupdates
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        ''' <summary>
        ''' Stores unrecognised elements of an update record for round-tripping.
        ''' </summary>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' A string array here, unlike the single string of the same name on POCOResponseToRequest.
        ''' It reads Nothing when omitted.
        ''' </summary>
        Private AdditionalDataField() As String
        
        Private EnhancementsField As String
        
        Private IdField As Integer
        
        Private IdVersionField As Integer
        
        Private KnownIssuesField As String
        
        ''' <summary>
        ''' An omitted launch date reads DateTime.MinValue, since Date has no null.
        ''' </summary>
        Private LaunchDateField As Date
        
        Private NotesField As String
        
        ''' <summary>
        ''' A plain Integer: it reads 0 when the element is absent.
        ''' </summary>
        Private UpdateCodeField As Integer
        
        ''' <summary>
        ''' Carried as text. This class does not parse it or check it as a URI.
        ''' </summary>
        Private UrlField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AdditionalData() As String()
            Get
                Return Me.AdditionalDataField
            End Get
            Set
                Me.AdditionalDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Enhancements() As String
            Get
                Return Me.EnhancementsField
            End Get
            Set
                Me.EnhancementsField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Id() As Integer
            Get
                Return Me.IdField
            End Get
            Set
                Me.IdField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IdVersion() As Integer
            Get
                Return Me.IdVersionField
            End Get
            Set
                Me.IdVersionField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property KnownIssues() As String
            Get
                Return Me.KnownIssuesField
            End Get
            Set
                Me.KnownIssuesField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LaunchDate() As Date
            Get
                Return Me.LaunchDateField
            End Get
            Set
                Me.LaunchDateField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Notes() As String
            Get
                Return Me.NotesField
            End Get
            Set
                Me.NotesField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property UpdateCode() As Integer
            Get
                Return Me.UpdateCodeField
            End Get
            Set
                Me.UpdateCodeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Url() As String
            Get
                Return Me.UrlField
            End Get
            Set
                Me.UrlField = value
            End Set
        End Property
    End Class
End Namespace
