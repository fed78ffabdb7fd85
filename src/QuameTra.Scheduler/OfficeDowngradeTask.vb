' Checks whether a Click-to-Run Office with major version 16 is installed. If the updates XML
' describes a different Office version for this machine, it makes sure that package is extracted
' and hash-verified in the additional files folder. DoRealWork reads the installed version from
' the registry through GetOfficeClickToRunInfo and picks the target version element through
' GetInfoFromXml and SeleccionarVersionOverride. It then validates or extracts the package while
' holding a file lock. CheckDirectoryContent compares extracted files against a files list of name
' and sha1 attributes, the same layout that CreateDirectoryContentFileInfo writes.
Option Compare Text

Imports Lorvivex.Actualizar.LibreriaBase
Imports Lorvivex.Enlace.Actualizar
Imports System.IO
Imports System.Xml.Linq
Imports Ionic.Zip

Public Class OfficeDowngradeTask
    Inherits LorvivexTaskBase

    Private ReadOnly _enlace As New EnlaceMain

    ''' <summary>
    ''' The task only runs when the product checked by _enlace is installed; only then is the base
    ''' class decision consulted.
    ''' </summary>
    Public Overrides Function ShouldExecute() As Boolean
        If Not _enlace.EstaInstalado() Then Return False
        Return MyBase.ShouldExecute()
    End Function

    Public Overrides Sub DoWork(forceExecution As Boolean)
        MyBase.DoWork(forceExecution)
    End Sub

    Protected Overrides Sub DoRealWork()
        If Not Directory.Exists(_confUtl.CarpetaArchivosAdicionales) Then Return
        Dim clickToRunRegItems = GetOfficeClickToRunInfo()
        If clickToRunRegItems.Count = 0 Then Return ' no values in "SOFTWARE\Microsoft\Office\ClickToRun\Configuration". Skip downgrade

        ' Option Compare Text already makes this comparison ignore case. When both registry views
        ' hold the value, the first entry in the list is taken.
        Dim versionToReportItem = clickToRunRegItems.FirstOrDefault(Function(f) f.Key.ToLower() = "VersionToReport".ToLower())

        If IsNothing(versionToReportItem) OrElse String.IsNullOrEmpty(versionToReportItem.Key) Then Return ' item VersionToReport not found. Skip downgrade

        ' System.Version parses dotted numbers, e.g. "16.0.14326.20404" gives Major 16 and passes
        ' the check below.
        Dim versionToReport = New System.Version(versionToReportItem.Value)
        If versionToReport.Major <> 16 Then Return 'solo office 2016. Skip downgrade

        Dim updatesInfoPath = UpdatesInfo.DefaultPath ' ruta del descargador

        If Not File.Exists(updatesInfoPath) Then Return ' falta updates.xml. skip downgrade
        Dim officeInfo = GetInfoFromXml(updatesInfoPath)
        If IsNothing(officeInfo) Then Return 'no hay instalador de office. skip downgrade
        Dim officeUpdateVersion = New System.Version(officeInfo.Element("version").Value)
        ' Only equality skips. A server version either higher or lower than the installed one goes
        ' on to package preparation.
        If (versionToReport = officeUpdateVersion) Then Return 'la versión de office instalada y la del servidor son la misma. skip downgrade

        Dim officeZipName As String = officeInfo.Element("zip-file").Value
        ' The lock name comes from the zip name, e.g. office.zip gives office.lock, so runs
        ' preparing the same package take turns on one file.
        Dim lockFilePath = Path.Combine(_confUtl.CarpetaArchivosAdicionales, Path.GetFileNameWithoutExtension(officeZipName) & ".lock")

        Using fLock = New FileLock(lockFilePath)
            Dim maxAttempts = 5
            Dim count = 0
            ' Trace: each failed try raises count. Tries 1 to 5 are each followed by a 30-second
            ' sleep, and the sixth failure returns, so there are at most six tries and 150 seconds
            ' of waiting.
            Do
                fLock.TryGetLock()
                If fLock.LockAdquired Then Exit Do Else count += 1
                If count <= maxAttempts Then System.Threading.Thread.Sleep(New TimeSpan(0, 0, 30)) Else Return 'pasados 2:30 ya me cansé 'skip task
            Loop

            Dim extractDirPath = Path.Combine(_confUtl.CarpetaArchivosAdicionales, Path.GetFileNameWithoutExtension(officeZipName))
            ' OrElse keeps CheckDirectoryContent from running on a missing folder. One missing or
            ' mismatched file is enough to re-extract the whole zip.
            If Not Directory.Exists(extractDirPath) OrElse Not CheckDirectoryContent(extractDirPath, officeInfo.Element("files")) Then ' no hay office o se corrompieron archivos
                ' office not found or is damaged
                Dim zipFilePath = Path.Combine(_confUtl.CarpetaArchivosAdicionales, officeZipName)
                If Not File.Exists(zipFilePath) Then Return ' zip file not found, skip downgrade

                Dim sha1Verifier = New ClsHash()
                Dim zipSha1 = officeInfo.Element("sha1-zip-file").Value

                ' The zip's SHA-1 is checked against sha1-zip-file before anything is created or
                ' written, so a bad download leaves the extract folder as it was.
                If Not sha1Verifier.VerififyFileSha1(zipFilePath, zipSha1) Then Return ' file corrupt. skip downgrade
                If Not Directory.Exists(extractDirPath) Then Directory.CreateDirectory(extractDirPath)
                Using zipFile = New ZipFile(zipFilePath)
                    ' OverwriteSilently replaces damaged files left from an earlier extraction
                    ' instead of failing on them.
                    zipFile.ExtractAll(extractDirPath, ExtractExistingFileAction.OverwriteSilently)
                End Using
            End If

            fLock.RealeaseLock()
        End Using
    End Sub


    ''' <summary>
    ''' Returns the version-data of the highest-priority override matching this machine, otherwise
    ''' default-version-data, which is Nothing if absent. Nothing is also returned when updates or
    ''' office-2016-version is missing.
    ''' </summary>
    Public Function GetInfoFromXml(xmlPath As String) As XElement
        Dim xDoc = XDocument.Load(xmlPath)
        Dim xUpdates = xDoc.Element("updates")
        If xUpdates Is Nothing Then Return Nothing
        Dim xOfficeUpdate = xUpdates.Element("office-2016-version")
        If xOfficeUpdate Is Nothing Then Return Nothing

        Dim xOfficeDefaultVersion = xOfficeUpdate.Element("default-version-data")

        Dim machineGuid = LibreriaBaseMain.GetMachineGUID().ToLower()
        Dim licenseId As String
        ' A failure while reading the license ID is caught and leaves the ID empty, so override
        ' matching still runs with the machine and installation identifiers.
        Try
            licenseId = (New Lorvivex.Actualizar.LibreriaBase.Agente.ClsUniqueID()).GetUniqueID()
        Catch ex As Exception
            licenseId = String.Empty
        End Try
        Dim installationGuid = _confUtl.InstallationGUID

        Dim xOverrideVersion = SeleccionarVersionOverride(xOfficeUpdate, machineGuid, licenseId, installationGuid)
        If Not IsNothing(xOverrideVersion) Then Return xOverrideVersion

        Return xOfficeDefaultVersion
    End Function

    ''' <summary>
    ''' Each version-override is tested against the installation GUID, then the machine GUID, then
    ''' the license ID. Continue For means an override matching several lists is added only once,
    ''' keyed by its priority attribute.
    ''' </summary>
    Private Function SeleccionarVersionOverride(xOfficeVersion As XElement, machineGuid As String, licenseID As String, installationGuid As String) As XElement
        Dim merecedoresDelUpdate As New List(Of KeyValuePair(Of Integer, XElement))
        For Each xOverrideVersion In xOfficeVersion.Elements("version-override")
            Dim xInstallationGuid = xOverrideVersion.Element("installation-guid")
            If Not IsNothing(xInstallationGuid) AndAlso Not IsNothing((From g In xInstallationGuid.Elements("guid") Where g.Value = installationGuid).FirstOrDefault) Then
                merecedoresDelUpdate.Add(New KeyValuePair(Of Integer, XElement)(CInt(xOverrideVersion.Attribute("priority").Value), xOverrideVersion.Element("version-data")))
                Continue For
            End If
            Dim xMachineGuid = xOverrideVersion.Element("machine-guid")
            If Not IsNothing(xMachineGuid) AndAlso Not IsNothing((From m In xMachineGuid.Elements("guid") Where m.Value = machineGuid).FirstOrDefault) Then
                merecedoresDelUpdate.Add(New KeyValuePair(Of Integer, XElement)(CInt(xOverrideVersion.Attribute("priority").Value), xOverrideVersion.Element("version-data")))
                Continue For
            End If
            Dim xLicenseId = xOverrideVersion.Element("licenses-id")
            If Not IsNothing(xLicenseId) AndAlso Not IsNothing((From l In xLicenseId.Elements("guid") Where l.Value = licenseID).FirstOrDefault) Then
                merecedoresDelUpdate.Add(New KeyValuePair(Of Integer, XElement)(CInt(xOverrideVersion.Attribute("priority").Value), xOverrideVersion.Element("version-data")))
            End If
        Next
        If merecedoresDelUpdate.Count = 0 Then Return Nothing

        ' Example: matches with priorities 2, 5 and 5 yield the first priority-5 entry in document
        ' order, since OrderByDescending keeps the order of equal keys.
        Return merecedoresDelUpdate.OrderByDescending(Function(f) f.Key).FirstOrDefault().Value
    End Function

    ''' <summary>
    ''' Collects every value under the Click-to-Run configuration key as name/string pairs. It reads
    ''' the 32-bit registry view and, on 64-bit Windows, the 64-bit view too. Values present in both
    ''' views appear twice, and a view without the key adds nothing.
    ''' </summary>
    Public Function GetOfficeClickToRunInfo() As List(Of KeyValuePair(Of String, String))
        Dim items As New List(Of KeyValuePair(Of String, String))

        Dim registryViews As New Dictionary(Of String, Microsoft.Win32.RegistryView) From {{"x86", Microsoft.Win32.RegistryView.Registry32}}


        If Environment.Is64BitOperatingSystem Then registryViews.Add("x64", Microsoft.Win32.RegistryView.Registry64)

        For Each rgVw In registryViews
            Using hklm As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, rgVw.Value)
                Dim officeClickToRunConfigPath As String = "SOFTWARE\Microsoft\Office\ClickToRun\Configuration"
                Using officeClickToRunConfigKey = hklm.OpenSubKey(officeClickToRunConfigPath, False)
                    If Not IsNothing(officeClickToRunConfigKey) Then
                        For Each valueName In officeClickToRunConfigKey.GetValueNames()
                            Dim val = officeClickToRunConfigKey.GetValue(valueName)
                            items.Add(New KeyValuePair(Of String, String)(valueName, CStr(val)))
                        Next
                    End If
                End Using
            End Using
        Next

        Return items
    End Function

    ''' <summary>
    ''' Returns False at the first file that is missing or whose SHA-1 differs; an empty files
    ''' element yields True.
    ''' </summary>
    Public Function CheckDirectoryContent(dirPath As String, xDoc As XElement) As Boolean
        Dim hasher = New ClsHash()
        For Each xFileInfo In xDoc.Elements("file")
            Dim relativePath = xFileInfo.Attribute("name").Value
            Dim filePath = Path.Combine(dirPath, relativePath)
            If Not File.Exists(filePath) Then Return False
            Dim sha1 = xFileInfo.Attribute("sha1").Value
            If Not hasher.VerififyFileSha1(filePath, sha1) Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Writes the manifest format CheckDirectoryContent reads: a files root with one file element
    ''' per file, holding its path relative to sourceDirPath and its SHA-1.
    ''' </summary>
    Public Sub CreateDirectoryContentFileInfo(sourceDirPath As String, outFilePath As String)
        Dim hasher = New Lorvivex.Actualizar.LibreriaBase.ClsHash()
        Dim xDoc = New XDocument()
        Dim xRoot = New XElement("files")
        xDoc.Add(xRoot)

        ' Breadth-first walk: subfolders are queued after the current folder's files are listed,
        ' so files from every level end up in the manifest.
        Dim directoriesToProcess As Queue(Of String) = New Queue(Of String)
        directoriesToProcess.Enqueue(sourceDirPath)

        While directoriesToProcess.Count <> 0
            Dim currentDirPath = directoriesToProcess.Dequeue()
            Dim currentDirInfo = New DirectoryInfo(currentDirPath)

            For Each fileInfo In currentDirInfo.GetFiles()
                Dim xFileInfo As New XElement("file")
                ' Strips the root and its separator, e.g. root C:\pkg and file C:\pkg\bin\a.dll
                ' give bin\a.dll. This expects sourceDirPath to be a full path with no trailing
                ' separator.
                Dim relativeFilePath = fileInfo.FullName.Substring(sourceDirPath.Length + 1)
                xFileInfo.Add(New XAttribute("name", relativeFilePath))
                xFileInfo.Add(New XAttribute("sha1", hasher.ComputeSha1(fileInfo.FullName)))
                xRoot.Add(xFileInfo)
            Next

            For Each dirInfo In currentDirInfo.GetDirectories()
                directoriesToProcess.Enqueue(dirInfo.FullName)
            Next
        End While

        xDoc.Save(outFilePath)
    End Sub
End Class
