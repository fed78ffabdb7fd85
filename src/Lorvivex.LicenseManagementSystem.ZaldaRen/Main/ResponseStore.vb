' Builds the IResponse objects that report the outcome of license operations. A module constructor
' fills a table that maps each status or failure code to a builder method. The CreateIResponse
' overloads look up that builder, and two further builders assemble granted responses from license
' check data and responses from server environment data. Every builder gets the response object
' from AgentIoC.Container and fills in the code, success flag, reason, message and license fields,
' and most table builders also write the message and the extra data to Log.LogError. Two helpers
' translate license type and product mode text into enum values.
Imports System.Reflection
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports System.Text
Imports Lorvivex.LicenseManagementSystem.LogSystem.Main
Imports Lorvivex.LicenseManagementSystem.Misc
Imports Microsoft.Practices.Unity

Namespace Main
<System.Runtime.InteropServices.ComVisible(False)> _
Public Module ResponseStore
    ''' <summary>
    ''' Filled once in the module constructor and only read afterwards. Keys are response codes and
    ''' values are the builders that produce the matching IResponse. A code with no entry, such as
    ''' EnumResponseCode.OK, cannot go through CreateIResponse.
    ''' </summary>
    Private ReadOnly _Dicc As Dictionary(Of EnumResponseCode, IResponseCreator)


    ''' <summary>
    ''' As a module constructor this runs once, before any member is first used, so the table is
    ''' complete before CreateIResponse reads it. Each AddressOf turns a private builder into the
    ''' IResponseCreator delegate. Add throws ArgumentException on a repeated key, so each code can
    ''' be registered only once.
    ''' </summary>
    Sub New()
        _Dicc = New Dictionary(Of EnumResponseCode, IResponseCreator)
        ' The IOError and UnauthorizedAccessException builders both describe a license file from
        ' the web service that could not be saved to disk.
        _Dicc.Add(EnumResponseCode.IOError, AddressOf CreateIResponseForIOFail)
        _Dicc.Add(EnumResponseCode.UnauthorizedAccessException, AddressOf CreateIResponseForUnauthorizedAccess)
        _Dicc.Add(EnumResponseCode.WebserviceFailed, AddressOf CreateIResponseForWebserviceTimeOut)
        ' SecurityError is served by the agent-not-found builder, whose message says that no agent
        ' with the given Id is registered.
        _Dicc.Add(EnumResponseCode.SecurityError, AddressOf CreateIResponseForAgentNotFound)
        _Dicc.Add(EnumResponseCode.SoapExceptionProblemSerializing, AddressOf CreateIResponseForProblemSerializingLicenseFile)
        _Dicc.Add(EnumResponseCode.LicenseFileNotForMe, AddressOf CreateIResponseForThisFileIsNotForMe)
        _Dicc.Add(EnumResponseCode.OperationGranted, AddressOf CreateIResponseForOperationGranted)
        _Dicc.Add(EnumResponseCode.OperationUnauthorized, AddressOf CreateIResponseForUnauthorized)
        _Dicc.Add(EnumResponseCode.OperationCancelledByUser, AddressOf CreateIResponseForCancelledByUser)
        _Dicc.Add(EnumResponseCode.WebOperationDelayed, AddressOf CreateIResponseForWebOperations)
        _Dicc.Add(EnumResponseCode.OperationNotImplemented, AddressOf CreateIresponseForNotImplementedFunction)
        _Dicc.Add(EnumResponseCode.PreactivateKeyRejected, AddressOf CreateIresponseForPreactivatedKeyRejected)
        _Dicc.Add(EnumResponseCode.LicenseFileNotFound, AddressOf CreateIResponseForLicenseFileNotFound)
        ' LicenseNotFound goes to the builder whose reason reads "License Not Found in
        ' LicenseFile".
        _Dicc.Add(EnumResponseCode.LicenseNotFound, AddressOf CreateIResponseForYouHaveNotRights)

    End Sub


    ''' <summary>
    ''' Looks up the builder for Code and passes both arguments through to it. A code with no entry,
    ''' for example EnumResponseCode.OK, makes the Dictionary indexer throw KeyNotFoundException.
    ''' </summary>
    Public Function CreateIResponse(ByVal Code As EnumResponseCode, AdditionalData As String) As IResponse
        Return _Dicc(Code).Invoke(Code, AdditionalData)
    End Function

    ''' <summary>
    ''' Builds the default response for Code, then replaces both Reason and Message with the
    ''' caller's text. The builder has already logged its default message, so the log shows that
    ''' text and not Reason.
    ''' </summary>
    Public Function CreateIResponse(ByVal Code As EnumResponseCode, ByVal AdditionalData As String, ByVal Reason As String) As IResponse
        Dim i As IResponse

        ' Going through the two-argument overload means the table lookup, and any
        ' KeyNotFoundException, happen before the overrides are applied.
        i = CreateIResponse(Code, AdditionalData)
        i.Reason = Reason
        i.Message = Reason
        Return i
    End Function

    ''' <summary>
    ''' Works like the three-argument overload, except that Reason and Message can differ. Here too
    ''' the logged line comes from the builder's default message.
    ''' </summary>
    Public Function CreateIResponse(ByVal Code As EnumResponseCode, ByVal AdditionalData As String, ByVal Reason As String, ByVal message As String) As IResponse
        Dim i As IResponse

        i = CreateIResponse(Code, AdditionalData)
        i.Reason = Reason
        i.Message = message
        Return i
    End Function

    ''' <summary>
    ''' Builds a granted response directly rather than through the table, so that license details
    ''' from CheckInfo can be filled in. Nothing is logged on this path. The LicenseType and
    ''' ProductMode strings go through the translation helpers, so unknown text becomes NoDefined.
    ''' </summary>
    Public Function CreateIResponseGranted(ByVal CheckInfo As LicenseCheckExecuteVersionInfo) As IResponse
        Dim i As IResponse
        Dim sb As StringBuilder
        Dim Values() As String


        ' With an empty override array, the container resolves IResponse using only its registered
        ' configuration.
        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = EnumResponseCode.OperationGranted
        i.Response = True
        i.Reason = "Operation Granted"
        i.AdditionalData = String.Empty
        i.ExpireDate = CheckInfo.ExpireDate
        i.LicenseType = TransformStringToLicenseTypeEnum(CheckInfo.LicenseType)
        i.ProductMode = TransformStringToProductMode(CheckInfo.ProductMode)

        sb = New StringBuilder("Operation Granted " + Environment.NewLine)
        i.Message = sb.ToString

        ' Each item is expected in the form key#value. It is split on '#' and on the character
        ' that Nothing converts to, Chr(0), and empty pieces are dropped. For example, "Seats#5"
        ' gives key "Seats" and value "5", while "a##b#c" gives "a" and "b" and ignores "c". An
        ' item that yields fewer than two pieces, such as "Seats#" or "Seats", makes Values(1)
        ' throw IndexOutOfRangeException.
        For Each Item As String In CheckInfo.AdditionalData
            Values = Item.Split(New Char(1) {"#"c, Nothing}, StringSplitOptions.RemoveEmptyEntries)
            i.AddDataValue(Values(0), Values(1))
        Next

        Return i
    End Function

    ''' <summary>
    ''' Turns a server environment report into a response with code OK, which the table does not
    ''' handle. Response is True only when AttentionRequired is False. Each flag is stored under a
    ''' fixed key as its Boolean.ToString text, "True" or "False", and OtherData is stored as given.
    ''' </summary>
    Public Function CreateIResponseFromServerInformation(ByVal info As IServerInformationResponse) As IResponse
        Dim i As IResponse

        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = EnumResponseCode.OK
        i.Response = Not info.AttentionRequired

        i.AddDataValue("AttentionRequired", info.AttentionRequired.ToString)
        i.AddDataValue("RunningInAServerOS", info.RunningInAServerOS.ToString)
        i.AddDataValue("RunningInRDP", info.RunningInRDP.ToString)
        i.AddDataValue("RunningInIIS", info.RunningInIIS.ToString)
        i.AddDataValue("RunningInTerminalServer", info.RunningInTerminalServer.ToString)
        i.AddDataValue("RunningInCitrix", info.RunningInCitrix.ToString)
        i.AddDataValue("RunningInApache", info.RunningInApache.ToString)

        i.AddDataValue("OtherData", info.OtherData)

        Return i
    End Function

#Region "Private"
    ''' <summary>
    ''' Ignores the Code argument and always sets OperationNotImplemented. AdditionalData names the
    ''' operation, so "Export" gives the reason "Operation Export Not Implemented". Unlike the other
    ''' table builders, this one does not write to the log.
    ''' </summary>
    Private Function CreateIresponseForNotImplementedFunction(ByVal Code As EnumResponseCode, AdditionalData As String) As IResponse
        Dim i As IResponse
        Dim sb As StringBuilder


        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = EnumResponseCode.OperationNotImplemented
        i.Response = False
        i.Reason = "Operation " + AdditionalData + " Not Implemented"
        i.AdditionalData = AdditionalData
        i.ExpireDate = String.Empty
        i.LicenseType = EnumlicenseType.NoDefined
        i.ProductMode = EnumProductMode.NoDefined

        sb = New StringBuilder("The Operation " + AdditionalData + " Not Implemented" + Environment.NewLine)
        i.Message = sb.ToString

        Return i
    End Function

    ''' <summary>
    ''' The table builders below share this shape: resolve a response, copy Code and AdditionalData,
    ''' set the Response flag, leave ExpireDate empty, set LicenseType and ProductMode to NoDefined,
    ''' and apply a fixed reason and message. Only this one sets Response to True.
    ''' </summary>
    Private Function CreateIResponseForOperationGranted(ByVal Code As EnumResponseCode, AdditionalData As String) As IResponse
        Dim i As IResponse
        Dim sb As StringBuilder

        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = Code
        i.Response = True
        i.Reason = "Operation Granted"
        i.AdditionalData = AdditionalData
        i.ExpireDate = String.Empty
        i.LicenseType = EnumlicenseType.NoDefined
        i.ProductMode = EnumProductMode.NoDefined

        sb = New StringBuilder("Operation Granted " + Environment.NewLine)
        i.Message = sb.ToString

        Log.LogError(i.Message + " " + AdditionalData)

        Return i
    End Function

    ''' <summary>
    ''' Registered for WebOperationDelayed. Response is False and the reason advises a restart.
    ''' </summary>
    Private Function CreateIResponseForWebOperations(ByVal Code As EnumResponseCode, AdditionalData As String) As IResponse
        Dim i As IResponse
        Dim sb As StringBuilder

        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = Code
        i.Response = False
        i.Reason = "Web operations. Restart recomended"
        i.AdditionalData = AdditionalData
        i.ExpireDate = String.Empty
        i.LicenseType = EnumlicenseType.NoDefined
        i.ProductMode = EnumProductMode.NoDefined

        sb = New StringBuilder("Operation delayed " + Environment.NewLine)
        i.Message = sb.ToString

        Log.LogError(i.Message + " " + AdditionalData)

        Return i
    End Function

    ''' <summary>
    ''' Registered for IOError.
    ''' </summary>
    Private Function CreateIResponseForIOFail(ByVal Code As EnumResponseCode, AdditionalData As String) As IResponse
        Dim i As IResponse
        Dim sb As StringBuilder


        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = Code
        i.Response = False
        i.Reason = "IO Failed"
        i.AdditionalData = AdditionalData
        i.ExpireDate = String.Empty
        i.LicenseType = EnumlicenseType.NoDefined
        i.ProductMode = EnumProductMode.NoDefined

        ' The message is built as three lines, each ending in Environment.NewLine, and the same
        ' text followed by AdditionalData is sent to the log.
        sb = New StringBuilder("IO.IOException, The file from the Webservice could not be saved to disk. " + Environment.NewLine)
        sb.Append("Check license file folder in the Agent Configuration" + Environment.NewLine)
        sb.Append("Maybe the drive is full" + Environment.NewLine)
        i.Message = sb.ToString

        Log.LogError(i.Message + " " + AdditionalData)

        Return i
    End Function

    ''' <summary>
    ''' Uses the same reason, "IO Failed", as the IO builder. Only Code and the message text tell an
    ''' access-rights failure apart from a disk failure.
    ''' </summary>
    Private Function CreateIResponseForUnauthorizedAccess(ByVal Code As EnumResponseCode, AdditionalData As String) As IResponse
        Dim i As IResponse
        Dim sb As StringBuilder

        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = Code
        i.Response = False
        i.Reason = "IO Failed"
        i.AdditionalData = AdditionalData
        i.ExpireDate = String.Empty
        i.LicenseType = EnumlicenseType.NoDefined
        i.ProductMode = EnumProductMode.NoDefined

        sb = New StringBuilder("SystemException UnauthorizedAccessException, The file from the Webservice could not be saved to disk. " + Environment.NewLine)
        sb.Append("Check license file folder in the Agent Configuration" + Environment.NewLine)
        sb.Append("You haven't rights enought to write there" + Environment.NewLine)
        i.Message = sb.ToString

        Log.LogError(i.Message + " " + AdditionalData)

        Return i
    End Function

    ''' <summary>
    ''' Registered for WebserviceFailed. The message treats any such failure as a timeout and
    ''' suggests trying again later.
    ''' </summary>
    Private Function CreateIResponseForWebserviceTimeOut(ByVal Code As EnumResponseCode, additionalData As String) As IResponse
        Dim i As IResponse
        Dim sb As StringBuilder

        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = Code
        i.Response = False
        i.Reason = "Webservice Failed"
        i.AdditionalData = additionalData
        i.ExpireDate = String.Empty
        i.LicenseType = EnumlicenseType.NoDefined
        i.ProductMode = EnumProductMode.NoDefined

        sb = New StringBuilder("Webservice Timeout, The file from the Webservice could not be retrieved. " + Environment.NewLine)
        sb.Append("Try again in a few minutes" + Environment.NewLine)
        i.Message = sb.ToString

        Log.LogError(i.Message + " " + additionalData)

        Return i
    End Function

    Private Function CreateIResponseForAgentNotFound(ByVal Code As EnumResponseCode, additionalData As String) As IResponse
        Dim i As IResponse
        Dim sb As StringBuilder

        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = Code
        i.Response = False
        i.Reason = "Security Failed"
        i.AdditionalData = additionalData
        i.ExpireDate = String.Empty
        i.LicenseType = EnumlicenseType.NoDefined
        i.ProductMode = EnumProductMode.NoDefined

        sb = New StringBuilder("There's not any agent registeres in the database with such Id. " + Environment.NewLine)
        i.Message = sb.ToString

        Log.LogError(i.Message + " " + additionalData)

        Return i
    End Function

    Private Function CreateIResponseForProblemSerializingLicenseFile(ByVal Code As EnumResponseCode, additionalData As String) As IResponse
        Dim i As IResponse
        Dim sb As StringBuilder

        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = Code
        i.Response = False
        i.Reason = "Serializing Failed"
        i.AdditionalData = additionalData
        i.ExpireDate = String.Empty
        i.LicenseType = EnumlicenseType.NoDefined
        i.ProductMode = EnumProductMode.NoDefined

        sb = New StringBuilder("There was a problem serializing/deserializing " + Environment.NewLine)
        i.Message = sb.ToString

        Log.LogError(i.Message + " " + additionalData)

        Return i
    End Function

    Private Function CreateIResponseForThisFileIsNotForMe(ByVal Code As EnumResponseCode, additionalData As String) As IResponse
        Dim i As IResponse
        Dim sb As StringBuilder

        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = Code
        i.Response = False
        i.Reason = "License File Failed"
        i.AdditionalData = additionalData
        i.ExpireDate = String.Empty
        i.LicenseType = EnumlicenseType.NoDefined
        i.ProductMode = EnumProductMode.NoDefined

        sb = New StringBuilder("The license file is not for this machine " + Environment.NewLine)
        i.Message = sb.ToString

        Log.LogError(i.Message + " " + additionalData)

        Return i
    End Function

    Private Function CreateIResponseForUnauthorized(ByVal Code As EnumResponseCode, additionalData As String) As IResponse
        Dim i As IResponse
        Dim sb As StringBuilder

        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = Code
        i.Response = False
        i.Reason = "Operation Unauthorized"
        i.AdditionalData = additionalData
        i.ExpireDate = String.Empty
        i.LicenseType = EnumlicenseType.NoDefined
        i.ProductMode = EnumProductMode.NoDefined

        sb = New StringBuilder("Operation Unauthorized " + Environment.NewLine)
        i.Message = sb.ToString

        Log.LogError(i.Message + " " + additionalData)

        Return i
    End Function

    Private Function CreateIResponseForCancelledByUser(ByVal Code As EnumResponseCode, additionalData As String) As IResponse
        Dim i As IResponse
        Dim sb As StringBuilder

        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = Code
        i.Response = False
        i.Reason = "Operation Cancelled by User"
        i.AdditionalData = additionalData
        i.ExpireDate = String.Empty
        i.LicenseType = EnumlicenseType.NoDefined
        i.ProductMode = EnumProductMode.NoDefined

        sb = New StringBuilder("Operation Cancelled " + Environment.NewLine)
        i.Message = sb.ToString

        Log.LogError(i.Message + " " + additionalData)

        Return i
    End Function

    Private Function CreateIresponseForPreactivatedKeyRejected(ByVal Code As EnumResponseCode, additionalData As String) As IResponse
        Dim i As IResponse
        Dim sb As StringBuilder

        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = Code
        i.Response = False
        i.Reason = "The preactivated key was rejected"
        i.AdditionalData = additionalData
        i.ExpireDate = String.Empty
        i.LicenseType = EnumlicenseType.NoDefined
        i.ProductMode = EnumProductMode.NoDefined

        sb = New StringBuilder("The preactivated key was rejected by server" + Environment.NewLine)
        i.Message = sb.ToString

        Log.LogError(i.Message + " " + additionalData)

        Return i
    End Function

    Private Function CreateIResponseForLicenseFileNotFound(ByVal Code As EnumResponseCode, additionalData As String) As IResponse
        Dim i As IResponse
        Dim sb As StringBuilder

        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = Code
        i.Response = False
        i.Reason = "License File Not Found"
        i.AdditionalData = additionalData
        i.ExpireDate = String.Empty
        i.LicenseType = EnumlicenseType.NoDefined
        i.ProductMode = EnumProductMode.NoDefined

        sb = New StringBuilder("License File Not Found in this machine" + Environment.NewLine)
        i.Message = sb.ToString

        Log.LogError(i.Message + " " + additionalData)

        Return i
    End Function

    Private Function CreateIResponseForYouHaveNotRights(ByVal Code As EnumResponseCode, additionalData As String) As IResponse
        Dim i As IResponse
        Dim sb As StringBuilder

        i = AgentIoC.Container.Resolve(Of IResponse)(New ResolverOverride() {})
        i.Code = Code
        i.Response = False
        i.Reason = "License Not Found in LicenseFile"
        i.AdditionalData = additionalData
        i.ExpireDate = String.Empty
        i.LicenseType = EnumlicenseType.NoDefined
        i.ProductMode = EnumProductMode.NoDefined

        sb = New StringBuilder("License Not Found in LicenseFile" + Environment.NewLine)
        i.Message = sb.ToString

        Log.LogError(i.Message + " " + additionalData)

        Return i
    End Function


#End Region

    ''' <summary>
    ''' Maps license type text from the license check data to EnumlicenseType. Only the six strings
    ''' listed here are recognised, and any other text returns NoDefined, so an unexpected spelling
    ''' produces a response with no defined license type rather than an error.
    ''' </summary>
    Public Function TransformStringToLicenseTypeEnum(ByVal LicenseType As String) As EnumlicenseType
        Select Case LicenseType
            Case "Demo Cliente"
                Return EnumlicenseType.Demo_Client
            Case "Final Cliente"
                Return EnumlicenseType.Final_Client
            Case "Demo Distribuidor"
                Return EnumlicenseType.Demo_Distributor
            Case "Final Distribuidor"
                Return EnumlicenseType.Final_Distributor
            Case "Demo Integrador"
                Return EnumlicenseType.Demo_Integrator
            Case "Final Integrador"
                Return EnumlicenseType.Final_Integrator
            Case Else
                Return EnumlicenseType.NoDefined
        End Select
    End Function

    ''' <summary>
    ''' Follows the same pattern for product mode. The five listed names map to their enum values,
    ''' and anything else returns NoDefined.
    ''' </summary>
    Public Function TransformStringToProductMode(ByVal ProductMode As String) As EnumProductMode
        Select Case ProductMode
            Case "Lite"
                Return EnumProductMode.Lite
            Case "Standard"
                Return EnumProductMode.Standard
            Case "Pro"
                Return EnumProductMode.Pro
            Case "Full"
                Return EnumProductMode.Full
            Case "Ultimate"
                Return EnumProductMode.Ultimate
            Case Else
                Return EnumProductMode.NoDefined
        End Select
    End Function


#Region "Dictionary pattern"

    ' A delegate type for referencing any IResponse Creaator Method    
    Private Delegate Function IResponseCreator(ByVal Code As EnumResponseCode, AdditionalData As String) As IResponse

#End Region


End Module
End Namespace
