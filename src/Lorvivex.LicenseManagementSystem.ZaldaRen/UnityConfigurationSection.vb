' Registers the agent's implementations in a Unity container, one class for each interface, in
' code rather than from the configuration file's content.
Imports System.Configuration
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces

''' <summary>
''' The "unity" section of AgentUnity.Config. Configure fills the container with the agent's
''' classes, registered in code.
''' </summary>
<Global.System.Runtime.InteropServices.ComVisible(False)>
Public Class UnityConfigurationSection
    Inherits ConfigurationSection

    Public Sub Configure(Container As IUnityContainer, ContainerName As String)
        ' No lifetime manager is given, so Unity's default transient lifetime applies and every
        ' resolve builds a new instance, including a new ServiceFactory.
        Container.RegisterType(Of Interfaces.IImplementedFunctions, ImplementedFunctions)()
        Container.RegisterType(Of IXMLController, Controllers.XMLController)()
        Container.RegisterType(Of IWebServicesController, Controllers.WebServicesController)()
        Container.RegisterType(Of IInformationController, Controllers.InformationController)()
        Container.RegisterType(Of IResponse, Main.Response)()
        Container.RegisterType(Of IServiceFactory, ServiceFactory)()
        Container.RegisterType(Of IfrmUntrustedClientData, frmUntrustedClientData)()
    End Sub

End Class
