Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Base of every product module. A product is installed when its Inno Setup Uninstall key
''' (UninstallKey) exists under HKLM, and its version is that key's DisplayVersion. A check
''' compares it with the update list's entry for ProductID and Branch; a download goes to
''' PathDirectorioServidor (shared with the other computers) or else to MainDownloadDirectory, and
''' is kept only when its SHA1 matches the list. The started-install flag is kept between runs in
''' MainDataDirectory\QuameTraEstado.ini, one section per product.
''' </summary>
Public MustInherit Class LibreriaBaseMain
    Implements IActualizarLibLorvivex

    Private Const UninstallPath As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\"
    Private Const UninstallPathWow As String = "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\"

    Protected _confUtl As New ClsConfigUtl
    Protected _hashUtl As New ClsHash
    Protected _versionComparer As New ClsVersionString

    Private _accionSiNoInstalado As AccionSiNoInstaladoEnum = AccionSiNoInstaladoEnum.NoHacerNada
    Private _mostrarDisponible As Boolean = False
    Private _hayActualizaciones As Boolean = False
    Private _pathActualizacion As String = String.Empty
    Private _versionLocal As String = String.Empty
    Private _versionDisponible As String = String.Empty

    ''' <summary>
    ''' isxdl.dll (Inno Setup's download dialog) is Windows-only and not shipped: every download
    ''' goes through ClsFtp, whatever this says.
    ''' </summary>
    Protected Property UseIsxdl As Boolean = True

#Region "Shared"
    ''' <summary>
    ''' Update list address. A proxy setting (http_proxy) can point its host at another server.
    ''' </summary>
    Public Shared ReadOnly Property MainUrl As String = "http://updates.lorvivex.example/lorvivex-updates.xml"

    Public Shared ReadOnly Property ArchivosAdicionalesUrl As String = "http://updates.lorvivex.example/archivos-adicionales.xml"

    ''' <summary>
    ''' Common application data folder\Lorvivex\QuameTra, created on first use.
    ''' </summary>
    Public Shared ReadOnly Property MainDataDirectory As String
        Get
            Dim dir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvivex", "QuameTra")
            Directory.CreateDirectory(dir)
            Return dir
        End Get
    End Property

    Public Shared ReadOnly Property MainDownloadDirectory As String
        Get
            Dim dir As String = Path.Combine(MainDataDirectory, "Descargas")
            Directory.CreateDirectory(dir)
            Return dir
        End Get
    End Property

    ''' <summary>
    ''' Windows' MachineGuid (HKLM\SOFTWARE\Microsoft\Cryptography), "" where there is none.
    ''' </summary>
    Public Shared Function GetMachineGUID() As String
        Using key = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Cryptography")
            If key Is Nothing Then Return String.Empty
            Return CStr(key.GetValue("MachineGuid", String.Empty))
        End Using
    End Function
#End Region

#Region "Product"
    Public MustOverride ReadOnly Property ProductID As String Implements IActualizarLibLorvivex.ProductID
    Public MustOverride ReadOnly Property Branch As String Implements IActualizarLibLorvivex.Branch
    Public MustOverride ReadOnly Property ProductFriendlyName As String Implements IActualizarLibLorvivex.ProductFriendlyName
    Public MustOverride ReadOnly Property UninstallKey As String
    Public MustOverride ReadOnly Property Requerido As Boolean Implements IActualizarLibLorvivex.Requerido
    Public MustOverride ReadOnly Property SoloDescargar As Boolean Implements IActualizarLibLorvivex.SoloDescargar

    ''' <summary>
    ''' Folder on the server where the product's setup is shared; "" downloads to
    ''' MainDownloadDirectory\ProductID.
    ''' </summary>
    Default Public MustOverride ReadOnly Property PathDirectorioServidor(updInfo As UpdateInfo) As String

    Public Overridable ReadOnly Property InstalledBranch As String Implements IActualizarLibLorvivex.InstalledBranch
        Get
            Return GetBranch_of_local_version()
        End Get
    End Property

    Public Overridable ReadOnly Property MustUninstalltoDowngrade As Boolean Implements IActualizarLibLorvivex.MustUninstalltoDowngrade
        Get
            Return False
        End Get
    End Property

    Public Overridable Property AccionSiNoInstalado As AccionSiNoInstaladoEnum Implements IActualizarLibLorvivex.AccionSiNoInstalado
        Get
            Return _accionSiNoInstalado
        End Get
        Set(value As AccionSiNoInstaladoEnum)
            _accionSiNoInstalado = value
        End Set
    End Property

    Public Overridable Property MostrarDisponible As Boolean Implements IActualizarLibLorvivex.MostrarDisponible
        Get
            Return _mostrarDisponible
        End Get
        Set(value As Boolean)
            _mostrarDisponible = value
        End Set
    End Property

    Public Overridable Property HayActualizaciones As Boolean Implements IActualizarLibLorvivex.HayActualizaciones
        Get
            Return _hayActualizaciones
        End Get
        Set(value As Boolean)
            _hayActualizaciones = value
        End Set
    End Property

    ''' <summary>
    ''' Where the last check placed the setup file.
    ''' </summary>
    Public Overridable Property PathActualizacion As String Implements IActualizarLibLorvivex.PathActualizacion
        Get
            Return _pathActualizacion
        End Get
        Set(value As String)
            _pathActualizacion = value
        End Set
    End Property

    ''' <summary>
    ''' Installed version at the last check.
    ''' </summary>
    Public Overridable ReadOnly Property VersionLocal As String Implements IActualizarLibLorvivex.VersionLocal
        Get
            Return _versionLocal
        End Get
    End Property

    ''' <summary>
    ''' The update list's version at the last check.
    ''' </summary>
    Public Overridable ReadOnly Property VersionDisponible As String Implements IActualizarLibLorvivex.VersionDisponible
        Get
            Return _versionDisponible
        End Get
    End Property

    Public Overridable ReadOnly Property VersionRemota As String
        Get
            Return _versionDisponible
        End Get
    End Property

    ''' <summary>
    ''' The version whose setup is already in place, or "".
    ''' </summary>
    Public Overridable ReadOnly Property VersionServidor As String
        Get
            Return If(ActualizacionDescargada, _versionDisponible, String.Empty)
        End Get
    End Property

    Public Overridable ReadOnly Property ActualizacionDescargada As Boolean Implements IActualizarLibLorvivex.ActualizacionDescargada
        Get
            Return Not String.IsNullOrEmpty(_pathActualizacion) AndAlso File.Exists(_pathActualizacion)
        End Get
    End Property

    ''' <summary>
    ''' True once the installer of strVersion has been started, until set False or LimpiarEstado.
    ''' </summary>
    Public Overridable Property ActualizacionIniciada(strVersion As String) As Boolean Implements IActualizarLibLorvivex.ActualizacionIniciada
        Get
            Dim iniciada As String = Estado.ReadEntry(ProductID, "actualizacion-iniciada", String.Empty)
            Return iniciada <> String.Empty AndAlso String.Compare(iniciada, strVersion, True) = 0
        End Get
        Set(value As Boolean)
            If value Then
                Estado.WriteEntry(ProductID, "actualizacion-iniciada", strVersion)
            Else
                Estado.DeleteKey(ProductID, "actualizacion-iniciada")
            End If
        End Set
    End Property

    Private ReadOnly Property Estado As ClsIni
        Get
            Return New ClsIni(Path.Combine(MainDataDirectory, "QuameTraEstado.ini"))
        End Get
    End Property
#End Region

#Region "Installed product"
    Private Function GetUninstallRegistryKey() As RegistryKey
        If String.IsNullOrEmpty(UninstallKey) Then Return Nothing
        Dim key = Registry.LocalMachine.OpenSubKey(UninstallPath & UninstallKey)
        If key Is Nothing Then key = Registry.LocalMachine.OpenSubKey(UninstallPathWow & UninstallKey)
        Return key
    End Function

    Private Function GetUninstallValue(name As String) As String
        Using key = GetUninstallRegistryKey()
            If key Is Nothing Then Return String.Empty
            Return CStr(key.GetValue(name, String.Empty))
        End Using
    End Function

    Public Overridable Function EstaInstalado() As Boolean Implements IActualizarLibLorvivex.EstaInstalado
        Using key = GetUninstallRegistryKey()
            Return key IsNot Nothing
        End Using
    End Function

    Public Overridable Function GetVersionInstalada() As String Implements IActualizarLibLorvivex.GetVersionInstalada
        Return GetUninstallValue("DisplayVersion")
    End Function

    Public Overridable Function GetPathInstalacion() As String Implements IActualizarLibLorvivex.GetPathInstalacion
        Return GetUninstallValue("InstallLocation")
    End Function

    ''' <summary>
    ''' By default the installed copy is taken to be on the product's current branch.
    ''' </summary>
    Protected Overridable Function GetBranch_of_local_version() As String
        Return Branch
    End Function
#End Region

#Region "Check, download, install"
    Public Overridable Overloads Function ComprobarActualizaciones(ByRef strMensajeError As String) As Boolean Implements IActualizarLibLorvivex.ComprobarActualizaciones
        Return ComprobarActualizaciones(New UpdatesInfo().FindProduct(ProductID, Branch), strMensajeError)
    End Function

    ''' <summary>
    ''' False only when the product is not in the list. An installed product has updates when its
    ''' version differs from the list's; one not installed, when its action is to install it.
    ''' </summary>
    Public Overridable Overloads Function ComprobarActualizaciones(updInfo As UpdateInfo, ByRef strMensajeError As String) As Boolean Implements IActualizarLibLorvivex.ComprobarActualizaciones
        If updInfo Is Nothing Then
            strMensajeError = "El producto " & ProductID & " (" & Branch & ") no está en la lista de actualizaciones"
            Return False
        End If
        _versionLocal = GetVersionInstalada()
        _versionDisponible = updInfo.Version
        If EstaInstalado() Then
            HayActualizaciones = _versionComparer.Comparar(_versionLocal, _versionDisponible) <> CompararEnum.Igual
        Else
            HayActualizaciones = (AccionSiNoInstalado = AccionSiNoInstaladoEnum.Instalar)
        End If
        Dim dir As String = Me(updInfo)
        If String.IsNullOrEmpty(dir) Then dir = Path.Combine(MainDownloadDirectory, ProductID)
        PathActualizacion = Path.Combine(dir, Path.GetFileName(New Uri(updInfo.SetupUrl, UriKind.RelativeOrAbsolute).ToString.Split("/"c).Last))
        Return True
    End Function

    ''' <summary>
    ''' An installed copy on another branch than the list's must move to it: that is an update.
    ''' </summary>
    Public Overridable Sub DoBranchCheck()
        If EstaInstalado() AndAlso String.Compare(If(InstalledBranch, ""), If(Branch, ""), True) <> 0 Then
            HayActualizaciones = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps a setup already in place whose hash matches. Otherwise, under a lock file beside the
    ''' setup (held: EnCursoEnOtroEquipo), downloads it to a temporary file and moves it in place
    ''' only if its SHA1 is the list's.
    ''' </summary>
    Public Overridable Function DescargarActualizaciones(updInfo As UpdateInfo, ByRef strMensajeError As String, ByRef strMensaje As String) As ResultDescargarEnum Implements IActualizarLibLorvivex.DescargarActualizaciones
        If updInfo Is Nothing OrElse String.IsNullOrEmpty(PathActualizacion) Then
            strMensajeError = "No se han comprobado las actualizaciones de " & ProductID
            Return ResultDescargarEnum.Error
        End If
        Try
            Dim destino As String = PathActualizacion
            If File.Exists(destino) AndAlso _hashUtl.VerififyFileSha1(destino, updInfo.Hash) Then
                strMensaje = "Descargado"
                Return ResultDescargarEnum.Descargado
            End If
            Directory.CreateDirectory(Path.GetDirectoryName(destino))
            Using bloqueo As New FileLock(destino & ".lock")
                bloqueo.TryGetLock()
                If Not bloqueo.LockAdquired Then
                    strMensaje = "Descarga en curso en otro equipo"
                    Return ResultDescargarEnum.EnCursoEnOtroEquipo
                End If
                Dim temporal As String = Path.GetTempFileName()
                Try
                    If Not DescargarLocal(updInfo, temporal, strMensajeError) Then Return ResultDescargarEnum.Error
                    If Not _hashUtl.VerififyFileSha1(temporal, updInfo.Hash) Then
                        strMensajeError = "El archivo descargado " & updInfo.SetupUrl & " no coincide con su hash"
                        SimpleLog.Log(strMensajeError)
                        Return ResultDescargarEnum.Error
                    End If
                    File.Copy(temporal, destino, True)
                Finally
                    File.Delete(temporal)
                End Try
            End Using
            strMensaje = "Descargado"
            Return ResultDescargarEnum.Descargado
        Catch ex As Exception
            SimpleLog.Log(ex)
            strMensajeError = ex.Message
            Return ResultDescargarEnum.Error
        End Try
    End Function

    Protected Overridable Function DescargarLocal(updInfo As UpdateInfo, downloadedSetupPath As String, ByRef strMensajeError As String) As Boolean
        Return New ClsFtp().DownloadFromFtp(updInfo.SetupUrl, downloadedSetupPath, strMensajeError, "", "")
    End Function

    ''' <summary>
    ''' Runs the downloaded Inno Setup installer (/SILENT, or /VERYSILENT) after marking the version
    ''' as started; a downgrade of a product that must uninstall first runs its uninstaller before.
    ''' With NoRestart it waits and a non-zero exit code is an error; otherwise the installer
    ''' replaces the running updater, so it is only started.
    ''' </summary>
    Public Overridable Function Actualizar(restartCheckUpdates As RestartCheckUpdatesEnum, verySilent As Boolean, ByRef strMensajeError As String) As Boolean Implements IActualizarLibLorvivex.Actualizar
        Try
            If Not File.Exists(PathActualizacion) Then
                strMensajeError = "No se encuentra el instalador " & PathActualizacion
                Return False
            End If
            If MustUninstalltoDowngrade AndAlso EstaInstalado() AndAlso _versionComparer.MenorQue(_versionDisponible, _versionLocal) Then
                Dim desinstalador As String = GetUninstallValue("UninstallString").Trim(""""c)
                If desinstalador <> String.Empty Then Process.Start(desinstalador, "/VERYSILENT /SUPPRESSMSGBOXES /NORESTART").WaitForExit()
            End If
            Dim args As String = If(verySilent, "/VERYSILENT", "/SILENT") & " /SUPPRESSMSGBOXES /NORESTART " & GetInstallerAdditionalCommandLineArguments()
            ActualizacionIniciada(_versionDisponible) = True
            SimpleLog.Log("Ejecutando " & PathActualizacion & " " & args)
            Dim instalador = Process.Start(New ProcessStartInfo(PathActualizacion, args.Trim) With {.UseShellExecute = False})
            If restartCheckUpdates <> RestartCheckUpdatesEnum.NoRestart Then Return True
            instalador.WaitForExit()
            If instalador.ExitCode <> 0 Then
                strMensajeError = "El instalador de " & ProductFriendlyName & " ha terminado con el código " & instalador.ExitCode
                Return False
            End If
            Return True
        Catch ex As Exception
            SimpleLog.Log(ex)
            strMensajeError = ex.Message
            Return False
        End Try
    End Function

    Public Overridable Function GetInstallerAdditionalCommandLineArguments() As String
        Return String.Empty
    End Function

    Public Overridable Function CanInstallNow(ByRef mensaje As String) As Boolean Implements IActualizarLibLorvivex.CanInstallNow
        Return True
    End Function

    ''' <summary>
    ''' Forgets the started install and the last check.
    ''' </summary>
    Public Overridable Sub LimpiarEstado() Implements IActualizarLibLorvivex.LimpiarEstado
        Estado.DeleteSection(ProductID)
        HayActualizaciones = False
        PathActualizacion = String.Empty
    End Sub
#End Region

End Class
