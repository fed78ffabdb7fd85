' Declares a WCF service contract that sends obmezaMensaje objects three ways: one-way without a
' reply, with a Boolean result, or getting a message back.
Option Strict On
Option Explicit On


Namespace MensajeroServiceReference
    
    ''' <summary>
    ''' ConfigurationName links this contract to the client endpoint entry with that name in the
    ''' application configuration.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="MensajeroServiceReference.IntnMensajero")>  _
    Public Interface IntnMensajero
        
        ''' <summary>
        ''' IsOneWay means the call returns once the message is sent, with no reply or service fault
        ''' coming back.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(IsOneWay:=true, Action:="http://tempuri.org/IntnMensajero/EnviarMensaje")>  _
        Sub EnviarMensaje(ByVal mensaje As obmezaMensaje)
        
        ''' <summary>
        ''' Request-reply: the call blocks until the service returns its Boolean result.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IntnMensajero/EnviarMensajeSync", ReplyAction:="http://tempuri.org/IntnMensajero/EnviarMensajeSyncResponse")>  _
        Function EnviarMensajeSync(ByVal mensaje As obmezaMensaje) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IntnMensajero/Enviar_y_Recibir", ReplyAction:="http://tempuri.org/IntnMensajero/Enviar_y_RecibirResponse")>  _
        Function Enviar_y_Recibir(ByVal mensaje As obmezaMensaje) As obmezaMensaje
    End Interface
    
End Namespace
