' Data contract for the message that MessageSender sends and receives through Enviar_y_Recibir: an
' access token, a type label and a payload as text, XML or raw bytes. Its contract name and
' namespace must match the service's, or WCF will not map the members.
Option Strict Off
Option Explicit On

Namespace MensajeroT

    ''' <summary>
    ''' Mensaje del servicio Mensajero: el contrato de datos que IntnMensajero envía y recibe.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="obmezaMensaje", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.obmezaMensajero.Interface")>
    Public Class obmezaMensaje
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property AccessToken As String
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property BinaryData As Byte()
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property TextData As String
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property TipoMensaje As String
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property XMLData As String
    End Class
End Namespace
