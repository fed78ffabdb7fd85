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
        Return Factory.CreateChannel()
    End Function

    Public Sub CloseAndDispose(Service As IMasterLicensesWebservice) Implements IServiceFactory.CloseAndDispose
        Dim Channel = CType(Service, ICommunicationObject)
        If Channel.State = CommunicationState.Faulted Then Channel.Abort() Else Channel.Close()
    End Sub

End Class
