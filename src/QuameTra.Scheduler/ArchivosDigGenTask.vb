' Gathers an installed product's identity and three configuration files from the roaming Lorvivex
' folder, saves them as an XML snapshot and sends that snapshot to a message service.
' GetInstalledVersion finds the product through its uninstall registry entry for both
' ShouldExecute and DoRealWork. DoRealWork rewrites DigiGenConfInfo.xml only when it is missing or
' older than the newest source file, then sends it. A failed send deletes the snapshot, so the
' next run finds it missing and tries again.
Imports System.IO
Imports System.Reflection
Imports System.ServiceModel
Imports System.Xml.Serialization
Imports Microsoft.Win32

Public Class ArchivosDigGenTask : Inherits LorvivexTaskBase

    ''' <summary>
    ''' XmlSerializer writes each public property as an element under a ResultDataClass root; the
    ''' three file-content properties are looked up by name through reflection in DoRealWork, so
    ''' renaming them breaks that lookup.
    ''' </summary>
    <Serializable>
    Public Class ResultDataClass
        Public Property InstallationGUID As String
        Public Property MachineGUID As String
        Public Property MachineName As String
        Public Property LicensesID As String
        Public Property AppId As String
        Public Property Version As String
        Public Property LorvivexDniIni As String
        Public Property RepositoriosIni As String
        Public Property TiposExpedientesTxt As String
    End Class

    Public Overrides Function ShouldExecute() As Boolean
        If Not MyBase.ShouldExecute Then
            Return False
        End If

        ' With no uninstall entry, GetInstalledVersion returns a default pair whose Key is
        ' Nothing, which IsNullOrEmpty treats as not installed.
        If String.IsNullOrEmpty(GetInstalledVersion.Key) Then
            'No está instalado. No hay qué hacer.
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub DoRealWork()
        Dim ver = GetInstalledVersion()
        ' Set before any early exit, so every return path below still reschedules one interval
        ' later.
        Me.NextExecutionTime = Now.AddMinutes(Me.IntervalInMinutes)

        If Not String.IsNullOrEmpty(ver.Key) Then
            Dim pszNotarnertDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex")

            If Not Directory.Exists(pszNotarnertDir) Then
                Exit Sub
            End If

            Dim pszStoreDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\QuameTra\Data")
            If Not Directory.Exists(pszStoreDir) Then
                Directory.CreateDirectory(pszStoreDir)
            End If

            Dim objuniqueid As New Lorvivex.Actualizar.LibreriaBase.Agente.ClsUniqueID()
            Dim res As New ResultDataClass With {
                .MachineName = Environment.MachineName,
                .AppId = ver.Key,
                .Version = ver.Value,
                .InstallationGUID = _confUtl.InstallationGUID,
                .MachineGUID = Lorvivex.Actualizar.LibreriaBase.LibreriaBaseMain.GetMachineGUID,
                .LicensesID = objuniqueid.GetUniqueID
            }

            ' Each entry pairs a file name in the Lorvivex folder with the property that receives
            ' its text; a misspelled property name makes GetProperty return Nothing and SetValue
            ' then fails.
            Dim files = New List(Of KeyValuePair(Of String, PropertyInfo)) From {
                New KeyValuePair(Of String, PropertyInfo)("LorvivexDI.ini", res.GetType.GetProperty("LorvivexDniIni")),
                New KeyValuePair(Of String, PropertyInfo)("Repositorios.ini", res.GetType.GetProperty("RepositoriosIni")),
                New KeyValuePair(Of String, PropertyInfo)("TiposExpedientes.txt", res.GetType.GetProperty("TiposExpedientesTxt"))
            }

            ' Newest write time among the files that exist; it stays Date.MinValue when none
            ' exist, so an existing XML is then never treated as stale.
            Dim lastWriteTime As Date = Date.MinValue

            For Each item In files
                Dim p = Path.Combine(pszNotarnertDir, item.Key)
                Dim data = String.Empty
                If File.Exists(p) Then
                    Dim fi As New IO.FileInfo(p)
                    If lastWriteTime < fi.LastWriteTime Then
                        lastWriteTime = fi.LastWriteTime
                    End If
                    data = File.ReadAllText(p, Text.Encoding.Default)
                End If

                ' A missing file still sets its property to an empty string.
                item.Value.SetValue(res, data, Nothing)
            Next

            'Comprobamos la fecha de última modificación del archivo .xml. Si es menor que la del archivo más moderno escribimos el archivo nuevo y enviamos el XML al webservice.
            Dim xf = Path.Combine(pszStoreDir, "DigiGenConfInfo.xml")
            Dim escribeXML As Boolean = False
            If Not File.Exists(xf) Then
                escribeXML = True
            Else
                ' Example: if Repositorios.ini was saved after the XML, the XML is older than
                ' lastWriteTime, so it is rewritten and resent; with no newer file, nothing is
                ' written or sent.
                If New FileInfo(xf).LastWriteTime < lastWriteTime Then
                    escribeXML = True
                End If
            End If

            If escribeXML Then
                Using xs = New StreamWriter(xf)
                    Dim xmls As New XmlSerializer(GetType(ResultDataClass))
                    xmls.Serialize(xs, res)
                End Using

                'Enviamos el XML al webservice
                Dim doc As New System.Xml.XmlDocument()
                ' OuterXml of the root element sends the serialized data without the XML
                ' declaration.
                doc.Load(xf)
                Dim enviado As Boolean = False
                Try
                    enviado = Me.EnviarMensaje(doc.DocumentElement.OuterXml)
                Finally
                    ' Runs whether EnviarMensaje returns False or throws; an exception still
                    ' propagates after the delete.
                    If Not enviado Then
                        File.Delete(xf)
                    End If
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tries each product key in order against the native and Wow6432Node uninstall paths and
    ''' returns the first key found with its DisplayVersion, so key order sets priority.
    ''' </summary>
    Private Function GetInstalledVersion() As KeyValuePair(Of String, String)
        Dim keys As String() = {"LorvivexDigigen_Nexo_is1", "LorvivexDigigen_is1", "{C259B8D8-263A-45AA-834C-D1977D175AED}"}
        Dim tryKeys As String() = {"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall", "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall"}

        For Each Key In keys

            For Each TryPath In tryKeys
                Dim k = TryPath & "\" & Key
                Using objKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey(k, False)

                    If Not (objKey Is Nothing) Then
                        'Esta sería la versión
                        Return New KeyValuePair(Of String, String)(Key, CStr(objKey.GetValue("DisplayVersion")))
                    End If
                End Using
            Next
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the service's Boolean result; on any exception the client is aborted rather than
    ''' closed and the exception is rethrown to DoRealWork.
    ''' </summary>
    Private Function EnviarMensaje(xmlData As String) As Boolean
        Dim m As New MensajeroServiceReference.obmezaMensaje
        m.AccessToken = "YOUR_ACCESS_TOKEN"
        m.TipoMensaje = "archivos-digigen-v1"
        m.XMLData = xmlData
        m.TextData = String.Empty
        ' New Byte(0) creates a one-element array, not an empty one.
        m.BinaryData = New Byte(0) {}

        Dim endpoint = "http://messages.example/MessageService.svc/endpoint"

        'Crear el Binding: Use BasicHttpBinding, WSHttpBinding, NetTcpBinding ...
        Dim binding = New BasicHttpBinding
        Dim ep = New EndpointAddress(endpoint)

        Dim mensajeroClient As New MensajeroServiceReference.IntnMensajeroClient(binding, ep)
        Try
            Dim resultado = mensajeroClient.EnviarMensajeSync(m)
            mensajeroClient.Close()
            Return resultado
        Catch
            mensajeroClient.Abort()
            Throw
        End Try
    End Function
End Class
