' WCF service contract for the messenger service, in which every operation takes an obmezaMensaje.
' Each operation comes as a blocking method paired with a Task-returning Async method that has the
' same Action, so both map to the same message on the wire.
Option Strict Off
Option Explicit On

Namespace MensajeroT

    ''' <summary>
    ''' ConfigurationName ties this contract to the client endpoint entries in the application
    ''' configuration that name MensajeroT.IntnMensajero as their contract.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="MensajeroT.IntnMensajero")>  _
    Public Interface IntnMensajero
        
        ''' <summary>
        ''' One-way: the call returns once the message is sent, and no reply or fault from the
        ''' service reaches the caller.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(IsOneWay:=true, Action:="http://tempuri.org/IntnMensajero/EnviarMensaje")>  _
        Sub EnviarMensaje(ByVal mensaje As PriviTix.MensajeroT.obmezaMensaje)
        
        <System.ServiceModel.OperationContractAttribute(IsOneWay:=true, Action:="http://tempuri.org/IntnMensajero/EnviarMensaje")>  _
        Function EnviarMensajeAsync(ByVal mensaje As PriviTix.MensajeroT.obmezaMensaje) As System.Threading.Tasks.Task
        
        ''' <summary>
        ''' Request-reply form of EnviarMensaje; the Boolean comes back in the
        ''' EnviarMensajeSyncResponse message.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IntnMensajero/EnviarMensajeSync", ReplyAction:="http://tempuri.org/IntnMensajero/EnviarMensajeSyncResponse")>  _
        Function EnviarMensajeSync(ByVal mensaje As PriviTix.MensajeroT.obmezaMensaje) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IntnMensajero/EnviarMensajeSync", ReplyAction:="http://tempuri.org/IntnMensajero/EnviarMensajeSyncResponse")>  _
        Function EnviarMensajeSyncAsync(ByVal mensaje As PriviTix.MensajeroT.obmezaMensaje) As System.Threading.Tasks.Task(Of Boolean)
        
        ''' <summary>
        ''' Sends a message and receives one back; this is the only operation here whose reply
        ''' carries an obmezaMensaje.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IntnMensajero/Enviar_y_Recibir", ReplyAction:="http://tempuri.org/IntnMensajero/Enviar_y_RecibirResponse")>  _
        Function Enviar_y_Recibir(ByVal mensaje As PriviTix.MensajeroT.obmezaMensaje) As PriviTix.MensajeroT.obmezaMensaje
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IntnMensajero/Enviar_y_Recibir", ReplyAction:="http://tempuri.org/IntnMensajero/Enviar_y_RecibirResponse")>  _
        Function Enviar_y_RecibirAsync(ByVal mensaje As PriviTix.MensajeroT.obmezaMensaje) As System.Threading.Tasks.Task(Of PriviTix.MensajeroT.obmezaMensaje)
    End Interface
End Namespace
