' Declares the licensing questions a calling product can ask, each answered by an IResponse:
' whether it may run or update, whether it has rights, its computer id, and server information.
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces

Namespace Interfaces
Public Interface IImplementedFunctions

    Function CanIRun(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer) As IResponse

    Function CanIRunBackwardCompatibility(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer, ExtraData As String) As IResponse

    ''' <summary>
    ''' Takes the user name and password as arguments instead of collecting them through a form.
    ''' </summary>
    Function CanIRunWithoutUI(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer, UserName As String, Password As String) As IResponse

    Function CanIUpdate(ProductName As String, MayorVersion As Integer, ModeId As Integer) As IResponse

    Function GiveMeMyIdComputer() As IResponse

    Function HaveIRight(ProductName As String, MayorVersion As Integer) As IResponse

    Function GetServerInformation() As IResponse

End Interface
End Namespace
