' Data contract for the message EnviarMensaje sends, with five optional members (access token,
' message type, XML, text and binary data) serialized under the name and namespace on the class
' attribute. Each setter stores a new value and raises PropertyChanged only when the reference
' differs, so assigning the same instance is silent. ExtensionData keeps members received from the
' service that this class does not declare, so they survive a round trip.
Option Strict On
Option Explicit On


Namespace MensajeroServiceReference
    
    ''' <summary>
    ''' Name and Namespace must match the service's contract; changing them makes the service see a
    ''' different type.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="obmezaMensaje", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.obmezaMensajero.Interface")>  _
    Public Class obmezaMensaje
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' NonSerialized keeps the unknown-member store out of formatter serialization enabled by
        ''' the Serializable attribute; DataContractSerializer reaches it through
        ''' IExtensibleDataObject instead.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets formatter deserialization accept data that lacks this field.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AccessTokenField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private BinaryDataField() As Byte
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TextDataField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TipoMensajeField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private XMLDataField As String
        
        ''' <summary>
        ''' Hidden from property grids; it is not a DataMember and is filled by the serializer
        ''' through IExtensibleDataObject.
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
        Public Property AccessToken() As String
            Get
                Return Me.AccessTokenField
            End Get
            Set
                ' Comparison is by reference, not string value, so an equal but distinct string
                ' still raises the event.
                If (Object.ReferenceEquals(Me.AccessTokenField, value) = false) Then
                    Me.AccessTokenField = value
                    Me.RaisePropertyChanged("AccessToken")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property BinaryData() As Byte()
            Get
                Return Me.BinaryDataField
            End Get
            Set
                ' Assigning a different array raises the event, but changing bytes inside the
                ' current array does not.
                If (Object.ReferenceEquals(Me.BinaryDataField, value) = false) Then
                    Me.BinaryDataField = value
                    Me.RaisePropertyChanged("BinaryData")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TextData() As String
            Get
                Return Me.TextDataField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TextDataField, value) = false) Then
                    Me.TextDataField = value
                    Me.RaisePropertyChanged("TextData")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TipoMensaje() As String
            Get
                Return Me.TipoMensajeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TipoMensajeField, value) = false) Then
                    Me.TipoMensajeField = value
                    Me.RaisePropertyChanged("TipoMensaje")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property XMLData() As String
            Get
                Return Me.XMLDataField
            End Get
            Set
                If (Object.ReferenceEquals(Me.XMLDataField, value) = false) Then
                    Me.XMLDataField = value
                    Me.RaisePropertyChanged("XMLData")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Raised by RaisePropertyChanged with the member name as written in each setter.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' RaiseEvent does nothing when no handler is attached.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
