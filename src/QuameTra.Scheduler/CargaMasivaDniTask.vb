Option Compare Text

Imports Lorvivex.Actualizar.LibreriaBase
Imports System.IO

Public Class CargaMasivaDniTask : Inherits LorvivexTaskBase

    Private ReadOnly _netUtl As Object 'ClsNetworkUtility
    Private ReadOnly _hashUtl As Object 'ClsHash

    Public Sub New()
        MyBase.New()
        _netUtl = New ClsNetworkUtility
        _hashUtl = New ClsHash
    End Sub

    Public Overrides Property IntervalInMinutes As Double
        Get
            Return MyBase.IntervalInMinutes
        End Get
        Set(value As Double)
            MyBase.IntervalInMinutes = value
        End Set
    End Property

    Public Overrides Function ShouldExecute() As Boolean
        'No se unifica mas la carga masiva DNI con Signo
        Return False
    End Function

    Protected Overrides Sub DoRealWork()
        Dim objPath As New ClsPath

        Me.NextExecutionTime = Now.AddMinutes(Me.IntervalInMinutes)

        'Copiar archivo del servidor a local
        'Si ha cambiado el sha1, copiar el archivo
        'Crear accesos directos al escritorio en la carpeta "Programas Lorvivex"

        Dim pszAdditionalFilesFolder = _netUtl.TransformToUnc(_confUtl.CarpetaArchivosAdicionales)
        If Not Directory.Exists(pszAdditionalFilesFolder) Then
            Log("El directorio de archivos adicionales no existe. Desactivando tarea: " & pszAdditionalFilesFolder)
            Me.Enabled = False
            Exit Sub
        End If

        Dim pszServerPath As String = Path.Combine(pszAdditionalFilesFolder, "CargaMasivaDNI.mdb")

        Dim pszLockFileName As String = Path.Combine(Path.GetDirectoryName(pszServerPath), Path.GetFileNameWithoutExtension(pszServerPath) & ".lock")
        'El archivo de bloqueo debería estar presente en el servidor cuando se esté restaurando una copia de las bases de datos.
        Using locker As New FileLock(pszLockFileName)
            locker.TryGetLock()

            If Not locker.LockAdquired Then
                Log("Archivo de bloqueo encontrado " & pszLockFileName)
                Me.NextExecutionTime = Now.AddSeconds(10)
                Log("Próxima ejecución " & Me.NextExecutionTime.ToString)
                Exit Sub
            End If

            If Not File.Exists(pszServerPath) Then
                Me.NextExecutionTime = Now.AddSeconds(10)
                Log("Archivo no encontrado en el servidor. Programando próxima ejecución en " & Me.NextExecutionTime.ToString)
                Exit Sub
            End If

            Dim pszLocalPath As String = Path.Combine(_confUtl.CarpetaGestion, "CargaMasivaDNI.mdb")
            Dim DestinationShortcutFolder = GetDestinationShortcutFolder()

            'Borrar todas las instancias antiguas
            BorrarMdbEnProgramasLorvivex("CargaMasivaDNI.mdb")

            Copiar2Local(pszServerPath, pszLocalPath, 10)
            CrearAccesoDirecto(DestinationShortcutFolder, "Carga masiva DNI.lnk", pszLocalPath, objPath.RutaMsAccessExe)

            'Ahora los archivos .doc
            For Each docName In {"Nexo Escan Identidad - SIGNO.doc", "Enlace Lorvivex - Carga masiva DNIs a SIGNO.doc"}
                pszServerPath = Path.Combine(pszAdditionalFilesFolder, docName)

                If Not File.Exists(pszServerPath) Then
                    Me.NextExecutionTime = Now.AddSeconds(10)
                Else
                    CrearAccesoDirecto(DestinationShortcutFolder, Path.GetFileNameWithoutExtension(pszServerPath) & ".lnk", pszServerPath, objPath.RutaWinWordExe)
                End If
            Next

            locker.RealeaseLock()
        End Using
    End Sub

    Private Sub Copiar2Local(serverFilePath As String, localFilePath As String, segundosesperaArchivoEnUso As Integer)
        Dim hashKeyName As String = Path.GetFileNameWithoutExtension(localFilePath) & "-hash"

        'Hay que revisar el sha1. Hay veces que se copian archivos manualmente en los directorios locales.
        'El problema es que en carga masiva dni lleva un archivo .ini que marca el sha1. Por tanto,
        'si se copia un archivo manualmente este archivo no marca cuando se cambia y se actualiza el archivo hay que ponerle el sha1
        'del archivo en el servidor.

        Dim serverSha1 As String = _hashUtl.ComputeSha1(serverFilePath)
        Dim bNeedUpdate As Boolean

        Log("SHA1 de " & serverFilePath & " = " & serverSha1)

        If Not File.Exists(localFilePath) Then
            Log("El archivo local no existe " & localFilePath)
            bNeedUpdate = True
        Else
            Dim localSha1 = _confUtl.ConfiguracionLocal.ReadString("DNI-SIGNO", hashKeyName, "")

            If String.IsNullOrWhiteSpace(localSha1) Then
                Try
                    localSha1 = _hashUtl.ComputeSha1(localFilePath)
                Catch ex As IOException
                    Log(ex)
                    Log(String.Format("Archivo en uso. Esperando {0} segundos para calcular el sha1", segundosesperaArchivoEnUso))
                    Me.NextExecutionTime = Now.AddSeconds(segundosesperaArchivoEnUso)
                    Exit Sub
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                    Log(ex)
                    Me.Enabled = False
                    Me.NextExecutionTime = Now.AddMinutes(Me.IntervalInMinutes)
                    Exit Sub
                End Try
            End If

            bNeedUpdate = localSha1 <> serverSha1
            If bNeedUpdate Then
                Log("EL SHA1 local NO coincide con el SHA1 del servidor: " & localSha1 & " != " & serverSha1)
            Else
                Log("EL SHA1 local SÍ coincide con el SHA1 del servidor: " & localSha1 & " == " & serverSha1)
            End If
        End If

        If bNeedUpdate Then
            Dim ldbFilePath = Path.Combine(Path.GetDirectoryName(localFilePath), Path.GetFileNameWithoutExtension(localFilePath) & ".ldb")
            Log("Verificando archivo " & ldbFilePath)

            If File.Exists(ldbFilePath) Then
                Try
                    File.Delete(ldbFilePath)
                    bNeedUpdate = True
                Catch ex As Exception
                    Log(String.Format("Archivo en uso. Esperando {0} segundos para reintentar", segundosesperaArchivoEnUso))
                    Me.NextExecutionTime = Now.AddSeconds(segundosesperaArchivoEnUso)
                    Exit Sub
                End Try
            End If

            Log("Copiando archivo " & serverFilePath & " => " & localFilePath)

            Try
                File.Copy(serverFilePath, localFilePath, True)

                Log("Archivo copiado. Registrando SHA1 en configuración local")
                _confUtl.ConfiguracionLocal.WriteString("DNI-SIGNO", hashKeyName, _hashUtl.ComputeSha1(localFilePath))
            Catch ex As Exception
                Log(ex)
                Me.NextExecutionTime = Now.AddSeconds(segundosesperaArchivoEnUso)
            End Try
        End If
    End Sub

    Private Sub CrearAccesoDirecto(desktopDirPath As String, shortcutName As String, documentFilePath As String, shortcutExePath As String)
        Try
            If Not File.Exists(documentFilePath) Then
                Exit Sub
            End If

            Log("Creando acceso directo")
            Dim shortCutFilePath As String = Path.Combine(desktopDirPath, shortcutName)

            'Si existe el acceso directo "Carga masiva DNI.lnk" eliminarlo para crearlo de nuevo
            If File.Exists(shortCutFilePath) Then
                File.Delete(shortCutFilePath)
            End If

            Dim objPath As New ClsPath

            With CreateObject("WScript.Shell")
                With .CreateShortcut(shortCutFilePath)
                    .TargetPath = shortcutExePath
                    .IconLocation = shortcutExePath & ",0"
                    .WorkingDirectory = Path.GetDirectoryName(documentFilePath)
                    .Arguments = """" & documentFilePath & """"
                    'Defines how the window is opened.
                    '  1: Activates and displays a window. If the window is minimized or maximized, the system restores it to its original size and position. An application should specify this flag when displaying the window for the first time.
                    '  3: Activates the window and displays it as a maximized window.
                    '  7: Displays the window as a minimized window. The active window remains active.
                    .WindowStyle = 3
                    .Save()
                End With
            End With
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Function GetDestinationShortcutFolder() As String
        Dim programasLorvivexDirPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "Programas Lorvivex")
        If Not Directory.Exists(programasLorvivexDirPath) Then
            Log("Directorio 'Programas Lorvivex' no encontrado " & programasLorvivexDirPath)
            programasLorvivexDirPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            Log("Usando " & programasLorvivexDirPath)
        End If

        Return programasLorvivexDirPath
    End Function

    Private Sub BorrarMdbEnProgramasLorvivex(strFileName As String)
        Dim rutasEscritorio = {Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "Programas Lorvivex"),
                               Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "Programas Lorvivex"),
                               Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDesktopDirectory), "Programas Lorvivex")}

        For Each spath In rutasEscritorio
            If Directory.Exists(spath) Then
                Dim filePath As String = Path.Combine(spath, strFileName)
                If File.Exists(filePath) Then
                    Log("Encontrada copia previa " & filePath & ". Borrando ...")
                    Try
                        File.Delete(filePath)
                        Log("Archvo " & filePath & " borrado")
                    Catch ex As Exception
                        Log(ex)
                    End Try
                End If
            End If
        Next
    End Sub

#Region "log override"
    Public Overrides Sub Log(ex As Exception)
        MyBase.Log(ex)
    End Sub

    Public Overrides Sub Log(value As String)
        MyBase.Log(value)
    End Sub
#End Region
End Class
