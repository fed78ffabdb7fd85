Imports Lorvivex.LicenseManagementSystem.Misc
Imports Lorvivex.LicenseManagementSystem.Misc.Main
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main
Imports Microsoft.Practices.Unity
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main
Imports System.IO
Imports System.Text


Namespace Controllers
    <runtime.InteropServices.ComVisible(False)>
    Public Class XMLController
        Implements IXMLController

        Private ReadOnly _WsController As IWebServicesController = AgentIoC.Container.Resolve(Of IWebServicesController)()
        Private ReadOnly _InfoExtractor As ISysInfoExtractor = Misc.Main.MiscIoC.Container.Resolve(Of ISysInfoExtractor)()
        Private _LicenseFile As ILicenseFile = Nothing

        Public Function CanRunProgram(ProductName As String, versionId As Integer, MayorVersion As Integer, IdProductMode As Integer) As IResponse Implements IXMLController.CanRunProgram
            LogModule.LogToFile("XML Controller -> CanRunProgram")

            Dim response As IResponse = AgentIoC.Container.Resolve(Of IResponse)()
            Dim ReadedFromWS As Boolean = False

            Try
                If ExistsLicenseFile() Then
                    LogModule.LogToFile("XML Controller -> CanRunProgram -> Se ha detectado que existe un archivo de licencias")
                    LogModule.LogToFile("XML Controller -> CanRunProgram -> Se va a intentar desencriptar el fichero encontrao")
                    _LicenseFile = TryLoadAndDecryptLicenseFile()
                    LogModule.LogToFile("XML Controller -> CanRunProgram -> Se ha desencriptado el fichero encontrado")
                Else
                    LogModule.LogToFile("XML Controller -> CanRunProgram -> Se ha detectado que NO existe un archivo de licencias")
                    LogModule.LogToFile("XML Controller -> CanRunProgram -> Se va a intentar descargar el fichero para este equipo")
                    If Not _WsController.TryDownloadLicenseFile Then
                        LogModule.LogToFile("XML Controller -> CanRunProgram -> No se ha podido descargar un fichero para este equipo, preguntamos al usuario qué quiere")
                        Return ClientCase(ProductName, versionId, MayorVersion, IdProductMode)
                    Else
                        LogModule.LogToFile("XML Controller -> CanRunProgram -> Se ha descargado fichero para este equipo")
                        LogModule.LogToFile("XML Controller -> CanRunProgram -> Se va a intentar desencriptar el fichero para este equipo 2")
                        _LicenseFile = TryLoadAndDecryptLicenseFile()
                        ReadedFromWS = True
                        ' guardamos el fichero de licencias en el historial por si hubiera que recuperarlo
                        LogModule.LogToFile("XML Controller -> CanRunProgram -> Se va a proceder a guardar los datos del ID Único y sus parámetros")
                        AgentConfig.Instance.SaveIdUniqueHistory()
                    End If
                End If
                'la identificación del primer control es el Id Único
                ' en el segundo control cambiamos el IdUnique y buscamos con la licencia por lo que puedo searchar tb con el nuevo IdUnique
                If Not ReadedFromWS AndAlso Not _LicenseFile.CheckIdUnique(AgentConfig.Instance.IdUniqueComputer) Then 'aqui parece que el archivo actual no es para mi.
                    LogModule.LogToFile("XML Controller -> CanRunProgram -> El archivo de licencias parece que es para otro PC")
                    Dim DemoLicense = _LicenseFile.CheckForExecuteVersion(ProductName, MayorVersion, IdProductMode)
                    If IsDemo(DemoLicense) Then
                        LogModule.LogToFile("XML Controller -> CanRunProgram -> La licencia es Demo. No se buscará IdH compatible con el equipo")
                        Return ResponseStore.CreateIResponse(EnumResponseCode.FileIsNoForMe, "This File is not for me")
                    End If

                    ' el archivo no sirve, vamos a ver si existe algun fichero de archivos de licencia en el historico que sirva para mi
                    If _WsController.TryDownloadLicenseFile() Then
                        ' aqui ha señalado el archivo de licencias
                        _LicenseFile = TryLoadAndDecryptLicenseFile()
                        ReadedFromWS = True
                        ' guardamos el fichero de licencias en el historial por si hubiera que recuperarlo
                        AgentConfig.Instance.SaveIdUniqueHistory()
                    Else
                        LogModule.LogToFile("XML Controller -> CanRunProgram -> Intentando verificar si el equipo ha cambiado algún parámetro para el cálculo de ID Única")

                        Dim resultIdH As IResponse = CheckIdUniqueChangeWithIdH()
                        If resultIdH IsNot Nothing Then
                            LogModule.LogToFile("XML Controller -> CanRunProgram -> No se ha podido encontrar un IdH compatible con el equipo")
                            Return resultIdH
                        Else
                            LogModule.LogToFile("XML Controller -> CanRunProgram -> Se ha encontrado un IdH compatible con el equipo")
                            _LicenseFile = TryLoadAndDecryptLicenseFile()
                            ReadedFromWS = True
                            ' guardamos el fichero de licencias en el historial por si hubiera que recuperarlo
                            LogModule.LogToFile("XML Controller -> CanRunProgram -> Se va a proceder a guardar los datos del ID Único y sus parámetros")
                            AgentConfig.Instance.SaveIdUniqueHistory()
                        End If
                    End If

                End If

                'Es el fichero correcto:
                LogModule.LogToFile("XML Controller -> CanRunProgram -> Comprobando si tiene permisos")

                'comprobamos si tiene permisos
                Dim licenseCheckExecuteVersionInfo As LicenseCheckExecuteVersionInfo = _LicenseFile.CheckForExecuteVersion(ProductName, MayorVersion, IdProductMode)
                If licenseCheckExecuteVersionInfo IsNot Nothing Then
                    ' el archivo se ha obtenido correctamente así que lo guardamos en el historial

                    If Not ExistsIdHFile() Then
                        LogModule.LogToFile("XML Controller -> CanRunProgram -> Se va a proceder a guardar los datos del ID Único y sus parámetros")
                        AgentConfig.Instance.SaveIdUniqueHistory()
                    End If
                    LogModule.LogToFile("XML Controller -> CanRunProgram -> Operación Concedida")
                    response = ResponseStore.CreateIResponseGranted(licenseCheckExecuteVersionInfo)
                    Return response
                Else
                    ' si dentro del fichero no me encuentra nada, comprobamos si se ha descargado nuevamente el fichero

                    If Not ReadedFromWS Then
                        LogModule.LogToFile("XML Controller -> CanRunProgram -> Se va a intentar descargar el fichero para este equipo 3")
                        Dim TryDowndloadFromWs As Boolean = _WsController.TryDownloadLicenseFile()
                        _LicenseFile = TryLoadAndDecryptLicenseFile()
                        ReadedFromWS = True
                        If TryDowndloadFromWs Then
                            ' guardamos el fichero de licencias en el historial por si hubiera que recuperarlo
                            LogModule.LogToFile("XML Controller -> CanRunProgram -> Se va a proceder a guardar los datos del ID Único y sus parámetros")
                            AgentConfig.Instance.SaveIdUniqueHistory()
                        End If

                        LogModule.LogToFile("XML Controller -> CanRunProgram -> Comprobando si el fichero da acceso al programa")
                        licenseCheckExecuteVersionInfo = _LicenseFile.CheckForExecuteVersion(ProductName, MayorVersion, IdProductMode)
                        If licenseCheckExecuteVersionInfo IsNot Nothing Then
                            ' el archivo se ha obtenido correctamente
                            LogModule.LogToFile("XML Controller -> CanRunProgram -> Operación aceptada")
                            response = ResponseStore.CreateIResponseGranted(licenseCheckExecuteVersionInfo)
                            Return response
                        End If
                    End If
                End If

                'hay que derivar el caso al usuario
                LogModule.LogToFile("XML Controller -> CanRunProgram -> pasamos a ClientCase")
                Return ClientCase(ProductName, versionId, MayorVersion, IdProductMode)

            Catch ex As IOException
                LogModule.LogToFile("XML Controller -> CanRunProgram -> Error grabando en disco")
                Return ResponseStore.CreateIResponse(EnumResponseCode.WriteToFileFailed, ex.Message)

            Catch ex As UnauthorizedAccessException
                LogModule.LogToFile("XML Controller -> CanRunProgram -> No tiene permiso")
                Return ResponseStore.CreateIResponse(EnumResponseCode.UnathorizedAccessToDiskOperation, ex.Message)

            Catch ex As TimeoutException
                LogModule.LogToFile("XML Controller -> CanRunProgram -> Webservice Timeout")
                Return ResponseStore.CreateIResponse(EnumResponseCode.ConnectionToServerFail, ex.Message)

            Catch ex As Data.VersionNotFoundException
                LogModule.LogToFile("XML Controller -> CanRunProgram -> Versión no encontrada")
                Return ResponseStore.CreateIResponse(EnumResponseCode.VersionNotFound, ex.Message)

            Catch ex As Misc.Main.SerializationLicenseFileProblemException
                LogModule.LogToFile("XML Controller -> CanRunProgram -> Problema de Serialización")
                Return ResponseStore.CreateIResponse(EnumResponseCode.FileCheckFailIntegrity, ex.Message)

            End Try

        End Function

        Public Function CanIRunBackwardCompatibility(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer, ExtraData As String) As IResponse Implements IXMLController.CanIRunBackwardCompatibility
            LogModule.LogToFile("XMLController -> CanIRunBackwardCompatibility")
            'ver si ya existe el fichero y si el fichero me permite ejecutar

            Dim res As IResponse = HaveIRight(ProductName, MayorVersion)

            If Not res.Code = EnumResponseCode.FileCheckFailAccessDeniedForAIdUnique And Not res.Code = EnumResponseCode.FileCheckFailLicenseFileNotFound Then
                'ahora se que puedo ejecutar 
                LogModule.LogToFile("XMLController -> CanIRunBackwardCompatibility -> No need of BWCompatibility 'cos have rights")
                Return CanRunProgram(ProductName, VersionId, MayorVersion, ModeId)
            End If

            'aqui si no he retornado nada es que no tengo rights
            LogModule.LogToFile("XMLController -> CanIRunBackwardCompatibility -> StartCompatibilityProcess")
            Dim resultCompatibilty As String = _WsController.StartCompatibilityProcess(VersionId, ModeId, ExtraData)
            LogModule.LogToFile("XMLController -> CanIRunBackwardCompatibility -> StartCompatibilityProcess -> Result: " & resultCompatibilty)

            Return CanRunProgram(ProductName, VersionId, MayorVersion, ModeId)
        End Function

        Public Function CanIRunWithoutUI(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeID As Integer, UserName As String, Password As String) As IResponse Implements IXMLController.CanIRunWithoutUI
            LogModule.LogToFile("XML Controller -> CanIRunWithoutUI( " & ProductName & ")")

            Dim response As IResponse = AgentIoC.Container.Resolve(Of IResponse)()
            Dim licenseCheckExecuteVersionInfo As LicenseCheckExecuteVersionInfo = CanIAlreadyRun(ProductName, VersionId, MayorVersion, ModeID)

            If Not IsNothing(licenseCheckExecuteVersionInfo) Then
                Return ResponseStore.CreateIResponseGranted(licenseCheckExecuteVersionInfo)

            ElseIf Not _WsController.LoginClient(UserName, Password) Then
                Return ResponseStore.CreateIResponse(EnumResponseCode.LoginFailed, "Login Failed")
            End If

            Dim SomethingResponse As POCOResponseToRequest = MakeRequestUsernameAndPassword(ProductName, VersionId, MayorVersion, ModeID, UserName, Password)

            If Not _WsController.TryDownloadLicenseFile Then
                Return ResponseStore.CreateIResponse(EnumResponseCode.FileCheckFailAccessDeniedForAIdUnique, "No dispone de permisos de ejecución")
            End If

            ' guardamos el fichero de licencias en el historial por si hubiera que recuperarlo
            AgentConfig.Instance.SaveIdUniqueHistory()

            _LicenseFile = TryLoadAndDecryptLicenseFile()
            If IsNothing(_LicenseFile) Then
                Return ResponseStore.CreateIResponse(EnumResponseCode.FileCheckFailAccessDeniedForAIdUnique, "No dispone de permisos de ejecución")
            End If

            licenseCheckExecuteVersionInfo = _LicenseFile.CheckForExecuteVersion(ProductName, MayorVersion, ModeID)
            If Not IsNothing(licenseCheckExecuteVersionInfo) Then
                Return ResponseStore.CreateIResponseGranted(licenseCheckExecuteVersionInfo)
            Else
                Return ResponseStore.CreateIResponse(EnumResponseCode.FileCheckFailAccessDeniedForAIdUnique, "No dispone de permisos de ejecución")
            End If

        End Function

        Private Function LetTheUIManageTheCase(versionId As Integer, MayorVersion As Integer, IdProductMode As Integer) As IResponse

            LogModule.LogToFile("XML Controller -> LetTheUIManageTheCase -> Se deriva al usuario a la interfaz web")
            Dim Msg = "No se ha podido determinar el estado de su licencia." & Environment.NewLine
            Msg = Msg & "Esto puede deberse a una de las siguientes razones:" & Environment.NewLine & Environment.NewLine
            Msg = Msg & "- No tiene licencias contratadas para el producto seleccionado." & Environment.NewLine
            Msg = Msg & "- Todas las licencias que tiene contratadas ya están en uso." & Environment.NewLine
            Msg = Msg & "- Anteriormente ya se le concedió una licencia de este producto a este equipo, no necesariamente de tipo DEMO." & Environment.NewLine
            Msg = Msg & "- Su licencia ha caducado." & Environment.NewLine & Environment.NewLine
            Msg = Msg & "Será redireccionado a una web desde la que podrá administrar sus licencias." & Environment.NewLine
            Msg = Msg & "Reinicie el programa una vez realizados los cambios pertinentes."

            MessageBox.Show(Msg, "Licencias")

            Process.Start(AgentConfig.Instance.InternetApplicationPath)


            'finalmente retornao que no me deja ejecutarlo y quea ver que va a pasar
            Return ResponseStore.CreateIResponse(EnumResponseCode.CantExecuteAndUserNeedToDecide, String.Empty)
        End Function

        Private Function ClientCase(ProductName As String, versionId As Integer, MayorVersion As Integer, IdProductMode As Integer) As IResponse
            LogModule.LogToFile("XML Controller -> ClientCase")
            Dim request As RequestFromAgentInformation

            Dim unthrustedClientData As POCOUntrustedclients = Nothing
            Dim licenseCheckExecuteVersionInfo As LicenseCheckExecuteVersionInfo

            Dim frm As New frmClient(ProductName)

            Dim DiagResult = frm.ShowDialog()

            If Not (DiagResult = DialogResult.OK) Then
                LogModule.LogToFile("XML Controller -> ClientCase -> Cancelado por el usuario")
                '"El usuario no desea hacer ninguna petición" 
                Return ResponseStore.CreateIResponse(EnumResponseCode.OperationCanceled, String.Empty)
            End If

            ' montamos la request
            LogModule.LogToFile("XML Controller -> ClientCase -> Se procede a hacer una petición")

            Dim haveAuthKey As Boolean

            request =
                New RequestFromAgentInformation() With {.AuthKey = frm.AuthKey,
                                                        .ClientPassword = frm.ClientPassword,
                                                        .ClientUsername = frm.ClientUserName,
                                                        .ComputerName = AgentConfig.Instance.ComputerName,
                                                        .ComputerUserName = AgentConfig.Instance.ComputerCurrentUserName,
                                                        .DistributorPassword = String.Empty,
                                                        .DistributorUsername = String.Empty,
                                                        .IHaveAnAuthKey = frm.HaveAnAuthKey,
                                                        .IdAgent = Integer.Parse(AgentConfig.Instance.IDAgent),
                                                        .IdLicenseType = 0, ' esto lo desconozco
                                                        .IdMode = IdProductMode,
                                                        .IdUniqueComputer = AgentConfig.Instance.IdUniqueComputer,
                                                        .IdVersion = versionId,
                                                        .ImAClient = Not frm.NotClientButWantADemo And String.IsNullOrEmpty(frm.AuthKey),
                                                        .ImADistributor = False,
                                                        .TheLicenseIsForADistributor = False,
                                                        .AllowDemo = frm.AllowDemo
                                                        }

            haveAuthKey = frm.HaveAnAuthKey
            If haveAuthKey Then
                LogModule.LogToFile("XML Controller -> ClientCase -> Recolectando datos del usuario xq tiene clave preactivada")
                unthrustedClientData = RetrieveUnthrustedClientData()
                If IsNothing(unthrustedClientData) Then
                    Return ResponseStore.CreateIResponse(EnumResponseCode.OperationCanceled, String.Empty)
                End If
            End If

            frm.Dispose()
            'aqui producimos y el reguest se hace y si todo ok
            If Not String.IsNullOrEmpty(request.ClientUsername) AndAlso Not String.IsNullOrEmpty(request.ClientPassword) Then
                If Not _WsController.LoginClient(request.ClientUsername, request.ClientPassword) Then
                    LogModule.LogToFile("XML Controller -> ClientCase -> Login erróneo")
                    Return ResponseStore.CreateIResponse(EnumResponseCode.LoginFailed, "Login Failed")
                End If
                LogModule.LogToFile("XML Controller -> ClientCase -> Se va a proceder a guardar los datos de usuario")
                AgentConfig.Instance.SaveClientData(request.ClientUsername, request.ClientPassword)
            End If
            LogModule.logRequest(request)
            Dim SomethingResponse As POCOResponseToRequest = _WsController.MakeAnAutomaticRequest(request, unthrustedClientData)

            If SomethingResponse.HasBeenAcepted Then
                'si ha sido aceptao proceso lo de la licencia como en el casoo anterior
                LogModule.LogToFile("XML Controller -> ClientCase -> Petición Aceptada")
                LogModule.LogToFile("XML Controller -> ClientCase -> Se procede a descargar y desencriptar el nuevo archivo de licencias")

                _WsController.TryDownloadLicenseFile()
                _LicenseFile = TryLoadAndDecryptLicenseFile()
                LogModule.LogToFile("XML Controller -> ClientCase -> Archivo descargado y desencriptado")
                ' guardamos el fichero de licencias en el historial por si hubiera que recuperarlo
                LogModule.LogToFile("XML Controller -> ClientCase -> Se va a proceder a guardar los datos del ID Único y sus parámetros")
                AgentConfig.Instance.SaveIdUniqueHistory()

                licenseCheckExecuteVersionInfo = _LicenseFile.CheckForExecuteVersion(ProductName, MayorVersion, IdProductMode)
                If licenseCheckExecuteVersionInfo IsNot Nothing Then
                    LogModule.LogToFile("XML Controller -> ClientCase -> Operación Aceptada")
                    Return ResponseStore.CreateIResponseGranted(licenseCheckExecuteVersionInfo)
                End If
                'en caso de que haya fallado el checklicense
            Else
                If haveAuthKey Then
                    LogModule.LogToFile("XML Controller -> ClientCase -> Operación con clave preactivada denegada")
                    LogModule.LogToFile("XML Controller -> ClientCase -> Razón " & SomethingResponse.ShortDescription & " " & SomethingResponse.LongDescription)
                    Return ResponseStore.CreateIResponse(EnumResponseCode.FileCheckFailAccessDenied, "", SomethingResponse.ShortDescription, SomethingResponse.LongDescription)
                Else
                    LogModule.LogToFile("XML Controller -> ClientCase -> Operación denegada, se deriva al usuario a la interfaz web")
                    LogModule.LogToFile("XML Controller -> ClientCase -> Razón " & SomethingResponse.ShortDescription & " " & SomethingResponse.LongDescription)
                    Return LetTheUIManageTheCase(versionId, MayorVersion, IdProductMode)
                End If
            End If
            Return Nothing
        End Function

        Public Function CanUpdateProgram(ProductName As String, MayorVersion As Integer, IdProductMode As Integer) As IResponse Implements IXMLController.CanUpdateProgram


            Dim Response As IResponse = AgentIoC.Container.Resolve(Of IResponse)()
            'si existe el fichero de licencias lo cargarmos y miramo si existe la version solicitada
            'si no esta en el fichero no tiene rights para ejecutar ninguna
            Dim UpdateDate As String = String.Empty
            Dim ReadedFromWS As Boolean = False
            Try
                If ExistsLicenseFile() Then
                    _LicenseFile = TryLoadAndDecryptLicenseFile()
                Else
                    _WsController.TryDownloadLicenseFile()
                    _LicenseFile = TryLoadAndDecryptLicenseFile()
                    ReadedFromWS = True
                End If

                'aqui tengo que comprobar si tengo licencia de actualizar, y actualizo mayor version, en el caso de que lo halla cambiao
                If Not _LicenseFile.CheckIdUnique(AgentConfig.Instance.IdUniqueComputer) Then 'aqui parece que el archivo actual no es para mi.
                    Return ResponseStore.CreateIResponse(EnumResponseCode.FileIsNoForMe, "This File is not for me")
                ElseIf _LicenseFile.ChekForUpdateVersion(ProductName, MayorVersion, IdProductMode) Then ' resulta que con el archivo que ya tengo puedo hacer update
                    Return ResponseStore.CreateIResponse(EnumResponseCode.FileCheckPassed, String.Empty)
                End If
                'ahora si no podia actualizar, recojo el archivo por si hubiera alguna actualizacion y miro si puedo
                If Not ReadedFromWS Then
                    _WsController.TryDownloadLicenseFile()
                    _LicenseFile = TryLoadAndDecryptLicenseFile()
                    ReadedFromWS = True
                    If _LicenseFile.ChekForUpdateVersion(ProductName, MayorVersion, IdProductMode) Then ' resulta que con el archivo que ya tengo puedo hacer update
                        Response = ResponseStore.CreateIResponse(EnumResponseCode.FileCheckPassed, String.Empty)
                        Return Response
                    End If
                End If
                'si ha descargado el archivo nuevamente y sigue sin encontrar ninguna licencia de actualización le negamos el acceso
                Return ResponseStore.CreateIResponse(EnumResponseCode.LoginFailed, String.Empty)
            Catch ex As IOException
                Return ResponseStore.CreateIResponse(EnumResponseCode.WriteToFileFailed, ex.Message)
            Catch ex As UnauthorizedAccessException
                Return ResponseStore.CreateIResponse(EnumResponseCode.UnathorizedAccessToDiskOperation, ex.Message)
            Catch ex As TimeoutException
                Return ResponseStore.CreateIResponse(EnumResponseCode.ConnectionToServerFail, ex.Message)
            Catch ex As Data.VersionNotFoundException
                Return ResponseStore.CreateIResponse(EnumResponseCode.VersionNotFound, ex.Message)
            Catch ex As Misc.Main.SerializationLicenseFileProblemException
                Return ResponseStore.CreateIResponse(EnumResponseCode.FileCheckFailIntegrity, ex.Message)
            Catch ex As Data.ObjectNotFoundException
                Return ResponseStore.CreateIResponse(EnumResponseCode.LoginFailed, String.Empty)

            End Try
        End Function

        Public Function GiveMeMyIdComputer() As IResponse Implements IXMLController.GiveMeMyIdComputer
            Dim response As IResponse = AgentIoC.Container.Resolve(Of IResponse)()
            Dim avalue As String = _InfoExtractor.IdUniqueComputer()
            response.Response = True
            response.Code = EnumResponseCode.FileCheckPassed
            response.ExpireDate = Nothing
            response.Message = avalue
            response.Reason = "GiveMeMyIdComputer"
            Return response
        End Function

        Public Function HaveIRight(ProductName As String, MayorVersion As Int32) As IResponse Implements IXMLController.HaveIRight
            LogModule.LogToFile("XML Controller -> HaveIRight( " & ProductName & ")")
            If Not ExistsLicenseFile() Then
                LogModule.LogToFile("XML Controller -> HaveIRight -> LicenseFileNotFound")
                Return ResponseStore.CreateIResponse(EnumResponseCode.FileCheckFailLicenseFileNotFound, String.Empty)
            End If

            _LicenseFile = TryLoadAndDecryptLicenseFile()

            'aqui tengo que comprobar si tengo licencia de actualizar, y actualizo mayor version, en el caso de que lo halla cambiao
            If Not _LicenseFile.CheckIdUnique(AgentConfig.Instance.IdUniqueComputer) Then 'aqui parece que el archivo actual no es para mi.
                LogModule.LogToFile("XML Controller -> HaveIRight -> El archivo de licencias es para otro PC")
                Return ResponseStore.CreateIResponse(EnumResponseCode.FileIsNoForMe, "This File is not for me")
            End If

            'tiene el file y es para mi, miro a ver si en el file tengo el producto con ese nombre
            Dim licencias = _LicenseFile.DataNodes.Where(Function(n) n.ProgramName.ToUpper.Trim = ProductName.ToUpper.Trim AndAlso
                                                               n.MayorVersion = MayorVersion AndAlso
                                                               If(Not n.CaducityDate Is Nothing, n.CaducityDate > Date.Now, True)
                                                              )

            If licencias.Count = 0 Then
                LogModule.LogToFile("XML Controller -> HaveIRight -> No Tiene Permiso")
                Return ResponseStore.CreateIResponse(EnumResponseCode.FileCheckFailAccessDeniedForAIdUnique, "Not Rights for executing " & ProductName)
            End If

            'ya tengo la lista resultante de las licencias que me sirven para este IdUnique y el producto con el mayor number de mayor Version
            'pues podria ver si tengo modo y extraerme la CaducityDate
            'rellenamos informacion para retornar

            Dim responseGranted As IResponse = AgentIoC.Container.Resolve(Of IResponse)()

            responseGranted.Code = EnumResponseCode.FileCheckPassed
            responseGranted.Response = True
            responseGranted.Reason = "At least 1 License found"

            Dim WinnerRecord = licencias.OrderByDescending(Function(f) f.ProductMode).First
            Dim CaducityDate As Date = If(WinnerRecord.CaducityDate Is Nothing, DateTime.MaxValue, licencias.Max(Function(f) f.CaducityDate).Value)

            responseGranted.AdditionalData() = ""
            responseGranted.ExpireDate = CaducityDate.ToString
            responseGranted.LicenseType = ResponseStore.TransformStringToLicenseTypeEnum(WinnerRecord.LicenseTypeName)

            responseGranted.ProductMode = ResponseStore.TransformStringToProductMode(WinnerRecord.ProductMode)

            Dim Msg As String = "The machine has rights for running " & ProductName & Environment.NewLine
            responseGranted.Message = Msg.ToString

            LogModule.LogToFile("XML Controller -> HaveIRight -> Granted")
            Return responseGranted

        End Function

        Private Function RetrieveUnthrustedClientData() As POCOUntrustedclients
            Dim unthrustedClientData As POCOUntrustedclients = Nothing
            Dim frmU As New frmUntrustedClientData

            If Not (frmU.ShowDialog = DialogResult.OK) Then
                Return Nothing
            End If

            unthrustedClientData = frmU.CurrentItem
            frmU.Dispose()

            Return unthrustedClientData

        End Function

        'peque funcion para comprobar que existe el fichero de licencias
        Private Function ExistsLicenseFile() As Boolean


            For Each ActualLicenseFilePath As String In AgentConfig.Instance.LicenseFileDestinationPathList
                If File.Exists(ActualLicenseFilePath) Then Return True
            Next

            Return False
        End Function

        Friend Function TryLoadAndDecryptLicenseFile() As ILicenseFile Implements IXMLController.TryLoadLicenseFile
            'peque funcion para leer, desencriptar y deserializar el archivo de licencia
            'se carga cada archivo de licencias encontrado y nos quedamos con el de fecha de creación mayor
            Dim licenseFiles As New List(Of ILicenseFile)
            For Each ActualLicenseFilePath As String In AgentConfig.Instance.LicenseFileDestinationPathList
                If File.Exists(ActualLicenseFilePath) Then
                    Dim auxFile = TryLoadAndDecryptLicenseFileByPath(ActualLicenseFilePath)
                    If Not IsNothing(auxFile) Then licenseFiles.Add(auxFile)
                End If
            Next
            If licenseFiles.Count = 0 Then Throw New Exception("No se pudo cargar ningún archivo de licencias")

            Dim MaxCreationDate = licenseFiles.Max(Function(f) f.RootNode.CreationFileDate)

            Dim LicenseFileWinner = licenseFiles.Where(Function(f) f.RootNode.CreationFileDate = MaxCreationDate).First

            Return LicenseFileWinner

        End Function

        Private Function TryLoadAndDecryptLicenseFileByPath(path As String) As ILicenseFile
            Try
                Dim Result = Misc.Main.MiscIoC.Container.Resolve(Of ILicenseFile)


                'obtenemos la clave
                Dim HashValue As New Misc.Main.HashCalculator
                Dim utf8 As UTF8Encoding = New UTF8Encoding()
                Dim bConstant As Byte() = New Byte() {8, 7, 6, 5, 4, 3, 2, 1}
                Dim bComplete As Byte() = utf8.GetBytes(HashValue.getMD5Hash("LICENSE_MASTER_PASSPHRASE").Substring(0, 24))

                'leemos
                Dim Buffer As Byte() = LoadByteArrayfromFile(path)

                'calculamos cual es la longitud de la clave que esta encriptada
                Dim bCryptedKey(31) As Byte
                System.Buffer.BlockCopy(Buffer, Buffer.Length - 32, bCryptedKey, 0, 32)

                'Obtenemos la clave (no olvidar que esta encriptada con la clave maestra encriptada)
                Dim _Key As TripleDes
                _Key = New TripleDes(bComplete, bConstant)
                Dim bKey As Byte() = _Key.Decrypt(bCryptedKey)

                'ya tenemos la clave libre, pasamos a leer y desencriptar el file 
                Dim bCryptedFile(Buffer.Length - 32 - 1) As Byte
                System.Buffer.BlockCopy(Buffer, 0, bCryptedFile, 0, Buffer.Length - 32)

                Dim _Data As New TripleDes(bKey, bConstant)
                Dim bData As Byte() = _Data.Decrypt(bCryptedFile)

                'ya tenemos el Xml del file, ahora queda ver como leerlo y cargarlo, como objeto LicenseFile o lo que sea
                'miramos si el archivo esta en el disco
                'en caso de que este lo desencriptamos y cargamos el objeto
                Dim serializer As ISerializer = Misc.Main.MiscIoC.Container.Resolve(Of ISerializer)
                Result = serializer.XMLDeSerializeFromBytes(Of LicenseFile)(bData)

                Return Result
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        Private Function LoadByteArrayfromFile(ByVal Path As String) As Byte()
            Dim fi As New System.IO.FileInfo(Path)
            Dim numBytes As Long = fi.Length
            Dim fStream As New FileStream(Path, FileMode.Open, FileAccess.Read)
            Dim br As New BinaryReader(fStream)
            Dim data() As Byte = br.ReadBytes(numBytes)
            br.Close()
            fStream.Close()
            Return data
        End Function

        Private Function CanIAlreadyRun(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer) As LicenseCheckExecuteVersionInfo
            ' una pequeña función para encapsular si ya se puede ejecutar con licencias
            Dim ReadedFromWS As Boolean = False
            If ExistsLicenseFile() Then
                _LicenseFile = TryLoadAndDecryptLicenseFile()

                Dim licenseCheckExecuteVersionInfo As LicenseCheckExecuteVersionInfo = _LicenseFile.CheckForExecuteVersion(ProductName, MayorVersion, ModeId)
                If Not IsNothing(licenseCheckExecuteVersionInfo) Then
                    Return licenseCheckExecuteVersionInfo
                End If
                If _WsController.TryDownloadLicenseFile Then
                    _LicenseFile = TryLoadAndDecryptLicenseFile()
                    licenseCheckExecuteVersionInfo = _LicenseFile.CheckForExecuteVersion(ProductName, MayorVersion, ModeId)
                    If Not IsNothing(licenseCheckExecuteVersionInfo) Then
                        Return licenseCheckExecuteVersionInfo
                    End If
                End If
            Else
                If _WsController.TryDownloadLicenseFile Then
                    _LicenseFile = TryLoadAndDecryptLicenseFile()

                    Dim licenseCheckExecuteVersionInfo As LicenseCheckExecuteVersionInfo = _LicenseFile.CheckForExecuteVersion(ProductName, MayorVersion, ModeId)
                    If Not IsNothing(licenseCheckExecuteVersionInfo) Then
                        Return licenseCheckExecuteVersionInfo
                    End If
                End If
            End If
            Return Nothing
        End Function

        Private Function MakeRequestUsernameAndPassword(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer, UserName As String, Password As String) As POCOResponseToRequest
            LogModule.LogToFile("XML Controller -> MakeRequestUsernameAndPassword -> Se procede a hacer una petición")

            Dim request = New RequestFromAgentInformation() With {.AuthKey = Nothing,
                                                        .ClientPassword = Password,
                                                        .ClientUsername = UserName,
                                                        .ComputerName = AgentConfig.Instance.ComputerName,
                                                        .ComputerUserName = AgentConfig.Instance.ComputerCurrentUserName,
                                                        .DistributorPassword = String.Empty,
                                                        .DistributorUsername = String.Empty,
                                                        .IHaveAnAuthKey = False,
                                                        .IdAgent = Integer.Parse(AgentConfig.Instance.IDAgent),
                                                        .IdLicenseType = 0, ' esto lo desconozco
                                                        .IdMode = ModeId,
                                                        .IdUniqueComputer = AgentConfig.Instance.IdUniqueComputer,
                                                        .IdVersion = VersionId,
                                                        .ImAClient = True,
                                                        .ImADistributor = False,
                                                        .TheLicenseIsForADistributor = False,
                                                        .AllowDemo = True
                                                        }
            Dim response As POCOResponseToRequest = _WsController.MakeAnAutomaticRequest(request, Nothing)
            Return response
        End Function

        Private Function IsDemo(licenseCheckExecuteVersionInfo As LicenseCheckExecuteVersionInfo) As Boolean
            If licenseCheckExecuteVersionInfo Is Nothing Then
                Return False
            Else
                Return licenseCheckExecuteVersionInfo.LicenseType.StartsWith("Demo ")
            End If
        End Function


        Private Function ExistsIdHFile() As Boolean
            For Each ActualLicenseFilePath As String In AgentConfig.Instance.IDUniqueHistoryPathList
                If File.Exists(ActualLicenseFilePath) Then Return True
            Next
            Return False
        End Function

        Private Function CheckIdUniqueChangeWithIdH() As IResponse

            'Retorna NULO si se ha encontrado un IdH compatible
            'Si retorna algo, es que no hay archivo IdH compatibles con el equipo

            'NO COMPATIBLES
            'Hay que acabar el proceso informando al usuario que debe actualizar su archivo de licencias
            'en la web, no se permitirá pasar de este punto de la validación.

            'NO haber archivo Client significa que no tenemos los datos de Autentificación del usuario. LM deniega

            'Preguntamos si existe el archivo IdH, fundamental para buscar usuarios consistentes. RARO que no esté
            If Not ExistsIdHFile() Then
                LogModule.LogToFile(" XML Controller -> CheckIdUniqueChangeWithIdH -> El archivo IdH no existe. NO se puede comprobar la compatibilidad")
                Return ResponseStore.CreateIResponse(EnumResponseCode.FileIsNoForMe, "This File is not for me and IdH file doesn't exists")
            End If

            'Recuperamos la info del archivo, si el archivo IdH no contiene datos retornamos un mensaje LM deniega
            Dim IdHList = AgentConfig.Instance.GetIdUniqueHistoriy
            If IdHList Is Nothing Then
                LogModule.LogToFile(" XML Controller -> CheckIdUniqueChangeWithIdH -> El archivo IdH existe pero no contiene información")
                Return ResponseStore.CreateIResponse(EnumResponseCode.FileIsNoForMe, "This File is not for me and IdH file doesn't contains info")
            End If

            'Compatibilidad muy bien, preguntamos sobre el usuario ya que al cambiar el IdUnique solo lo puede hacer él.
            'Tenemos un archivo Client, si no está tambien denegamos.
            Dim ClientData = AgentConfig.Instance.GetClientData
            If ClientData Is Nothing Then
                LogModule.LogToFile(" XML Controller -> CheckIdUniqueChangeWithIdH -> El archivo IdH no existe y hay registros compatibles, pero no existe el archivo Client")
                Return ResponseStore.CreateIResponse(EnumResponseCode.FileIsNoForMe, "This File is not for me and it doesn't exists cliente data for autentication")
            End If

            ' Si se puede sacar el listado de IdHBase vamos a buscar coincidencias en usuarios compatibles
            ' Comprobamos si tenemos aIdUnique actual en el archivo histórico y retornamos el Id que lo ha generado

            ' buscamos como se a generado de forma DESC, por la fecha de creación
            IdHList = (From i In IdHList Order By i.CreationDate.Value Descending).ToList 'De más reciente a más antigua
            Dim currentIdUniqHistory As String = AgentConfig.Instance.IdUniqueComputer
            Dim jodido As ISysInfoExtractor = Misc.Main.MiscIoC.Container.Resolve(Of ISysInfoExtractor)

            'Buscamos si hay una coincidencia en el archivo histórico con el IdUnique actual del equipo
            For Each idh In IdHList
                Dim aIdUnique As String = jodido.IdUniqueComputer(AgentConfig.Instance.ParametersCreationIdUniqueComputer("InstallationDate"))
                If aIdUnique = currentIdUniqHistory Then
                    'Ha coindicido el IdHist / IdUnique actual con el que genera LM, procedemos a actualizar la info
                    'de IdUnique en el archivo de licencias

                    Dim newIdUnique As String = jodido.IdUniqueComputer(idh.CreationParameters("InstallationDate"))
                    LogModule.LogToFile(" XML Controller -> CheckIdUniqueChangeWithIdH -> Encontrado ID compatible. Cambiando el ID del equipo en el sistema de licencias")
                    _WsController.ComputerChangeIdUnique(newIdUnique, currentIdUniqHistory, ClientData.UserName, ClientData.Password)
                    LogModule.LogToFile(" XML Controller -> CheckIdUniqueChangeWithIdH -> ID cambiada")

                    ' tenemos el IdUnique OK así que obtenemos las licencias con las que manejar el equipo
                    ' probamos a recuperar las licencias de LM

                    If _WsController.TryDownloadLicenseFile Then
                        ' aqui ha señalado el archivo de licencias
                        LogModule.LogToFile(" XML Controller -> CheckIdUniqueChangeWithIdH -> Nuevo archivo de licencia descargado")
                    Else
                        LogModule.LogToFile(" XML Controller -> CheckIdUniqueChangeWithIdH -> No se ha podido descargar el nuevo archivo de licencia")
                    End If
                    Return Nothing
                End If
            Next

            LogModule.LogToFile(" XML Controller -> CheckIdUniqueChangeWithIdH -> No se ha encontrado ninguna entrada compatible en el archivo IdH")
            Return ResponseStore.CreateIResponse(EnumResponseCode.FileIsNoForMe, "This File is not for me and IdH file doesn't contains info with data OK")
        End Function


    End Class

End Namespace
