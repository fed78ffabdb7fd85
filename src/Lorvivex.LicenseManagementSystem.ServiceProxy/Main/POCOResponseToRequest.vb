' Holds the service's answer to a request: two outcome flags, short and long descriptions, and an
' extra data string. The DataContractSerializer maps each property to an element in the
' ServiceLayerContract.Main namespace, and ExtensionData keeps unknown elements for a round trip.
Option Strict On
Option Explicit On
Option Infer Off

Imports System
Imports System.Runtime.Serialization

Namespace Main
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="POCOResponseToRequest", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSyst"& _ 
        "em.ServiceLayerContract.Main")>  _
    Public Class POCOResponseToRequest
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        ''' <summary>
        ''' Keeps response elements that this class does not declare, so serializing the response
        ''' again passes them on.
        ''' </summary>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' A single string, and Nothing when the element is omitted.
        ''' </summary>
        Private AdditionalDataField As String
        
        ''' <summary>
        ''' The "Acepted" spelling is part of the member name and so of the element name on the
        ''' wire. Changing it would break matching with the sender. None of the members is required,
        ''' so a missing flag reads False.
        ''' </summary>
        Private HasBeenAceptedField As Boolean
        
        ''' <summary>
        ''' Independent of HasBeenAcepted. Nothing here prevents both flags being True or both being
        ''' False.
        ''' </summary>
        Private HasBeenDelayedField As Boolean
        
        Private LongDescriptionField As String
        
        Private ShortDescriptionField As String
        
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
        Public Property AdditionalData() As String
            Get
                Return Me.AdditionalDataField
            End Get
            Set
                Me.AdditionalDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property HasBeenAcepted() As Boolean
            Get
                Return Me.HasBeenAceptedField
            End Get
            Set
                Me.HasBeenAceptedField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property HasBeenDelayed() As Boolean
            Get
                Return Me.HasBeenDelayedField
            End Get
            Set
                Me.HasBeenDelayedField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Both descriptions are optional strings and arrive as Nothing when omitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LongDescription() As String
            Get
                Return Me.LongDescriptionField
            End Get
            Set
                Me.LongDescriptionField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ShortDescription() As String
            Get
                Return Me.ShortDescriptionField
            End Get
            Set
                Me.ShortDescriptionField = value
            End Set
        End Property
    End Class
End Namespace
