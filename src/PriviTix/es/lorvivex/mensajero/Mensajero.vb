' Delegates and event arguments of the ASMX web-service proxy for the messenger service, which
' report completion of its asynchronous EnviarMensaje and EnviarMensajeSync calls.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace es.lorvivex.mensajero
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>  _
    Public Delegate Sub EnviarMensajeCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>  _
    Public Delegate Sub EnviarMensajeSyncCompletedEventHandler(ByVal sender As Object, ByVal e As PriviTix.es.lorvivex.mensajero.EnviarMensajeSyncCompletedEventArgs)

    ''' <summary>
    ''' Result of the asynchronous EnviarMensajeSync call.
    ''' </summary>
    Public Class EnviarMensajeSyncCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the raw values the call returned; for EnviarMensajeSync, the first element is the
        ''' Boolean reply.
        ''' </summary>
        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws the call's error, or throws if the call was cancelled, before any result
                ' is read, so Result can only be read after a successful call.
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class
    
End Namespace
