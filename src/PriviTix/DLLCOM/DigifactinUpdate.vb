' Checks a remote XML list for a newer release of the running assembly and launches an external
' updater for it. CheckUpdateAvailable downloads the list, deserializes it into Update objects,
' caches them in _updates and returns the first entry newer than the current file version. Update
' must run after that check: it reads the cached list, does nothing while it is Nothing, and
' otherwise starts the updater with that entry's URL and sets the global exit flag.
Imports System.Net
Imports System.IO
Imports System.Reflection
Imports System.Xml.Serialization
Imports System.Text


Namespace DLLCOM
Public Class DigifactinUpdate
    Public webUrl As String = "http://vendor.example/utilidades/digifactinv4/digifactinupdates.xml"
    Public filePathUpdater As String = "C:\Proyectos\DigiFactIn\DigiFactIn\DigifactinUpdater\DigifactinUpdater\bin\Debug\DigifactinUpdater.exe"
    Public NewVersion As Update
    Dim _updates As List(Of Update)
    ''' <summary>
    ''' Read once when the object is created, from the file version of the executing assembly.
    ''' </summary>
    Dim _actualVersion As String = GetAssemblyFileVersion()

    Private Sub StartUpdate(ByVal actualizacion As Update)
        Dim runProcess As New Process()
        ' The updater receives only the chosen entry's Url as its command line, and this method
        ' does not wait for it to exit.
        Dim newProcess As Process = Process.Start(filePathUpdater, actualizacion.Url)
        SalirDeDigiFactIn = True
    End Sub

    ''' <summary>
    ''' Wraps the text in a UTF-8 MemoryStream rewound to position 0 for XmlSerializer; the writer
    ''' is left undisposed because disposing it would also close the stream.
    ''' </summary>
    Private Function GenerateStreamFromString(ByVal s As String) As Stream
        Dim stream = New MemoryStream()
        Dim writer = New StreamWriter(stream, Encoding.UTF8)
        writer.Write(s)
        writer.Flush()
        stream.Position = 0
        Return stream
    End Function

    Public Function GetAssemblyFileVersion() As String
        Dim thisAssembly As Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim fvi As FileVersionInfo
        fvi = FileVersionInfo.GetVersionInfo(thisAssembly.Location)
        Return fvi.FileVersion
    End Function

    ''' <summary>
    ''' Comprueba si hay actualizaciones disponibles
    ''' </summary>
    ''' <returns>Un objeto de tipo Update disponible, si no hay ninguna disponible, retorna Nothing</returns>
    Public Function CheckUpdateAvailable() As Update
        ' This setting is process-wide, so it also affects every later ServicePointManager-based
        ' connection in the program.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls11
        Dim xml As String
        Using client As New WebClient()
            xml = client.DownloadString(webUrl)
        End Using
        ' The root name must match the document's DigifactinUpdates element; each child is read as
        ' an Update from its version and url attributes.
        Dim xmlSerializer As New XmlSerializer(GetType(List(Of Update)), New XmlRootAttribute("DigifactinUpdates"))
        Using stream As MemoryStream = GenerateStreamFromString(xml)
            stream.Position = 0
            _updates = CType(xmlSerializer.Deserialize(stream), List(Of Update))
            ' Entries are checked in document order and the first newer one wins. Example: current
            ' 4.0 with list [4.1, 4.2] returns 4.1.
            For Each actualizacion As Update In _updates
                If IsNewerVersion(_actualVersion, actualizacion.Version) Then
                    actualizacion.OldVersion = _actualVersion
                    Return actualizacion
                End If
            Next
        End Using
        Return Nothing
    End Function

    Friend Sub Update()
        If _updates Is Nothing Then Return
        For Each actualizacion As Update In _updates
            If IsNewerVersion(_actualVersion, actualizacion.Version) Then
                StartUpdate(actualizacion)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Compares dotted versions part by part as integers, treating missing parts as 0. Example:
    ''' 4.0.2 vs 4.0.10 gives 2 &lt; 10, so True; 4.1 vs 4.1.0 is all equal, so False. A non-numeric
    ''' part makes Integer.Parse throw.
    ''' </summary>
    Private Function IsNewerVersion(ByVal actual As String, ByVal candidate As String) As Boolean
        Dim a() As String = actual.Split("."c)
        Dim b() As String = candidate.Split("."c)
        For i As Integer = 0 To Math.Max(a.Length, b.Length) - 1
            Dim x As Integer = If(i < a.Length, Integer.Parse(a(i)), 0)
            Dim y As Integer = If(i < b.Length, Integer.Parse(b(i)), 0)
            If x <> y Then Return x < y
        Next
        Return False
    End Function
End Class

<Serializable()>
Public Class Update
    Public Property OldVersion As String
    <Xml.Serialization.XmlAttribute("version")>
    Public Property Version As String
    <Xml.Serialization.XmlAttribute("url")>
    Public Property Url As String
End Class

<Serializable()>
Public Class DigifactinUpdates
    Public Update As List(Of Update)
End Class


End Namespace
