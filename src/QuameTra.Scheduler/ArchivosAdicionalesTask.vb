' Keeps a local folder of extra files in line with a remote XML manifest. A scheduled run checks
' that the configured folder exists, downloads the manifest over FTP to a temporary file and
' passes it on for processing. Processing parses each ARCHIVO entry into an ArchivoAdicional and
' drops any entry whose path resolves outside the folder. It then verifies SHA1 hashes and
' re-downloads mismatches in repeated passes until the list is empty. Each file is guarded by a
' sibling .lock file, and failures count toward a retry limit from the updater configuration.
Option Compare Text

Imports Lorvivex.Actualizar.LibreriaBase

Public Class ArchivosAdicionalesTask
    Inherits LorvivexTaskBase

    Public Sub New()


    End Sub

    ''' <summary>
    ''' To allow public access to DoRealWork, for debug purpose
    ''' </summary>
    Friend Sub DoRealWorkForDebug()
        Me.DoRealWork()
    End Sub

    Public Overrides Function ShouldExecute() As Boolean

        Return MyBase.ShouldExecute()

    End Function

    Protected Overrides Sub DoRealWork()

        Dim ftp As New Lorvivex.Actualizar.LibreriaBase.ClsFtp()
        Dim netUtl As New ClsNetworkUtility()

        ' A fresh GUID name keeps runs from overwriting each other's manifest copy in the shared
        ' temp folder.
        Dim destinationFile As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.Guid.NewGuid().ToString + ".xml")
        Dim message As String = String.Empty
        Dim filename As String = LibreriaBaseMain.ArchivosAdicionalesUrl


        'Nos aseguramos que existe el directorio de archivos adicionales
        Dim archivosAdicionalesDirPath = netUtl.TransformToUnc(_confUtl.CarpetaArchivosAdicionales)
        ' When the folder is missing the task disables itself and returns before NextExecutionTime
        ' is set, so it stops until something re-enables it.
        If Not IO.Directory.Exists(archivosAdicionalesDirPath) Then
            Log("El directorio de archivos adicionales no existe. Desactivando tarea: " & archivosAdicionalesDirPath)
            Me.Enabled = False
            Return
        End If

        'Descargar archivo XML
        Log("Intentando descargar archivo online " & filename & " a " & destinationFile)
        ' On failure the message variable holds the error text to log, and any partial temp file
        ' is removed before the task is rescheduled one interval later.
        If Not ftp.DownloadFromFtp(filename, destinationFile, message, "", "") Then
            Log(message)
            If System.IO.File.Exists(destinationFile) Then System.IO.File.Delete(destinationFile)
            MyBase.NextExecutionTime = Now.AddMinutes(Me.IntervalInMinutes)
            Return
        Else
            Log("Archivo descargado")
            Try
                DoRealWorkWithDownloadedXmLFile(destinationFile, archivosAdicionalesDirPath)
            Finally
                ' The temp manifest is deleted even if processing throws. In that case the
                ' exception skips the rescheduling below, leaving it to the caller.
                If System.IO.File.Exists(destinationFile) Then System.IO.File.Delete(destinationFile)
            End Try
        End If

        'Calcular proxima ejecucion
        MyBase.NextExecutionTime = Now.AddMinutes(Me.IntervalInMinutes)

    End Sub

    Public Sub DoRealWorkWithDownloadedXmLFile(xmlListFilePath As String, archivosAdicionalesDirPath As String)

        Dim updaterConf As New Lorvivex.Actualizar.LibreriaBase.QuameTraConfig()
        Dim hashUtl As New ClsHash

        'Obtenemos la lista de archivos adicionales
        Dim archivosAdicionales = Me.ObtenerListaArchivosAdicionales(xmlListFilePath, archivosAdicionalesDirPath)

        'While haya archivos adicionales cuya integridad no sea correcta que no hayamos intentado en exceso descargar
        While archivosAdicionales.Count <> 0

            Dim collisionsCount As Integer = 0
            Dim workHaveBeenMade As Integer = 0

            ' Iterates over a snapshot so entries can be removed from the real list inside the
            ' loop.
            For Each archivoAdicional In archivosAdicionales.ToList()

                ' The lock sits beside the target with the extension replaced, for example
                ' C:\Extra\lib\a.dll uses C:\Extra\lib\a.lock. Files differing only in extension
                ' share one lock.
                Dim lockFilename As String = System.IO.Path.Combine(IO.Path.GetDirectoryName(archivoAdicional.FilePath), System.IO.Path.GetFileNameWithoutExtension(archivoAdicional.FilePath) & ".lock")
                Using fLock As New FileLock(lockFilename)

                    fLock.TryGetLock()

                    ' A collision does not raise NumIntentos. The entry stays in the list and is
                    ' retried on a later pass.
                    If Not fLock.LockAdquired Then
                        collisionsCount += 1
                    Else

                        Try

                            If Not System.IO.File.Exists(archivoAdicional.FilePath) Then
                                Log("El archivo " & archivoAdicional.FilePath & " no existe => Descargar")
                                archivoAdicional.HayQueDescargar = True
                            Else

                                Dim fileSha1 As String = String.Empty

                                Log(String.Format("Calculando SHA1 de {0}", archivoAdicional.FilePath))
                                fileSha1 = hashUtl.ComputeSha1(archivoAdicional.FilePath)

                                ' Under Option Compare Text this string comparison ignores case,
                                ' so an upper-case hash in the manifest still matches.
                                If archivoAdicional.Hash <> fileSha1 Then
                                    Log("El SHA1 del archivo " & archivoAdicional.FilePath & " no coincide => Descargar SI")
                                    archivoAdicional.HayQueDescargar = True
                                Else
                                    Log("El SHA1 del archivo " & archivoAdicional.FilePath & " sí coincide => Descargar NO")
                                    archivoAdicional.HayQueDescargar = False
                                End If

                            End If


                            If archivoAdicional.HayQueDescargar = False Then

                                'Eliminamos el archivo adicional de la lista
                                Log(String.Format("Eliminando {0} de la lista de archivos a descargar", archivoAdicional.FilePath))
                                archivosAdicionales.Remove(archivoAdicional)

                            Else

                                'Descargamos el archivo
                                Using wc As New System.Net.WebClient()

                                    ' Sets the process-wide protocol to TLS 1.2 before each
                                    ' download.
                                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                                    'Descargamos el archivo adicional
                                    Log("Descargando " & archivoAdicional.Ubicacion & " => " & archivoAdicional.FilePath)
                                    wc.DownloadFile(archivoAdicional.Ubicacion, archivoAdicional.FilePath)
                                    Log(String.Format("Archivo descargado. Calculando SHA1 del archivo recién descargado {0}", archivoAdicional.FilePath))

                                    'Calculamos el Sha1 del archivo recien descargado
                                    Dim fileSha1 As String = hashUtl.ComputeSha1(archivoAdicional.FilePath)

                                    'Si coinciden los hashes 
                                    If fileSha1 = archivoAdicional.Hash Then

                                        Log(String.Format("Los hashes coinciden. Eliminando {0} de la lista de archivos a descargar", archivoAdicional.FilePath))
                                        archivosAdicionales.Remove(archivoAdicional)

                                        'Si no coinciden es que hubo un problema en la descarga
                                    Else

                                        Log(String.Format("El SHA1 del archivo descargado {0} no coincide con el esperado {1}", fileSha1, archivoAdicional.Hash))
                                        ' Deleting the bad copy makes the next pass see the file
                                        ' as missing and download it again.
                                        System.IO.File.Delete(archivoAdicional.FilePath)
                                        archivoAdicional.NumIntentos += 1
                                        workHaveBeenMade += 1

                                    End If

                                End Using

                            End If

                        Catch ex As System.Exception
                            Log(ex)
                            ' Any exception while checking or downloading counts as a failed
                            ' attempt and as work done, which triggers the back-off sleep.
                            archivoAdicional.NumIntentos += 1
                            workHaveBeenMade += 1
                        End Try

                    End If

                    ' Released explicitly before the Using block disposes the lock.
                    fLock.RealeaseLock()

                End Using

                ' The entry is removed only once attempts exceed the limit. With MaxTries = 3 a
                ' file is tried four times, and it leaves after the fourth failure.
                If archivoAdicional.NumIntentos > updaterConf.Download.MaxTries Then
                    archivosAdicionales.Remove(archivoAdicional)
                End If

            Next

            'Si hubo trabajo que valga la pena => Bajamos el dedo del acelerador
            If workHaveBeenMade > 0 Then

                ' A random pause of 1 to 5 seconds spaces out retries. A pass where every entry
                ' succeeded empties the list and ends without sleeping.
                System.Threading.Thread.Sleep(New Random().Next(1000, 5000))

                'Si no hubo trabajo y hubo colisiones => Bajamos el dedo del acelerador
            ElseIf collisionsCount > 0 Then

                System.Threading.Thread.Sleep(New Random().Next(1000, 5000))

            End If

        End While

    End Sub

    Public Class ArchivoAdicional

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Reads the NOMBRE, UBICACION, HASH and SIZE child elements. Any that are absent keep
        ''' their empty-string default.
        ''' </summary>
        Public Sub New(nd As Xml.XmlNode)
            Dim nde = nd.SelectSingleNode("NOMBRE")
            If nde IsNot Nothing Then Me.Nombre = nde.InnerText
            Dim nde_ruta = nd.SelectSingleNode("UBICACION")
            If nde_ruta IsNot Nothing Then Me.Ubicacion = nde_ruta.InnerText
            Dim nde_sha1 = nd.SelectSingleNode("HASH")
            If nde_sha1 IsNot Nothing Then Me.Hash = nde_sha1.InnerText
            Dim nde_size = nd.SelectSingleNode("SIZE")
            If nde_size IsNot Nothing Then Me.Size = nde_size.InnerText
        End Sub

        Public Property Nombre As String = String.Empty
        Public Property Ubicacion As String = String.Empty
        Public Property Hash As String = String.Empty
        Public Property Size As String = String.Empty

        ''' <summary>
        ''' Defaults to True, so an entry is downloaded unless its hash check proves otherwise.
        ''' </summary>
        Public Property HayQueDescargar As Boolean = True
        Public Property FilePath As String = String.Empty

        Public Property NumIntentos As Integer = 0

    End Class

    Public Function ObtenerListaArchivosAdicionales(xmlListFilePath As String, archivosAdicionalesDirPath As String) As List(Of ArchivoAdicional)

        Dim xmlDoc As New Xml.XmlDocument()
        ' With no resolver, external references in the manifest, such as DTDs or external
        ' entities, are not fetched while loading.
        xmlDoc.XmlResolver = Nothing

        'Cargamos el fichero XML
        xmlDoc.Load(xmlListFilePath)

        Dim archivosAdicionales As New List(Of ArchivoAdicional)

        'Leemos cada archivo de la lista
        For Each nd As Xml.XmlNode In xmlDoc.SelectNodes("/ARCHIVOS_ADICIONALES/ARCHIVO")


            archivosAdicionales.Add(New ArchivoAdicional(nd))

        Next

        ' An empty folder path is checked against ".", the current directory. Path.Combine below
        ' then yields the bare name, which also resolves against the current directory.
        Dim carpetaBase As String = If(String.IsNullOrEmpty(archivosAdicionalesDirPath), ".", archivosAdicionalesDirPath)

        For Each archivoAdicional In archivosAdicionales.ToList()

            archivoAdicional.HayQueDescargar = True
            ' Path.Combine returns Nombre unchanged when it is rooted, and keeps any ".."
            ' segments, so the containment check must follow.
            archivoAdicional.FilePath = IO.Path.Combine(archivosAdicionalesDirPath, archivoAdicional.Nombre)

            If Not EstaDentroDeCarpeta(carpetaBase, archivoAdicional.FilePath) Then
                Log("El archivo " & archivoAdicional.Nombre & " queda fuera del directorio de archivos adicionales => Se omite")
                archivosAdicionales.Remove(archivoAdicional)
            End If

        Next
    
        Return archivosAdicionales

    End Function

    Private Shared Function EstaDentroDeCarpeta(carpetaBase As String, filePath As String) As Boolean
        Try
            Dim raiz As String = IO.Path.GetFullPath(carpetaBase)
            ' A trailing separator is added so a sibling such as C:\Extra2\x is not accepted as
            ' inside C:\Extra.
            If Not raiz.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) AndAlso Not raiz.EndsWith(IO.Path.AltDirectorySeparatorChar.ToString()) Then
                raiz &= IO.Path.DirectorySeparatorChar
            End If
            Dim rutaCompleta As String = IO.Path.GetFullPath(filePath)
            ' For example, with folder C:\Extra and Nombre "..\a.dll", the full path C:\a.dll does
            ' not start with C:\Extra\, so the entry is dropped.
            Return rutaCompleta.StartsWith(raiz, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            ' Any failure resolving either path counts as outside the folder, so the entry is
            ' dropped.
            Return False
        End Try
    End Function

End Class
