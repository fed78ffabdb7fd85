' Gathers, for each Access database it can open, how many attached-document links fall in each
' folder and year. It merges that summary into a shared XML file under the server log folder and
' sends the file to a messaging web service when its SHA-1 differs from the last one recorded in
' an INI file. DoRealWork drives the run: BuildConnectionDataList yields provider, account and
' workgroup combinations; GetInfoFromEstacion or GetInfoFromConfiguracion locate the two databases
' and try combinations until one works; FillInfoList reads each database; and UpdateXmlFile and
' EnviarMensaje run under a file lock. Option Compare Text makes every = and <> string comparison
' here case-insensitive, including the SHA and path matches.
Option Compare Text
Imports System
Imports System.IO
Imports System.Xml
Imports System.ServiceModel
Imports System.Xml.Serialization
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports Lorvivex.Actualizar.LibreriaBase
Imports Lorvivex.Enlace.Actualizar
Imports QuameTra.Scheduler.MensajeroServiceReference
Partial Public Class ArchivosAdjuntosInfoTask
    Inherits LorvivexTaskBase

    ''' <summary>
    ''' Used both to gate execution and to switch the task off when the product is not installed.
    ''' </summary>
    Private _enlace As New EnlaceMain

    ''' <summary>
    ''' Runs only when the base scheduling check passes and the installation check reports true;
    ''' AndAlso skips the installation check when the base check already fails.
    ''' </summary>
    Public Overrides Function ShouldExecute() As Boolean
        SimpleLog.Log("Verificando ...")
        Dim bResult As Boolean = MyBase.ShouldExecute AndAlso _enlace.EstaInstalado
        SimpleLog.Log($"Devolviendo {bResult}")
        Return bResult
    End Function

    Protected Overrides Sub DoRealWork()
        ' Comprobar si estamos instalados
        If Not _enlace.EstaInstalado Then
            ' Turns the task off when not installed, so this run ends without opening any
            ' database.
            Enabled = False
            Return
        End If
        Try
            Dim logFolder As String = Path.Combine(_confUtl.CarpetaRaizServidor, "log")

            Dim tipoMensaje As String = "archivos-adjuntos-v2"

            ' The INI file keeps the SHA-1 of the last XML sent successfully; the .lock file next
            ' to the XML is what concurrent processes contend for.
            Dim filenameIniSended As String = Path.Combine(logFolder, tipoMensaje + ".ini")
            Dim filenameXmlFinal As String = Path.Combine(logFolder, tipoMensaje + ".xml")
            Dim filenameXmlFinalLock As String = filenameXmlFinal + ".lock"

            ' Creamos una lista de datos de conexión a probar
            Dim listConnections As List(Of ConnectionData) = BuildConnectionDataList()
            ' Si no leemos datos del estación, leerlos de la configuración
            Dim resultData As ResultDataClass = Nothing
            If resultData Is Nothing Then
                ' The station database is preferred because it stores where the data and case
                ' databases live; if it is absent or unreadable, the configured paths are used
                ' instead.
                Dim pathEstacion As String = Path.Combine(_confUtl.CarpetaGestion, "estacion.2000.mdb")
                If File.Exists(pathEstacion) Then
                    SimpleLog.Log($"Estación encontrado {pathEstacion}. Obteniendo información a partir del estación ...")
                    resultData = GetInfoFromEstacion(listConnections, pathEstacion)
                End If
            End If
            If resultData Is Nothing Then
                SimpleLog.Log("La información no está disponible. Obteniendo información a partir de la configuración ...")
                resultData = GetInfoFromConfiguracion(listConnections)
            End If
            ' Tenemos la información de los adjuntos
            If resultData Is Nothing Then
                ' Returning here leaves Enabled unchanged, so the task runs again later.
                SimpleLog.Log($"Información no disponible. Saliendo manteniendo activa la tarea")
                Return
            End If

            ' Stamped after reading so UpdateXmlFile can tell whether the stored XML belongs to
            ' this installation.
            resultData.InstallationGUID = _confUtl.InstallationGUID

            SimpleLog.Log($"Información obtenida")
            ' Ahora tenemos que añadir esta información al XML final (y hay más de un proceso posible trabajando)
            ' Por lo tanto, hay que bloquear.
            Using bloqueo = New FileLock(filenameXmlFinalLock)
                Dim lockTries As Integer = 1
                Dim maxLockTries As Integer = 10
                Dim rnd As New Random()
                ' lockTries starts at 1 and the loop stops before 10, giving at most nine
                ' attempts; if none succeeds, the task stays enabled and nothing is written.
                While lockTries < maxLockTries
                    SimpleLog.Log($"Procesando información obtenida. Intentando conseguir bloqueo. Intento {lockTries} de {maxLockTries} ...")
                    bloqueo.TryGetLock()
                    If bloqueo.LockAdquired Then
                        ' Tenemos el bloqueo. añadimos la información obtenida a la existente en el XML y luego procesamos cuándo hay que enviarla
                        SimpleLog.Log($"Bloqueo conseguido. actualizando {filenameXmlFinal}")
                        UpdateXmlFile(filenameXmlFinal, resultData)
                        SimpleLog.Log($"{filenameXmlFinal} actualizado. Verificando si hay cambios ...")

                        Dim iniFile As New ClsIni(filenameIniSended)
                        Dim lastSha As String = iniFile.ReadString("archivos-adjuntos", "ultimo-sha1", "")
                        ' Hashing the merged file rather than the fresh data means a send happens
                        ' whenever the stored content changes, including entries kept from other
                        ' databases or machines.
                        Dim sha1 As String = (New ClsHash()).ComputeSha1(filenameXmlFinal)
                        If lastSha = sha1 Then
                            SimpleLog.Log($"No hay cambios. No es necesario enviar el mensaje")
                        Else
                            SimpleLog.Log($"Hay cambios desde el último envío. Enviando ...")
                            Dim bSended As Boolean = EnviarMensaje(filenameXmlFinal)
                            If Not bSended Then
                                SimpleLog.Log("Error enviando el mensaje")
                                ' No actualizamos el hash --> Así se reintenta enviar
                                '  hasta que el envío se haga bien
                            Else
                                ' Ha ido bien el envío. Actualizamos el hash
                                iniFile.WriteString("archivos-adjuntos", "ultimo-sha1", sha1)
                                SimpleLog.Log($"Mensaje enviado y SHA registrado")
                            End If
                        End If
                        ' Reached after one pass under the lock whether or not the send succeeded;
                        ' a failed send leaves the previous hash in the INI.
                        Enabled = False
                        bloqueo.RealeaseLock()
                        Exit While
                    Else
                        ' Random.Next excludes its upper bound, so the pause is 500 to 999 ms,
                        ' which keeps competing processes from retrying the lock in step.
                        Threading.Thread.Sleep(rnd.Next(500, 1000))
                    End If
                    lockTries += 1
                End While
            End Using

        Catch ex As System.Exception
            ' A failure before the send finishes, including one thrown by the web service call,
            ' ends the run with Enabled still true and the INI hash unchanged.
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Sends the whole XML document as the message payload and returns the service's success flag;
    ''' exceptions from loading or sending propagate to DoRealWork.
    ''' </summary>
    Private Function EnviarMensaje(xmlFilePath As String) As Boolean
        Dim xDoc As New XmlDocument
        ' With no resolver, external DTDs and entities referenced by the file are not fetched
        ' while loading.
        xDoc.XmlResolver = Nothing
        xDoc.Load(xmlFilePath)

        Dim msg As New obmezaMensaje()
        msg.AccessToken = "<ACCESS_TOKEN>"
        msg.TipoMensaje = "archivos-adjuntos-v2"
        msg.XMLData = xDoc.DocumentElement.OuterXml
        msg.TextData = String.Empty
        ' New Byte(0) {} declares upper bound 0, so this is a one-element array, not an empty one.
        msg.BinaryData = New Byte(0) {}

        Dim baseHttpWsBinding As New ServiceModel.BasicHttpBinding()
        Dim url As String = "http://mensajero.example/Lorvivex.ntnMensajero.Implementacion.ntnMensajero.svc/ntnMensajero"
        Dim endpointAddress As New ServiceModel.EndpointAddress(url)

        Dim mensajeroClient As New IntnMensajeroClient(baseHttpWsBinding, endpointAddress)

        Try
            Return mensajeroClient.EnviarMensajeSync(msg)
        Finally
            ' Close can throw when the channel is faulted; Abort then tears it down, and the
            ' call's return value or exception still passes out.
            Try
                mensajeroClient.Close()
            Catch
                mensajeroClient.Abort()
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Merges freshly read data into the stored XML and rewrites the file. A header mismatch
    ''' replaces the stored data outright; otherwise each database entry replaces its stored
    ''' counterpart in place or is appended.
    ''' </summary>
    Private Sub UpdateXmlFile(xmlFilePath As String, resultData As ResultDataClass)
        Dim resultDataActual As ResultDataClass = Nothing
        ' Leer el XML actual si existe
        If File.Exists(xmlFilePath) Then
            Try
                Dim xSer As New XmlSerializer(GetType(ResultDataClass))
                Using sr As New StreamReader(xmlFilePath)
                    resultDataActual = xSer.Deserialize(sr)
                End Using
            Catch ex As Exception
                ' An unreadable file is deleted so a fresh one gets written; if even deletion
                ' fails, the method returns without writing anything.
                Try
                    SimpleLog.Log(ex)
                    File.Delete(xmlFilePath)
                Catch ex2 As Exception
                    SimpleLog.Log(ex2)
                    Return
                End Try
            End Try
        End If

        ' A different installation, province or municipality means the stored entries describe
        ' something else, so they are discarded rather than merged.
        If resultDataActual Is Nothing OrElse
           resultDataActual.InstallationGUID <> resultData.InstallationGUID OrElse
           resultDataActual.CodigoProvincia <> resultData.CodigoProvincia OrElse
           resultDataActual.CodigoMunicipio <> resultData.CodigoMunicipio Then
            resultDataActual = resultData
        Else
            Dim cls As New ClsNetworkUtility
            For Each mdbFromEstacion As MdbInfo In resultData.MdbsInfo
                Dim mdbFromActual As MdbInfo = Nothing
                ' Mapped-drive paths match regardless of which machine reported them; local paths
                ' match only together with the machine name, so c:\datos\notario.mdb reported by
                ' two PCs stays as two entries.
                If cls.PathIsInNetWorkDrive(mdbFromEstacion.MdbPath) Then
                    mdbFromActual = resultDataActual.MdbsInfo.FirstOrDefault(Function(f) f.MdbPath = mdbFromEstacion.MdbPath)
                Else
                    mdbFromActual = resultDataActual.MdbsInfo.FirstOrDefault(Function(f) f.MdbPath = mdbFromEstacion.MdbPath And
                                                                                         f.MachineName = mdbFromEstacion.MachineName)
                End If

                If mdbFromActual Is Nothing Then
                    resultDataActual.MdbsInfo.Add(mdbFromEstacion)
                Else
                    ' Removing and inserting at the same index keeps the order of entries in the
                    ' file stable across runs.
                    Dim indexEstacion As Integer = resultDataActual.MdbsInfo.IndexOf(mdbFromActual)
                    resultDataActual.MdbsInfo.Remove(mdbFromActual)
                    resultDataActual.MdbsInfo.Insert(indexEstacion, mdbFromEstacion)
                End If
            Next
        End If

        Dim xSerializer As New XmlSerializer(GetType(ResultDataClass))
        ' StreamWriter overwrites any previous content, so the file holds just the merged result.
        Using sw As New StreamWriter(xmlFilePath)
            xSerializer.Serialize(sw, resultDataActual)
        End Using

    End Sub

    ''' <summary>
    ''' Builds every combination to try, with providers outermost, then accounts, then workgroup
    ''' files: 2 × 2 × 1 gives 4 entries, or 8 when Lorvivex.mdw exists. The first entry tried is
    ''' ACE with AdminLorvivex and the configured workgroup.
    ''' </summary>
    Private Function BuildConnectionDataList() As List(Of ConnectionData)
        Dim listConnections As New List(Of ConnectionData)
        Dim listProviders As New List(Of String) From {"Microsoft.ACE.OLEDB.12.0",
                                                       "Microsoft.Jet.OLEDB.4.0"}
        Dim listLoginPassword As New List(Of KeyValuePair(Of String, String)) From {New KeyValuePair(Of String, String)("AdminLorvivex", "<PASSWORD>"),
                                                                                     New KeyValuePair(Of String, String)("Admin", "")}

        ' The optional Lorvivex.mdw is added after the configured workgroup file, so the
        ' configured one is tried first.
        Dim listWorkGroupPaths As New List(Of String) From {_confUtl.ArchivoMdw} ' Tenemos algunos clientes que no definen el grupo de trabajo notarios y utilizan el estándar
        If Directory.Exists(_confUtl.CarpetaSeguridad) Then
            Dim pathMdwFix As String = Path.Combine(_confUtl.CarpetaSeguridad, "Lorvivex.mdw")
            If File.Exists(pathMdwFix) Then listWorkGroupPaths.Add(pathMdwFix)
        End If

        For Each prov As String In listProviders
            For Each cred As KeyValuePair(Of String, String) In listLoginPassword
                For Each mdw As String In listWorkGroupPaths
                    listConnections.Add(New ConnectionData() With {.Proveedor = prov, .Cuenta = cred, .GrupoTrabajo = mdw})
                Next
            Next
        Next
        Return listConnections
    End Function

    ''' <summary>
    ''' Looks for expedien.mdb beside the configured notary database, then in the management folder;
    ''' returns Nothing if either database is missing.
    ''' </summary>
    Private Function GetInfoFromConfiguracion(lista As List(Of ConnectionData)) As ResultDataClass
        ' Dado que no tenemos la ruta del estación, hay que partir de la ruta del mdb
        Dim pathNotarioConf As String = _confUtl.ArchivoNotarioMdb
        If Not File.Exists(pathNotarioConf) Then Return Nothing

        Dim pathExpedienConf As String = Path.Combine(Path.GetDirectoryName(pathNotarioConf), "expedien.mdb")
        If Not File.Exists(pathExpedienConf) Then
            pathExpedienConf = Path.Combine(_confUtl.CarpetaGestion, "expedien.mdb")
            If Not File.Exists(pathExpedienConf) Then Return Nothing
        End If

        Return GetInfoFromConfiguracion(lista, pathNotarioConf, pathExpedienConf)
    End Function

    Private Function GetInfoFromConfiguracion(lista As List(Of ConnectionData), pathNotario As String, pathExpedien As String) As ResultDataClass
        ' A fresh result per attempt means a failure partway, for instance on the second database,
        ' leaves no half-filled data behind; the first combination that reads both databases wins.
        For Each cnData As ConnectionData In lista
            Try
                Dim result As New ResultDataClass()
                FillInfoList(result, cnData, pathNotario, "Escrituras_DocUnidos", True)
                FillInfoList(result, cnData, pathExpedien, "MSysEscrituras_DocUnidos")
                Return result
            Catch ex As Exception
                SimpleLog.Log(ex)
            End Try
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the data and case database paths from the first row of MSysRutaDatos, then fills the
    ''' result from those two files using the same connection settings.
    ''' </summary>
    Private Function GetInfoFromEstacion(lista As List(Of ConnectionData), estacionPath As String) As ResultDataClass

        For Each conData As ConnectionData In lista
            Try
                ' Abrir la conexión leyendo la información de rutas del estación
                Dim cnString As String = $"Provider={conData.Proveedor};Data Source={estacionPath};User Id={conData.Cuenta.Key};Password={conData.Cuenta.Value};Jet OLEDB:System Database={conData.GrupoTrabajo};Persist Security Info=False"

                Dim pathNotario As String = String.Empty
                Dim pathExpedien As String = String.Empty

                Using cn As New OleDbConnection
                    cn.ConnectionString = cnString

                    cn.Open()

                    Using cmd As New OleDbCommand("SELECT * From MSysRutaDatos", cn)
                        Using reader As OleDbDataReader = cmd.ExecuteReader()
                            If reader.HasRows Then
                                reader.Read()
                                Dim ordinal As Integer = reader.GetOrdinal("RutaDatos")
                                If Not reader.IsDBNull(ordinal) Then
                                    pathNotario = reader.GetString(ordinal)
                                End If
                                ordinal = reader.GetOrdinal("RutaExpedientes")
                                If Not reader.IsDBNull(ordinal) Then
                                    pathExpedien = reader.GetString(ordinal)
                                End If
                            End If
                        End Using
                    End Using
                End Using

                Dim result As New ResultDataClass()
                ' A missing file moves on to the next connection settings instead of failing;
                ' Nothing comes back once all settings are exhausted.
                If Not File.Exists(pathNotario) Or Not File.Exists(pathExpedien) Then Continue For

                FillInfoList(result, conData, pathNotario, "Escrituras_DocUnidos", True)
                FillInfoList(result, conData, pathExpedien, "MSysEscrituras_DocUnidos")
                Return result
            Catch ex As System.Exception
                ' The exception detail is not logged; any open or read error just moves to the
                ' next combination.
                SimpleLog.Log("Conexión fallida")
            End Try
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Adds one MdbInfo for mdbPath, counting attachment links per folder and year; with
    ''' bFillOptions it also takes the province and municipality codes from the first row of
    ''' Opciones. Exceptions propagate so the caller can try other connection settings.
    ''' </summary>
    Private Sub FillInfoList(resultData As ResultDataClass, conData As ConnectionData, mdbPath As String, nombreTabla As String, Optional bFillOptions As Boolean = False)
        Dim cnString As String = $"Provider={conData.Proveedor};Data Source={mdbPath};User Id={conData.Cuenta.Key};Password={conData.Cuenta.Value};Jet OLEDB:System Database={conData.GrupoTrabajo};Persist Security Info=False"

        Using cn As New OleDbConnection
            cn.ConnectionString = cnString

            cn.Open()

            If bFillOptions Then
                Using cmd As New OleDbCommand("SELECT * From Opciones", cn)
                    Using reader As OleDbDataReader = cmd.ExecuteReader()
                        If reader.HasRows Then
                            reader.Read()
                            Dim ordinal As Integer = reader.GetOrdinal("Cod_Prov")
                            If Not reader.IsDBNull(ordinal) Then
                                resultData.CodigoProvincia = reader.GetString(ordinal)
                            End If
                            ordinal = reader.GetOrdinal("Cod_Muni")
                            If Not reader.IsDBNull(ordinal) Then
                                resultData.CodigoMunicipio = reader.GetString(ordinal)
                            End If
                        End If
                    End Using
                End Using
            End If

            Dim cls As New ClsNetworkUtility
            Dim machineName As String = System.Environment.MachineName.ToUpper
            ' Files on mapped drives or UNC paths get an empty machine name, so the same shared
            ' file reported from different machines carries the same key.
            If cls.PathIsInNetWorkDrive(mdbPath) OrElse cls.IsUncPath(mdbPath) Then
                machineName = String.Empty
            End If
            Dim mdbData As New MdbInfo() With {.MdbPath = mdbPath.ToLower(),
                                               .MachineName = machineName}
            ' Leer la tabla de adjuntos generando la información deseada
            Using cmd As New OleDbCommand($"SELECT * From {nombreTabla}", cn)
                Using reader As OleDbDataReader = cmd.ExecuteReader()
                    If reader.HasRows Then
                        Dim iVinculoDocUnido As Integer = reader.GetOrdinal("VinculoDocUnido")
                        Dim iFechaAlta As Integer = reader.GetOrdinal("FechaAlta")
                        While reader.Read()
                            ' Rows without a link are not counted.
                            If reader.IsDBNull(iVinculoDocUnido) Then Continue While

                            Dim folder As String = String.Empty
                            ' Year stays 0 when FechaAlta is null, so undated links are grouped
                            ' under year 0.
                            Dim year As Integer = 0
                            If Not reader.IsDBNull(iFechaAlta) Then
                                Dim fechaAlta As Date = reader.GetDateTime(iFechaAlta)
                                year = fechaAlta.Year
                            End If

                            Dim linkPath As String = reader.GetString(iVinculoDocUnido)

                            folder = String.Empty
                            ' Patterns are tried in order, and the first one yielding an absolute
                            ' path wins. Example: Anexo#C:\Docs\a.pdf# matches the first pattern
                            ' with left Anexo and right C:\Docs\a.pdf; Anexo is relative and
                            ' rejected, so the folder becomes C:\Docs.
                            Dim listRegexPatterns As New List(Of Regex) From {New Regex("(?<left>.*)#(?<right>.*)#", RegexOptions.IgnoreCase),
                                                                              New Regex("(?<left>.*)#(?<right>.*)", RegexOptions.IgnoreCase),
                                                                              New Regex("#(?<right>.*)#", RegexOptions.IgnoreCase)}
                            For Each pattern As Regex In listRegexPatterns

                                If pattern.IsMatch(linkPath) Then
                                    Dim regexMatch As Match = pattern.Match(linkPath)
                                    ' A pattern without a left group yields an empty value here,
                                    ' which IsValidPath rejects.
                                    Dim listPathsToScan As New List(Of String) From {regexMatch.Groups("left").Value,
                                                                                      regexMatch.Groups("right").Value}
                                    For Each candidatePath As String In listPathsToScan
                                        If IsValidPath(candidatePath) Then
                                            folder = Path.GetDirectoryName(candidatePath)
                                            Exit For
                                        End If
                                    Next
                                End If

                                If Not String.IsNullOrEmpty(folder) Then Exit For
                            Next

                            If String.IsNullOrEmpty(folder) Then
                                ' With no usable path, the whole link text becomes the grouping
                                ' key.
                                folder = linkPath
                            End If
                            ' Folder and year together form the key; Option Compare Text makes the
                            ' folder match case-insensitive.
                            Dim folderData As FolderInfo = mdbData.FoldersInfo.FirstOrDefault(Function(f) f.FolderPath = folder And f.Year = year)
                            If folderData Is Nothing Then
                                folderData = New FolderInfo() With {.FolderPath = folder, .Year = year, .Count = 1I}
                                mdbData.FoldersInfo.Add(folderData)
                            Else
                                folderData.Count += 1
                            End If


                        End While
                    End If
                End Using

            End Using

            resultData.MdbsInfo.Add(mdbData)

        End Using

    End Sub

    ''' <summary>
    ''' Accepts only paths that GetFullPath returns unchanged, meaning absolute and already
    ''' normalized. C:\a\..\b.pdf becomes C:\b.pdf and is rejected, as is anything GetFullPath
    ''' throws on.
    ''' </summary>
    Private Function IsValidPath(aPath As String) As Boolean
        If String.IsNullOrEmpty(aPath) Then Return False
        Try
            Dim pathFull As String = Path.GetFullPath(aPath)
            If pathFull = aPath Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' One way to open an Access database: an OLE DB provider, a login and password pair, and a
    ''' workgroup information file.
    ''' </summary>
    Public Class ConnectionData
        Public Property Proveedor As String = String.Empty
        Public Property Cuenta As New KeyValuePair(Of String, String)
        Public Property GrupoTrabajo As String = String.Empty
    End Class

    Public Class FolderInfo
        Public Property FolderPath As String
        Public Property Year As Integer
        Public Property Count As Integer
    End Class

    ''' <summary>
    ''' Link counts for one database file; MachineName is empty for files on shared paths.
    ''' </summary>
    Public Class MdbInfo
        Public Property MdbPath As String
        Public Property MachineName As String
        Public Property FoldersInfo As New List(Of FolderInfo)
    End Class

    ''' <summary>
    ''' Root of the stored XML, read and written with XmlSerializer; its three header strings decide
    ''' in UpdateXmlFile whether stored entries are kept.
    ''' </summary>
    <SerializableAttribute()>
    Public Class ResultDataClass
        Public Property InstallationGUID As String = String.Empty
        Public Property CodigoProvincia As String = String.Empty
        Public Property CodigoMunicipio As String = String.Empty
        Public Property MdbsInfo As New List(Of MdbInfo)
    End Class


End Class
