Option Compare Text
Imports Microsoft.Win32
Imports System.IO
Imports System.Security.Cryptography
Imports Lorvivex.Actualizar.LibreriaBase

''' <summary>
''' Silently installs the full .NET 4 package while the registry shows it missing. It retries every
''' IntervalInMinutes until the registry confirms the install.
''' </summary>
Public Class NET4Task
    Inherits LorvivexTaskBase

    Private Const cteExeName As String = "dotNetFx40_Full_x86_x64.exe"
    Private Const downloadUrl As String = "http://download.microsoft.com/download/9/5/A/95A9616B-7A37-4AF6-BC36-D6EA96C8DAAE/dotNetFx40_Full_x86_x64.exe"
    Private Const expectedSha1 As String = "58da3d74db353aad03588cbb5cea8234166d8b99"

    Private _hash As New ClsHash

    Public Sub New()
        MyBase.New
        ' Runs on the first scheduler pass instead of waiting one interval.
        _executeOnFirstRun = True
    End Sub

    Protected Overrides Sub DoRealWork()
        Try
            ' Si está en ejecución el instalador de .NET 4, esperamos a que termine
            Dim proGst As Process = (From p As Process In
                                     Process.GetProcessesByName(cteExeName.Substring(0, cteExeName.Length - 4))).FirstOrDefault
            If proGst IsNot Nothing Then
                RaiseShowMessageEvent(Me, "La instalación de .NET 4 está en curso. . Esperando a que termine ... ")
                proGst.WaitForExit()
                proGst.Close()
            End If

            ' ¿Está ya instalado?
            RaiseShowMessageEvent(Me, "Verificando si .NET 4 está instalado")
            If DotNet4Installed() Then
                ' Si está instalado acabamos
                Me.Enabled = False
                RaiseShowMessageEvent(Me, ".NET 4 instalado. Desactivando tarea")
                ' Setting the field rather than the property clears the schedule without raising a
                ' ShowMessage notice.
                Me._nextExecutionTime = Nothing
                Exit Sub
            End If

            ' Miramos si existe el instalador; si no existe lo descargamos si la tarea está activa
            Dim strInstallerPath = LocateOrDownloadInstaller()
            ' No installer was found and the download failed, so try again one interval from now.
            If String.IsNullOrEmpty(strInstallerPath) Then
                ' Aplazamos
                NextExecutionTime = DateAndTime.Now.AddMinutes(IntervalInMinutes)
                Exit Sub
            End If

            ' Instalamos
            If Install(strInstallerPath) Then
                ' Marcamos la tarea como ejecutada y acabamos
                Enabled = False
                RaiseShowMessageEvent(Me, ".NET 4 instalado. Desactivando tarea")
                Exit Sub
            End If
        Catch ex As Exception
            ' Any exception falls through to the retry scheduling below.
            RaiseShowMessageEvent(Me, ex.Message)
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
        End Try

        ' Si hemos llegado hasta aquí No hemos conseguido instalar .NET 4
        ' aplazamos y la tarea sigue activa
        NextExecutionTime = DateAndTime.Now.AddMinutes(IntervalInMinutes)
    End Sub

    ''' <summary>
    ''' Counts as installed only when the v4 Full key exists and its Install value is 1. A missing
    ''' key or missing value means not installed.
    ''' </summary>
    Private Function DotNet4Installed() As Boolean
        ' Nos leemos el valor de Install como indica la documentación
        ' de Microsoft
        Using rkDotNet = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full", False)
            If rkDotNet Is Nothing Then
                Return False
            End If
            Dim vlrInstall = rkDotNet.GetValue("Install")
            If vlrInstall Is Nothing Then
                Return False
            End If
            If CInt(vlrInstall) <> 1 Then
                Return False
            End If
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Search order: the startup folder; then the install root and the additional-files folder,
    ''' only when the root is set and exists; then the local download folder; and only then a fresh
    ''' download. Returns an empty string when everything fails.
    ''' </summary>
    Public Function LocateOrDownloadInstaller() As String
        ' Este es el nombre del programa de instalación para .NET 4 
        Dim strInstallerPath As String

        ' Posible instalación manualmente por el usuario en la carpeta
        ' del programa
        strInstallerPath = IO.Path.Combine(Application.StartupPath, cteExeName)
        If File.Exists(strInstallerPath) Then
            RaiseShowMessageEvent(Me, "Instalador encontrado en " & strInstallerPath)
            Return strInstallerPath
        End If

        ' Si hay instalación en red, buscamos ahí
        Dim strInstActualizar = _confUtl.CarpetaRaizInstalar
        If Not String.IsNullOrEmpty(strInstActualizar) AndAlso
            Directory.Exists(strInstActualizar) Then
            strInstallerPath = IO.Path.Combine(strInstActualizar, cteExeName)
            If File.Exists(strInstallerPath) Then
                RaiseShowMessageEvent(Me, "Instalador encontrado en " & strInstallerPath)
                Return strInstallerPath
            End If
            ' Aqui en pends está lo subido en red de carpeta pends
            strInstallerPath = IO.Path.Combine(_confUtl.CarpetaArchivosAdicionales, cteExeName)
            If File.Exists(strInstallerPath) Then
                RaiseShowMessageEvent(Me, "Instalador encontrado en " & strInstallerPath)
                Return strInstallerPath
            End If
        End If

        ' Directorio local de descargas
        Dim dirDownloadDir = IO.Path.Combine(LibreriaBaseMain.MainDownloadDirectory, "NET4")
        If Not Directory.Exists(dirDownloadDir) Then
            Directory.CreateDirectory(dirDownloadDir)
        End If

        ' Instalador en directorio local de descargas
        strInstallerPath = IO.Path.Combine(dirDownloadDir, cteExeName)
        ' A copy in the download folder is reused only if its SHA-1 matches expectedSha1.
        ' Otherwise a new download overwrites it.
        If File.Exists(strInstallerPath) AndAlso
            _hash.ComputeSha1(strInstallerPath).ToLower = expectedSha1 Then
            ' ¿No ha sido descargado otro previamente y coincide el hash?
            RaiseShowMessageEvent(Me, "Instalador encontrado en " & strInstallerPath)
            Return strInstallerPath
        End If

        ' No me queda más remedio que descargarlo de microsoft
        If DownloadInstaller(strInstallerPath) Then
            RaiseShowMessageEvent(Me, "Instalador descargado en " & strInstallerPath)
            Return strInstallerPath
        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' Downloads to the temp folder first, then copies to installerPath. Returns True only when the
    ''' temp file has the expected SHA-1.
    ''' </summary>
    Public Function DownloadInstaller(ByVal installerPath As String) As Boolean
        RaiseShowMessageEvent(Me, "Descargando instalador de .NET 4 ...")
        Try
            Dim strInstallerTemp = IO.Path.Combine(IO.Path.GetTempPath, cteExeName)
            ' A temp copy with the right hash is reused. One with a wrong hash is deleted, because
            ' DownloadFile below is told not to overwrite.
            If File.Exists(strInstallerTemp) Then
                If _hash.ComputeSha1(strInstallerTemp).ToLower = expectedSha1 Then
                    ' Ya existe en el temporal, sólo copiamos
                    If strInstallerTemp.ToLower <> installerPath.ToLower Then
                        File.Copy(strInstallerTemp, installerPath, True)
                    End If
                    Return True
                Else
                    File.Delete(strInstallerTemp)
                End If
            End If
            ' Arguments: no credentials, no progress UI, the default 100 second connection timeout, and
            ' overwrite off.
            My.Computer.Network.DownloadFile(downloadUrl, strInstallerTemp, String.Empty, String.Empty, False, 100000, False)
            If Not File.Exists(strInstallerTemp) Then
                Return False
            End If
            If _hash.ComputeSha1(strInstallerTemp).ToLower <> expectedSha1 Then
                Return False
            End If
            If strInstallerTemp.ToLower <> installerPath.ToLower Then
                File.Copy(strInstallerTemp, installerPath, True)
            End If
            Return True
        Catch ex As Exception
            RaiseShowMessageEvent(Me, ex.Message)
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
        End Try
        ' Any exception during download, hashing or copying gives False.
        Return False
    End Function
    ''' <summary>
    ''' Runs the installer quietly with /q and a hidden window. Success is judged by the registry,
    ''' not by the exit code.
    ''' </summary>
    Public Function Install(ByVal installerPath As String) As Boolean
        Try
            RaiseShowMessageEvent(Me, "Lanzando instalador de .NET 4")
            RaiseShowMessageEvent(Me, installerPath)
            Dim proNet4 As Process = Process.Start(New ProcessStartInfo With {
                .FileName = installerPath,
                .Arguments = "/q",
                .WindowStyle = ProcessWindowStyle.Hidden})
            ' Polls every 500 milliseconds until the installer process has exited.
            Do
                proNet4.WaitForExit(500)
            Loop Until proNet4.HasExited
            proNet4.Close()
        Catch ex As Exception
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
        End Try

        ' Also reached after an exception, so a failed launch still reports the current registry
        ' state.
        Return DotNet4Installed()
    End Function
End Class
