Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.ServiceModel
Imports Lorvivex.LicenseManagementSystem.ServiceProxy

Public Interface IServiceFactory

    Function CreateMasterLicensesWebservice() As IMasterLicensesWebservice

    Sub CloseAndDispose(Service As IMasterLicensesWebservice)

End Interface

''' <summary>
''' Opens channels to the licence web service at the address of the MasterLicensesWebservice
''' setting.
''' </summary>
<Global.System.Runtime.InteropServices.ComVisible(False)>
Public Class ServiceFactory
    Implements IServiceFactory

    Public Function CreateMasterLicensesWebservice() As IMasterLicensesWebservice Implements IServiceFactory.CreateMasterLicensesWebservice
        Dim Factory As New ChannelFactory(Of IMasterLicensesWebservice)(New BasicHttpBinding With {.MaxReceivedMessageSize = Integer.MaxValue},
                                                                        New EndpointAddress(My.Settings.MasterLicensesWebservice))
        Return CType(New SinContexto(Factory.CreateChannel()).GetTransparentProxy(), IMasterLicensesWebservice)
    End Function

    ''' <summary>
    ''' Makes each call of the channel on a pool thread. Under Mono the channel's HTTP request goes on in the caller's
    ''' synchronization context; on a thread with windows (the agent's dialogs, the programs) that thread waits for the
    ''' answer meanwhile, and now and then the call waited so for the whole send timeout (a minute).
    ''' </summary>
    Private Class SinContexto
        Inherits RealProxy
        Implements IRemotingTypeInfo

        Private ReadOnly Canal As IMasterLicensesWebservice

        Sub New(Canal As IMasterLicensesWebservice)
            MyBase.New(GetType(IMasterLicensesWebservice))
            Me.Canal = Canal
        End Sub

        Public Overrides Function Invoke(msg As IMessage) As IMessage
            Dim Llamada = CType(msg, IMethodCallMessage)
            Try
                Dim Resultado = Task.Run(Function() Llamada.MethodBase.Invoke(Canal, Llamada.Args)).Result
                Return New ReturnMessage(Resultado, Nothing, 0, Llamada.LogicalCallContext, Llamada)
            Catch ex As AggregateException
                Dim Fallo = ex.InnerException
                If TypeOf Fallo Is Reflection.TargetInvocationException Then Fallo = Fallo.InnerException
                Return New ReturnMessage(Fallo, Llamada)
            End Try
        End Function

        Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

        ' The agent closes the channel through ICommunicationObject (CloseAndDispose).
        Public Function CanCastTo(fromType As Type, o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
            Return fromType.IsInstanceOfType(Canal)
        End Function
    End Class

    Public Sub CloseAndDispose(Service As IMasterLicensesWebservice) Implements IServiceFactory.CloseAndDispose
        Dim Channel = CType(Service, ICommunicationObject)
        If Channel.State = CommunicationState.Faulted Then Channel.Abort() Else Channel.Close()
    End Sub

End Class
