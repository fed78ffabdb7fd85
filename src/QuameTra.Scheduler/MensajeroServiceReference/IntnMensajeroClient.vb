' Acts as a WCF client proxy for the IntnMensajero service contract. Each constructor passes an
' endpoint configuration name, an address or a binding straight to ClientBase, which builds the
' channel. Each operation forwards the obmezaMensaje to that channel and returns whatever the
' service returns.
Option Strict Off
Option Explicit On

Imports System
Imports System.ServiceModel

Namespace MensajeroServiceReference
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members instead of into them.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class IntnMensajeroClient
        Inherits System.ServiceModel.ClientBase(Of QuameTra.Scheduler.MensajeroServiceReference.IntnMensajero)
        Implements QuameTra.Scheduler.MensajeroServiceReference.IntnMensajero
        
        ''' <summary>
        ''' With no arguments, ClientBase looks up the endpoint for this contract in the application
        ''' configuration.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        Public Sub EnviarMensaje(ByVal mensaje As obmezaMensaje) Implements QuameTra.Scheduler.MensajeroServiceReference.IntnMensajero.EnviarMensaje
            MyBase.Channel.EnviarMensaje(mensaje)
        End Sub
        
        Public Function EnviarMensajeSync(ByVal mensaje As obmezaMensaje) As Boolean Implements QuameTra.Scheduler.MensajeroServiceReference.IntnMensajero.EnviarMensajeSync
            ' EnviarMensajeSync returns the service's Boolean reply, while EnviarMensaje returns
            ' nothing to the caller.
            Return MyBase.Channel.EnviarMensajeSync(mensaje)
        End Function
        
        Public Function Enviar_y_Recibir(ByVal mensaje As obmezaMensaje) As obmezaMensaje Implements QuameTra.Scheduler.MensajeroServiceReference.IntnMensajero.Enviar_y_Recibir
            ' The reply is itself an obmezaMensaje built by the service.
            Return MyBase.Channel.Enviar_y_Recibir(mensaje)
        End Function
    End Class
    
End Namespace
