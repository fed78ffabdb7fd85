' Mirrors the run, update, right and computer-id checks of IImplementedFunctions, each returning
' IResponse. It adds TryLoadLicenseFile, which yields an ILicenseFile, and has no
' server-information call.
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts
Imports Lorvivex.LicenseManagementSystem.Misc
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces

Public Interface IXMLController

    ''' <summary>
    ''' The mode parameter is named IdProductMode here, where CanIRun uses ModeId. Only the name
    ''' differs.
    ''' </summary>
    Function CanRunProgram(ProductName As String, versionId As Integer, MayorVersion As Integer, IdProductMode As Integer) As IResponse

    Function CanUpdateProgram(ProductName As String, MayorVersion As Integer, IdProductMode As Integer) As IResponse

    Function HaveIRight(ProductName As String, MayorVersion As Integer) As IResponse

    Function GiveMeMyIdComputer() As IResponse

    Function TryLoadLicenseFile() As ILicenseFile

    Function CanIRunBackwardCompatibility(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer, ExtraData As String) As IResponse

    Function CanIRunWithoutUI(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer, UserName As String, Password As String) As IResponse

End Interface
