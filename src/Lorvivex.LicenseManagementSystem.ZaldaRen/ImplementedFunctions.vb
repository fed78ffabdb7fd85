' Answers licensing and server-information queries by delegating each call to a controller
' resolved from the Unity container in AgentIoC.Container. Every method first logs its own name
' through LogToFile, then resolves the controller and passes its arguments on unchanged. The
' licensing checks and the computer-id query go to IXMLController. Server information instead goes
' through IInformationController and is then wrapped into an IResponse. The class keeps no state,
' so the container's registrations decide which controller instances are used.
Imports System.Runtime.InteropServices
Imports Log
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports Microsoft.Practices.Unity

''' <summary>
''' ComVisible(False) keeps this class from being exposed to COM clients, even if the assembly is
''' marked COM-visible.
''' </summary>
<ComVisible(False)> _
Public Class ImplementedFunctions
    Implements IImplementedFunctions

    Public Function CanIRun(ByVal ProductName As String, ByVal VersionId As Integer, ByVal MayorVersion As Integer, ByVal ModeId As Integer) As Interfaces.IResponse Implements Interfaces.IImplementedFunctions.CanIRun
        LogToFile("ImplementedFunctions -> CanIRun")
        ' The controller is resolved on every call rather than cached, so the container's lifetime
        ' registration decides whether calls share one instance.
        Dim x = AgentIoC.Container.Resolve(Of IXMLController)()
        Return x.CanRunProgram(ProductName, VersionId, MayorVersion, ModeId)
    End Function

    Public Function CanIRunWithoutUI(ByVal ProductName As String, ByVal VersionId As Integer, ByVal MayorVersion As Integer, ByVal ModeId As Integer, ByVal UserName As String, ByVal Password As String) As Interfaces.IResponse Implements Interfaces.IImplementedFunctions.CanIRunWithoutUI
        LogToFile("ImplementedFunctions -> CanIRunWithoutUI")
        Dim x = AgentIoC.Container.Resolve(Of IXMLController)()
        ' The user name and password are forwarded as given; this class neither checks nor stores
        ' them.
        Return x.CanIRunWithoutUI(ProductName, VersionId, MayorVersion, ModeId, UserName, Password)
    End Function

    Public Function CanIRunBackwardCompatibility(ByVal ProductName As String, ByVal VersionId As Integer, ByVal MayorVersion As Integer, ByVal ModeId As Integer, ByVal ExtraData As String) As Interfaces.IResponse Implements Interfaces.IImplementedFunctions.CanIRunBackwardCompatibility
        LogToFile("ImplementedFunctions -> CanIRunBackwardCompatibility")
        Dim x = AgentIoC.Container.Resolve(Of IXMLController)()
        Return x.CanIRunBackwardCompatibility(ProductName, VersionId, MayorVersion, ModeId, ExtraData)
    End Function
    Public Function CanIUpdate(ByVal ProductName As String, ByVal MayorVersion As Integer, ByVal ModeId As Integer) As Interfaces.IResponse Implements Interfaces.IImplementedFunctions.CanIUpdate
        LogToFile("ImplementedFunctions -> CanIUpdate")
        Dim x = AgentIoC.Container.Resolve(Of IXMLController)()
        Return x.CanUpdateProgram(ProductName, MayorVersion, ModeId)
    End Function
    Public Function GiveMeMyIdComputer() As Interfaces.IResponse Implements Interfaces.IImplementedFunctions.GiveMeMyIdComputer
        LogToFile("ImplementedFunctions -> GiveMeMyIdComputer")
        Dim x = AgentIoC.Container.Resolve(Of IXMLController)()
        ' Takes no input; the identifier comes entirely from the controller.
        Return x.GiveMeMyIdComputer
    End Function

    Public Function HaveIRight(ByVal ProductName As String, ByVal MayorVersion As Integer) As Interfaces.IResponse Implements Interfaces.IImplementedFunctions.HaveIRight
        LogToFile("ImplementedFunctions -> HaveIRight")
        Dim x = AgentIoC.Container.Resolve(Of IXMLController)()
        Return x.HaveIRight(ProductName, MayorVersion)
    End Function

    Public Function GetServerInformation() As Interfaces.IResponse Implements Interfaces.IImplementedFunctions.GetServerInformation
        LogToFile("ImplementedFunctions -> GetServerInformation")
        ' Only this method uses IInformationController instead of IXMLController.
        Dim ic As IInformationController = AgentIoC.Container.Resolve(Of IInformationController)()
        Dim si As IServerInformationResponse = ic.ServerInformation()
        ' The raw server-information result is converted here so callers get the same IResponse
        ' type as from the licensing methods.
        Dim r As IResponse = Main.ResponseStore.CreateIResponseFromServerInformation(si)
        Return r
    End Function

End Class
