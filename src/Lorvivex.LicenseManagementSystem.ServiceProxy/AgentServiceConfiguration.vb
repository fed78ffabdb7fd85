' Carries an agent's runtime settings between the service and its callers: a logging switch and
' log path, retry counts and timing, start and end intervals, ping state and the active profile.
' Each value sits in a private backing field behind a plain property, and the
' DataContractSerializer reads and writes the marked properties, not the fields. Every data member
' is marked required, so an incoming message that lacks any one of them fails to deserialize
' instead of leaving a default.
Option Strict On
Option Explicit On



''' <summary>
''' Name and Namespace fix the XML element name and namespace, and both must match the service side
''' exactly for the payload to be recognised. The namespace is joined from two literals with &amp;
''' but is one string. DebuggerStepThrough makes the debugger step over these accessors.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="AgentServiceConfiguration", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseMana"& _ 
    "gementSystem.ServiceLayerContract")>  _
Public Class AgentServiceConfiguration
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject
    
    ''' <summary>
    ''' Holds any incoming elements that have no matching member here, so they are written back out
    ''' when the object is serialized again rather than lost.
    ''' </summary>
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    Private _AutoCloseField As Boolean
    
    ''' <summary>
    ''' The type is named by its full global path, so it resolves whatever is imported. Its child
    ''' elements use the Contracts namespace declared on Profile, not this class's namespace.
    ''' </summary>
    Private _CurrentProfileField As Global.Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.Profile
    
    Private _DoLogField As Boolean
    
    Private _EndIntervalField As Integer
    
    Private _ForcePingField As Boolean
    
    Private _LapseField As Integer
    
    ''' <summary>
    ''' A Date cannot be Nothing, so a value that was never set travels as DateTime.MinValue.
    ''' Because the member is required, the element is always present on the wire.
    ''' </summary>
    Private _LastPingField As Date
    
    Private _LogFilePathField As String
    
    Private _RetriesField As Integer
    
    Private _RetryTimeField As Integer
    
    Private _StartIntervalField As Integer
    
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The wire name is the property name, leading underscore included, so renaming a property
    ''' changes the contract. With no Order given, members go out in ordinal order of their names:
    ''' _LapseField's "_Lapse" precedes "_LastPing" ('p' &lt; 's'), and "_Retries" precedes
    ''' "_RetryTime" ('i' &lt; 'y').
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
    Public Property _AutoClose() As Boolean
        Get
            Return Me._AutoCloseField
        End Get
        Set
            Me._AutoCloseField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
    Public Property _CurrentProfile() As Global.Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.Profile
        Get
            Return Me._CurrentProfileField
        End Get
        Set
            Me._CurrentProfileField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
    Public Property _DoLog() As Boolean
        Get
            Return Me._DoLogField
        End Get
        Set
            Me._DoLogField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
    Public Property _EndInterval() As Integer
        Get
            Return Me._EndIntervalField
        End Get
        Set
            Me._EndIntervalField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
    Public Property _ForcePing() As Boolean
        Get
            Return Me._ForcePingField
        End Get
        Set
            Me._ForcePingField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
    Public Property _Lapse() As Integer
        Get
            Return Me._LapseField
        End Get
        Set
            Me._LapseField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
    Public Property _LastPing() As Date
        Get
            Return Me._LastPingField
        End Get
        Set
            Me._LastPingField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Required means the element must be present, but it may still be nil, and then the property
    ''' reads Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
    Public Property _LogFilePath() As String
        Get
            Return Me._LogFilePathField
        End Get
        Set
            Me._LogFilePathField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
    Public Property _Retries() As Integer
        Get
            Return Me._RetriesField
        End Get
        Set
            Me._RetriesField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
    Public Property _RetryTime() As Integer
        Get
            Return Me._RetryTimeField
        End Get
        Set
            Me._RetryTimeField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
    Public Property _StartInterval() As Integer
        Get
            Return Me._StartIntervalField
        End Get
        Set
            Me._StartIntervalField = value
        End Set
    End Property
End Class
