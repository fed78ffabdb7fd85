' Manages a set of plugin connectors loaded from assemblies and sends each operation (login,
' logout, document upload, folder upload, search) to them through reflection, folding their
' individual results into one integer code. Callers first run CargarConfiguracion with a valid use
' code and a consumer name. That call sets the per-consumer configuration folder, loads the shared
' function lists and restores connectors recorded in Propiedades.xml or found in the plugin
' folder. A LoginUsuario or LogOut call then fixes Conectores_Sesion, the subset of connectors
' that the document and search calls work on. Positive codes are failures, negative codes are
' warnings, 0 is success and 500 means free text, whose message is kept in m_UltimaExcepcion;
' every upload is also logged to EnvioDocumentos.xml with one result per connector.
Imports PririLia
Imports GartaRia
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Xml
Imports System.Reflection


''' <summary>
''' The ComClass attribute exposes the public members of this class to COM under the three ids
''' declared below, so COM callers see the same integer return codes as .NET callers.
''' </summary>
<ComClass(CGestPlug.ClassId, CGestPlug.InterfaceId, CGestPlug.EventsId)> Public Class CGestPlug

    Public Const ClassId As String = "e1746eed-80fa-4ea3-ae78-77869e54e330"
    Public Const InterfaceId As String = "b2f267a3-ed27-4e8e-b500-2fe70ad73678"
    Public Const EventsId As String = "eb2650ed-2ef3-4a90-aafd-e64c659e1755"

    ''' <summary>
    ''' The members take the default values 0 to 5 in order, so OTRO is 0 and PDF is 3;
    ''' CargarDocumento and CargarCarpetaDocumentos pass them to plugins as plain integers through
    ''' CInt.
    ''' </summary>
    <Guid("DF15CCAD-3FA4-4634-9A3D-D2533AEC06E2")> Public Enum ETipoDocumento
        OTRO
        FACTURAE
        XML_DIGIFACTIN
        PDF
        PDF_FIRMADO
        ZIP_PDF_XML
    End Enum

#Region "Variables"
#Region "Excepciones"
    ''' <summary>
    ''' Holds the message for the most recent non-zero code; it is cleared each time it is read
    ''' through UltimaExcepcion.
    ''' </summary>
    Private m_UltimaExcepcion As String
    ''' <summary>
    ''' The array index equals the positive error code, so Excepciones(7) is the text for code 7;
    ''' the leading number in each text repeats that index.
    ''' </summary>
    Private Excepciones As String() = {"000 - Éxito", _
                                  "001 - Código No Correcto", _
                                  "002 - No se ha introducido el nombre de la herramienta que está utlizando esta DLL", _
                                  "003 - La librería que se intenta conectar no contiene la interfaz mínima para realizar las llamadas", _
                                  "004 - No se ha introducido ningún ensamblado", _
                                  "005 - El ensamblado introducido no tiene la interfaz correcta", _
                                  "006 - No se ha ha podido llevar a cabo esta función en ninguno de los conectores asociados", _
                                  "007 - No está disponible la ruta del documento", _
                                  "008 - No se ha encontrado conector asociado con esa ruta", _
                                  "009 - No se puede llevar a cabo la función porque no existen conectores cargados", _
                                  "010 - No se puede llevar a cabo la función porque no se ha logeado ningún usuario", _
                                  "011 - No está disponible la ruta de la carpeta", _
                                  "012 - El parametro introducido no se corresponde con un conector", _
                                  "013 - No se ha podido establecer la propiedad adecuadamente"}
    ''' <summary>
    ''' The index is the negated warning code: a method returning -3 stores Advertencias(3). Index 0
    ''' is shared with success.
    ''' </summary>
    Private Advertencias As String() = {"000 - Éxito", _
                                  "001 - Se ha conectado una librería con funcionalidad básica", _
                                  "002 - Conector cargado con anterioridad", _
                                  "003 - Algunos conectores han dado excepción para esta función", _
                                  "004 - Todos los conectores han mostrado advertencias para esta función", _
                                  "005 - Algunos conectores han mostrado advertencias para esta función", _
                                  "006 - No existen conectores cargados", _
                                  "007 - Algunos conectores pasados por parámetros no se encuentran cargados"}

#End Region
    ''' <summary>
    ''' Set only by CargarConfiguracion when the use code matches, and never reset afterwards;
    ''' nearly every public method returns code 1 while it is False.
    ''' </summary>
    Private bDllCargada As Boolean
    ''' <summary>
    ''' Starts as the base folder under the user's roaming application data; CargarConfiguracion
    ''' later replaces it with a per-consumer subfolder, and every config and log path in this class
    ''' is built from it.
    ''' </summary>
    Private DirectorioConfiguracion As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\GestPlug 1.0")
    Private m_Consumidor As String
    ''' <summary>
    ''' The connectors that the current session works on. LoginUsuario and LogOut fill it, and
    ''' CargarDocumento, CargarCarpetaDocumentos and buscarDocumento return -6 while it is still
    ''' Nothing.
    ''' </summary>
    Private Conectores_Sesion As CConector()
#End Region

    ''' <summary>
    ''' The folder and registry value are only written when the base folder does not exist yet; a
    ''' registry failure is logged and does not stop construction.
    ''' </summary>
    Public Sub New()
        If Not Directory.Exists(DirectorioConfiguracion) Then
            M_Arrays.CreaRuta(DirectorioConfiguracion)
            Try
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\GestPlug 1.0", "CONFIGPATH", DirectorioConfiguracion, Microsoft.Win32.RegistryValueKind.String)
            Catch ex As Exception
                M_UtlConfiguracion.Log(ex)
            End Try
        End If
    End Sub

#Region "Funciones/Rutinas Auxiliares"

    ''' <summary>
    ''' Reads and clears in one step: the Finally runs after the return value is captured, so a
    ''' second read right after the first gives an empty string.
    ''' </summary>
    ReadOnly Property UltimaExcepcion() As String
        Get
            Try
                UltimaExcepcion = m_UltimaExcepcion
            Finally
                m_UltimaExcepcion = ""
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Maps a code back to its text: 500 returns the free-text message (and clears it), positive
    ''' codes index Excepciones and zero or negative codes index Advertencias by negation, for
    ''' example -5 gives Advertencias(5). Valid inputs are therefore 500, 1 to 13 and 0 to -7.
    ''' </summary>
    Public Function CasoExcepcion(ByVal Codigo As Integer) As String
        If Codigo = 500 Then
            Return UltimaExcepcion
        ElseIf Codigo > 0 Then
            Return Excepciones(Codigo)
        Else
            Return Advertencias(-Codigo)
        End If
    End Function
    ''' <summary>
    ''' Reverse lookup by full message text, only against Excepciones. "007 - No está disponible la
    ''' ruta del documento" returns 7. Null or empty text returns 0. Any other text is stored as the
    ''' last exception and 500 is returned, so CasoExcepcion(500) gives the text back.
    ''' </summary>
    Public Function CasoExcepcion(ByVal strExcepcion As String) As Integer
        Dim Indice As Integer
        If String.IsNullOrEmpty(strExcepcion) Then
            Return 0
        Else
            Indice = Array.IndexOf(Excepciones, strExcepcion)
            If Indice > -1 Then
                Return Indice
            Else
                m_UltimaExcepcion = strExcepcion
                Return 500
            End If
        End If
    End Function

    Public ReadOnly Property Consumidor() As String
        Get
            Return m_Consumidor
        End Get
    End Property

    Private Const C_CARPETA_PLUGINS As String = "CarpetaPlugins"
    Private m_CarpetaPlugin As String
    ''' <summary>
    ''' The value is persisted under CarpetaPlugins in the configuration folder before the field
    ''' changes; if writing throws, the field keeps its old value and no error is reported.
    ''' </summary>
    Public Property CarpetaPlugin() As String
        Get
            Return m_CarpetaPlugin
        End Get
        Set(ByVal value As String)
            Try
                M_UtlConfiguracion.ColocarPropConfig(DirectorioConfiguracion, C_CARPETA_PLUGINS, value)
                m_CarpetaPlugin = value
            Catch
            End Try
        End Set
    End Property

    ''' <summary>
    ''' True once CargarConfiguracion has accepted the use code.
    ''' </summary>
    ReadOnly Property ConfiguracionCargada() As Boolean
        Get
            Return bDllCargada
        End Get
    End Property
    ''' <summary>
    ''' Must be called before anything else. An empty consumer returns 2. A wrong use code returns 1
    ''' only while the class has not already been unlocked. When every step runs, the function ends
    ''' without a Return and gives the default 0. Exceptions are logged and also end with 0.
    ''' </summary>
    Public Function CargarConfiguracion(ByVal CodigoUso As String, ByVal Consumidor As String) As Integer
        Try

            If String.IsNullOrEmpty(Consumidor) Then
                m_UltimaExcepcion = Excepciones(2)
                Return 2
            End If
            ' Only this exact use code sets the flag. Because the flag is never cleared, a later
            ' call with any other code still passes the check below.
            If CodigoUso = "{CODIGO_USO_PLACEHOLDER}" Then bDllCargada = True
            If Not bDllCargada Then
                m_UltimaExcepcion = Excepciones(1)
                Return 1
            End If
            ' The consumer name becomes a subfolder of the base configuration folder, so each
            ' consumer has its own Propiedades.xml, plugin list and send log.
            DirectorioConfiguracion = M_Arrays.CreaRuta(Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\GestPlug 1.0"), Consumidor))
            m_Consumidor = Consumidor
            ' Runs before connectors load, because AddConector copies
            ' MG_FenbeNia.m_Funciones_Basicas and m_Funciones_Avanzadas into each new connector.
            MG_FenbeNia.CargarFunciones()
            ' The plugin folder is read from the consumer's configuration before CargarConectores,
            ' which scans that folder.
            m_CarpetaPlugin = M_UtlConfiguracion.ObtenerPropConfig(DirectorioConfiguracion, C_CARPETA_PLUGINS)
            CargarConectores()
        Catch ex As Exception
            M_UtlConfiguracion.Log(DirectorioConfiguracion, ex)
        End Try
    End Function

#End Region

#Region "Gestión Conectores"

    Private Const C_ENSAMBLADOS_CARGADOS As String = "ensamblados"
    ''' <summary>
    ''' Every connector known to this instance, grown one slot at a time by CargarConectores and
    ''' AddConector and compacted by EliminarConector.
    ''' </summary>
    Private ConectoresCargados() As CConector
    ''' <summary>
    ''' Rebuilds ConectoresCargados from the entries under the PROPIEDAD named ensamblados, then
    ''' adds any DLL in the plugin folder that is not already recorded there.
    ''' </summary>
    Private Sub CargarConectores()
        Dim rutaXML As String
        Dim Configuracion As New XmlDocument()
        Dim dll As XmlNodeList
        Dim ex As Exception
        Dim i As Integer
        Try
            rutaXML = Path.Combine(DirectorioConfiguracion, "Propiedades.xml")
            ' A missing or unreadable Propiedades.xml exits the whole routine, so the plugin
            ' folder scan further down also runs only when that file loads.
            If Not File.Exists(rutaXML) Then Exit Sub
            Try
                Configuracion.Load(Path.Combine(DirectorioConfiguracion, "Propiedades.xml"))
            Catch ex
                Call M_UtlConfiguracion.Log(ex)
                Exit Sub
            End Try
            dll = Configuracion.DocumentElement.SelectNodes("//PROPIEDAD[@name='" & C_ENSAMBLADOS_CARGADOS & "']/*")
            If dll.Count > 0 Then
                i = 0
                For Each Conector As XmlNode In dll
                    Try
                        ' The array grows before each connector is built, so a failing CConector
                        ' constructor leaves an empty trailing slot behind.
                        ReDim Preserve ConectoresCargados(i)
                        ConectoresCargados(i) = New CConector(DirectorioConfiguracion, Conector)
                        i += 1
                    Catch ex
                        ' Shrinks the array back to i elements, dropping the slot for the failed
                        ' entry; when the first entry fails, i - 1 is -1 and the array becomes
                        ' empty rather than Nothing.
                        ReDim Preserve ConectoresCargados(i - 1)
                        Call M_UtlConfiguracion.Log(DirectorioConfiguracion, ex.ToString)
                    End Try
                Next
            End If
        Catch ex
            Call M_UtlConfiguracion.Log(DirectorioConfiguracion, ex)
        End Try
        'Ambiente estandarizado
        Try
            If Not String.IsNullOrEmpty(m_CarpetaPlugin) Then
                If Directory.Exists(m_CarpetaPlugin) Then
                    ' Each DLL is checked and added on its own; failures from a single file are
                    ' swallowed so the rest of the folder is still processed.
                    For Each arc As String In Directory.GetFiles(m_CarpetaPlugin, "*.dll")
                        ' A file named PririLia.dll, in any letter case, is never treated as a
                        ' plugin.
                        If Path.GetFileNameWithoutExtension(arc).ToUpper = "PRIRILIA" Then Continue For
                        Try
                            If Configuracion Is Nothing Then Continue For
                            ' Skips DLLs whose full path already appears as a valor attribute
                            ' under the ensamblados entries, because those were restored above;
                            ' AddConector also rejects paths that are already loaded.
                            Dim cond As XmlNode = Configuracion.DocumentElement.SelectSingleNode("//PROPIEDAD[@name='" & C_ENSAMBLADOS_CARGADOS & "']/*/PROPIEDAD[@valor='" & arc & "']")
                            If cond IsNot Nothing Then Continue For
                            AddConector(arc)
                        Catch
                        End Try
                    Next
                End If
            End If
        Catch ex
            Call M_UtlConfiguracion.Log(DirectorioConfiguracion, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only validates the folder and persists it under CarpetaPlugins. The folder is scanned the
    ''' next time CargarConectores runs. On success the function ends without a Return, which gives
    ''' 0.
    ''' </summary>
    Public Function AddCarpetaPlugin(ByVal dirCarpetaPlugin As String) As Integer
        Try
            If Not bDllCargada Then
                m_UltimaExcepcion = Excepciones(1)
                Return 1
            ElseIf Not Directory.Exists(dirCarpetaPlugin) Then
                m_UltimaExcepcion = Excepciones(11)
                Return 11
            ElseIf Not M_UtlConfiguracion.ColocarPropConfig(Me.DirectorioConfiguracion, C_CARPETA_PLUGINS, dirCarpetaPlugin) Then
                m_UltimaExcepcion = Excepciones(13)
                Return 13
            End If
        Catch ex As Exception
            Call M_UtlConfiguracion.Log(DirectorioConfiguracion, ex)
        End Try
    End Function

    ''' <summary>
    ''' Loads one plugin assembly and, on success or warning, records it in memory and in the
    ''' configuration so that CargarConectores restores it next time. It returns the CargarDLL code,
    ''' -2 for a path already loaded, 4 for a missing file and 500 when an exception is thrown.
    ''' </summary>
    Public Function AddConector(ByVal RutaEnsamblado As String) As Integer
        Dim nCount As Integer
        If Not bDllCargada Then
            m_UltimaExcepcion = Excepciones(1)
            Return 1
        Else
            'Verificamos si ya está cargado
            If Not IsNothing(ConectoresCargados) AndAlso ConectoresCargados.Length > 0 Then
                For Each Conec As CConector In ConectoresCargados
                    ' The duplicate check ignores letter case and surrounding spaces and runs
                    ' before the empty or missing path checks, so a known path returns -2 even if
                    ' the file has since been deleted.
                    If Conec.Ruta.ToLower.Trim = RutaEnsamblado.ToLower.Trim Then
                        m_UltimaExcepcion = Advertencias(2)
                        Return -2
                    End If
                Next
            End If
            Try
                If String.IsNullOrEmpty(RutaEnsamblado) Then
                    m_UltimaExcepcion = Excepciones(4)
                    Return 4
                ElseIf Not File.Exists(RutaEnsamblado) Then
                    m_UltimaExcepcion = Excepciones(4)
                    Return 4
                Else
                    Dim LibreriaDLL As New CConector
                    ' Each connector receives the shared function lists that
                    ' MG_FenbeNia.CargarFunciones filled during CargarConfiguracion.
                    LibreriaDLL.Funciones_Basicas = MG_FenbeNia.m_Funciones_Basicas
                    LibreriaDLL.Funciones_Avanzadas = MG_FenbeNia.m_Funciones_Avanzadas
                    ' Turns the path into a folder name: C:\Plugins\Foo.dll becomes
                    ' C:_Plugins_Foo.dll, then C__Plugins_Foo.dll, then C__Plugins_Foo. The ".dll"
                    ' replacement is case-sensitive, so a ".DLL" suffix stays in the name.
                    Dim tmp As String = RutaEnsamblado.Replace("\", "_").Replace(":", "_").Replace(".dll", "")
                    ' Keeps only the last 128 characters, the end of the path where the file name
                    ' sits.
                    If tmp.Length > 128 Then tmp = tmp.Substring(tmp.Length - 128)
                    LibreriaDLL.DirectorioConfiguracion = M_Arrays.CreaRuta(Path.Combine(DirectorioConfiguracion, tmp))
                    ' Positive results are failures and leave the connector out. Zero or negative
                    ' results are kept.
                    Dim OkExcepcion As Integer = LibreriaDLL.CargarDLL(RutaEnsamblado)
                    If OkExcepcion > 0 Then
                        If OkExcepcion = 500 Then
                            m_UltimaExcepcion = LibreriaDLL.UltimaExcepcion
                        Else
                            ' A positive code outside the Excepciones table raises an exception
                            ' here, which is swallowed, so the code is still returned but the last
                            ' exception text is not updated.
                            Try
                                m_UltimaExcepcion = Excepciones(OkExcepcion)
                            Catch
                            End Try
                        End If
                        Return OkExcepcion
                    Else
                        nCount = 0
                        If Not IsNothing(ConectoresCargados) Then nCount = ConectoresCargados.Length
                        ' Appends the new connector at index nCount, which is 0 when the array was
                        ' still Nothing.
                        ReDim Preserve ConectoresCargados(nCount)
                        ConectoresCargados(nCount) = LibreriaDLL
                        ' Stores the connector under ensamblados with the flattened name as key
                        ' and its Ruta as the ruta child. These are the entries CargarConectores
                        ' restores and EliminarConector removes.
                        M_UtlConfiguracion.ColocarPropConfig(DirectorioConfiguracion, tmp, _
                                                                    New String() {C_ENSAMBLADOS_CARGADOS, tmp})
                        M_UtlConfiguracion.ColocarPropConfig(DirectorioConfiguracion, LibreriaDLL.Ruta, _
                                                                    New String() {C_ENSAMBLADOS_CARGADOS, tmp, "ruta"})
                        ' A negative CargarDLL result is still returned to the caller, with the
                        ' matching warning text, after the connector has been registered.
                        If OkExcepcion < 0 Then
                            m_UltimaExcepcion = Advertencias(-OkExcepcion)
                        End If
                        Return OkExcepcion
                    End If
                End If
            Catch ex As Exception
                m_UltimaExcepcion = ex.Message
                Return 500
            End Try
        End If
    End Function

    ''' <summary>
    ''' Stores credentials in every loaded connector when Conector is null or empty. Otherwise it
    ''' stores them only in connectors whose Ruta equals Conector exactly, letter case included.
    ''' With three connectors and an empty Conector, the user is saved three times and 0 is
    ''' returned.
    ''' </summary>
    Public Function AddUsuarioConector(ByVal CodUsuario As String, ByVal Usuario As String, _
                                         ByVal Dominio As String, ByVal Password As String, _
                                         ByVal Conector As String) As Integer
        Dim Escrito As Boolean
        If Not bDllCargada Then
            m_UltimaExcepcion = Excepciones(1)
            Return 1
        ElseIf IsNothing(Me.ConectoresCargados) Then
            m_UltimaExcepcion = Excepciones(9)
            Return 9
        Else
            For Each mConector As CConector In Me.ConectoresCargados
                If mConector Is Nothing Then Continue For
                If String.IsNullOrEmpty(Conector) OrElse mConector.Ruta = Conector Then
                    mConector.GuardarUsuario(CodUsuario, Usuario, Dominio, Password)
                    Escrito = True
                End If
            Next
            ' Code 8 means no connector took the user: either the path matched none, or every slot
            ' was Nothing.
            If Not Escrito Then
                m_UltimaExcepcion = Excepciones(8)
                Return 8
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Accepts either a path string, matched against Ruta without regard to letter case, or a
    ''' CConector instance. Any other Valor returns 12, and a null item or value returns 4.
    ''' </summary>
    Public Function EliminarConector(ByVal itConector As CItem) As Integer
        If IsNothing(itConector) OrElse IsNothing(itConector.Valor) Then
            m_UltimaExcepcion = Excepciones(4)
            Return 4
        End If
        Dim Conector As CConector = Nothing
        If TypeOf itConector.Valor Is String Then
            For Each mConector As CConector In Me.ConectoresCargados
                If mConector.Ruta.ToLower = DirectCast(itConector.Valor, String).ToLower Then
                    Conector = mConector
                    Exit For
                End If
            Next
            If Conector Is Nothing Then
                m_UltimaExcepcion = Excepciones(8)
                Return 8
            End If
        ElseIf TypeOf itConector.Valor Is CConector Then
            Conector = itConector.Valor
        Else
            m_UltimaExcepcion = Excepciones(12)
            Return 12
        End If
        Return EliminarConector(Conector)
    End Function

    ''' <summary>
    ''' Removes a connector from memory and from Propiedades.xml. Failures in the XML step are
    ''' logged but still return 0; only a failure while scanning the array returns 500.
    ''' </summary>
    Public Function EliminarConector(ByVal Conector As CConector) As Integer
        Try
            Dim Ident As Integer = 0
            Dim strRuta As String = Conector.Ruta
            For Each mConector As CConector In Me.ConectoresCargados
                ' Clears every slot holding the same instance or the same path regardless of
                ' letter case, so duplicates with equal paths all go.
                If mConector Is Conector OrElse mConector.Ruta.ToLower = Conector.Ruta.ToLower Then Me.ConectoresCargados(Ident) = Nothing
                Ident = Ident + 1
            Next
            ' The array is resized to the bound that EliminarNulos returns after it has processed
            ' the cleared slots.
            ReDim Preserve Me.ConectoresCargados(M_Arrays.EliminarNulos(Me.ConectoresCargados))

            Dim xDoc As New XmlDocument, rutaConfig As String
            Try
                rutaConfig = Path.Combine(DirectorioConfiguracion, "Propiedades.xml")
                xDoc.Load(Path.Combine(DirectorioConfiguracion, "Propiedades.xml"))
                ' Finds the ensamblados child that has a PROPIEDAD child whose valor is the
                ' connector path, the ruta entry AddConector writes. The file is saved even when
                ' no such node exists.
                Dim ConectorEnsamblado As XmlNode = xDoc.DocumentElement.SelectSingleNode("//PROPIEDAD[@name='" & C_ENSAMBLADOS_CARGADOS & _
                                                                                             "']/PROPIEDAD[PROPIEDAD[@valor='" & strRuta & "' ]]")
                If ConectorEnsamblado IsNot Nothing Then xDoc.DocumentElement.SelectSingleNode("//PROPIEDAD[@name='" & C_ENSAMBLADOS_CARGADOS & "']").RemoveChild(ConectorEnsamblado)
                xDoc.Save(rutaConfig)
            Catch ex As Exception
                Call M_UtlConfiguracion.Log(DirectorioConfiguracion, ex)
            End Try
        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Return 500
        End Try
        Return 0
    End Function

#End Region

#Region "Rutinas que afectan a los Conectores"

    ''' <summary>
    ''' Merges the stored users of every loaded connector into Usuarios, keyed by CodUusuario. The
    ''' first connector that has a code wins. Items already in the collection before the call also
    ''' block duplicates.
    ''' </summary>
    Public Function UsuariosAsociados(ByRef Usuarios As ColItem) As Integer
        Try
            If Not bDllCargada Then
                m_UltimaExcepcion = Excepciones(1)
                Return 1
            ElseIf IsNothing(Me.ConectoresCargados) Then
                m_UltimaExcepcion = Excepciones(9)
                Return 9
            End If
            Dim nOk As Integer = 0
            If IsNothing(Usuarios) Then Usuarios = New ColItem
            For Each Conector As CConector In ConectoresCargados
                ' CargarUsuarios runs for each connector before its Usuarios array is read, so the
                ' list reflects the stored data at call time.
                Conector.CargarUsuarios()
                If Conector.Usuarios Is Nothing OrElse Conector.Usuarios.Length = 0 Then Continue For
                For Each Usuario As CUsuario In Conector.Usuarios
                    Dim Agregar As Boolean = True
                    For Each Item As CItem In Usuarios
                        If Item.Texto = Usuario.CodUusuario Then
                            Agregar = False
                            Exit For
                        End If
                    Next
                    If Agregar Then Usuarios.Add(New CItem(Usuario.CodUusuario, Usuario))
                Next
            Next
        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Return 500
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Appends one item per loaded connector, with the file name without extension as text and the
    ''' CConector as value. Existing items are not cleared or checked for duplicates.
    ''' </summary>
    Public Function ConectoresAsociados(ByRef Conectores As ColItem) As Integer
        If Not bDllCargada Then
            m_UltimaExcepcion = Excepciones(1)
            Return 1
        ElseIf IsNothing(Me.ConectoresCargados) Then
            m_UltimaExcepcion = Excepciones(9)
            Return 9
        End If
        Dim nOk As Integer = 0
        If IsNothing(Conectores) Then Conectores = New ColItem
        For Each Conector As CConector In ConectoresCargados
            Conectores.Add(New CItem(Path.GetFileNameWithoutExtension(Conector.Ruta), Conector))
        Next
        Return 0
    End Function

    ''' <summary>
    ''' bContenido is True when any loaded connector's Ruta equals RutaConector, ignoring letter
    ''' case; unlike AddConector, spaces are not trimmed.
    ''' </summary>
    Public Function ContieneConector(ByVal RutaConector As String, ByRef bContenido As Boolean) As Integer
        If Not bDllCargada Then
            m_UltimaExcepcion = Excepciones(1)
            Return 1
        ElseIf IsNothing(Me.ConectoresCargados) Then
            m_UltimaExcepcion = Excepciones(9)
            Return 9
        End If
        bContenido = False
        For Each Conector As CConector In ConectoresCargados
            If Conector.Ruta.ToLower = RutaConector.ToLower Then bContenido = True
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Plugin results follow this convention: greater than 0 is failure, less than 0 means it ran
    ''' with an error message, and 0 is success. Connectors with no stored user or no Tipo still
    ''' count in num but in neither tally. An empty array gives num = nFallos = 0 and returns 6.
    ''' </summary>
    Private Function LoginUsuario(ByVal Ensamblados() As CConector, ByVal CodUsuario As String) As Integer
        Dim num As Integer, nFallos As Integer, nAvisos As Integer
        Dim Conector As CConector
        Dim Usuario As String
        Dim Dominio As String
        Dim Password As String
        For Each Conector In Ensamblados
            If Not IsNothing(Conector) AndAlso Not IsNothing(Conector.Tipo) Then
                ' Only connectors for which a user is stored under CodUsuario (result 0) take
                ' part; the output parameters are filled by CargarUsuario.
                If Conector.CargarUsuario(CodUsuario, Usuario, Dominio, Password) = 0 Then
                    Dim Argumentos As Object() = New Object() {Me.Consumidor, Dominio, Usuario, Password}
                    ' Calls the plugin's public LoginUsuario(consumer, domain, user, password)
                    ' declared on its own type; its return value is taken as the integer result
                    ' code.
                    Conector.SalidaFuncion = Conector.Tipo.InvokeMember("LoginUsuario", _
                                BindingFlags.InvokeMethod Or BindingFlags.Instance Or _
                                BindingFlags.DeclaredOnly Or BindingFlags.Public, _
                                Nothing, Conector.Objeto, Argumentos)
                    If Conector.SalidaFuncion > 0 Then
                        nFallos += 1
                    ElseIf Conector.SalidaFuncion < 0 Then
                        nAvisos += 1
                    End If
                    ' A warning still counts as logged in, and CargarDocumento and buscarDocumento
                    ' check this flag before calling a plugin.
                    Conector.bUsuarioLogeado = (Conector.SalidaFuncion <= 0)
                End If
            End If
            num += 1
        Next
        ' Failures are checked before warnings. With three connectors where one fails and two
        ' warn, nFallos is 1, not 3, so -3 is returned and the warnings are not reported.
        If nFallos = num Then  'Fracasada la función en todos los casos
            m_UltimaExcepcion = Excepciones(6)
            Return 6
        ElseIf nFallos > 0 Then   'Fracasada al menos en un caso
            m_UltimaExcepcion = Advertencias(3)
            Return -3
        ElseIf nAvisos = num Then 'Ejecutada pero con mensaje de error en todos los casos
            m_UltimaExcepcion = Advertencias(4)
            Return -4
        ElseIf nAvisos > 0 Then   'Ejecutada pero con mensaje de error en al menos un caso
            m_UltimaExcepcion = Advertencias(5)
            Return -5
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Puts every loaded connector into the session, then logs them all in. This is the usual step
    ''' before CargarDocumento or BuscarDocumento.
    ''' </summary>
    Public Function LoginUsuario(ByVal CodUsuario As String) As Integer
        If Not bDllCargada Then
            m_UltimaExcepcion = Excepciones(1)
            Return 1
        ElseIf IsNothing(Me.ConectoresCargados) Then
            m_UltimaExcepcion = Advertencias(6)
            Return -6
        Else
            Conectores_Sesion = Me.ConectoresCargados
            Return LoginUsuario(Me.ConectoresCargados, CodUsuario)
        End If
    End Function
    ''' <summary>
    ''' Builds the session from the items given: string values are matched against Ruta exactly
    ''' (letter case included) and CConector values are used directly. A null or empty collection
    ''' selects all loaded connectors.
    ''' </summary>
    Public Function LoginUsuario(ByVal Conectores As ColItem, ByVal CodUsuario As String) As Integer
        Dim AvisoDev As Integer
        If Not bDllCargada Then
            m_UltimaExcepcion = Excepciones(1)
            Return 1
        ElseIf IsNothing(Me.ConectoresCargados) Then
            m_UltimaExcepcion = Excepciones(8)
            Return 8
        Else
            Dim resultado As Integer = 0
            If IsNothing(Conectores) OrElse Conectores.Count = 0 Then
                Conectores_Sesion = Me.ConectoresCargados
            Else
                Dim i As Integer = 0
                For Each item As CItem In Conectores
                    If TypeOf item.Valor Is String Then
                        For Each Conector As CConector In ConectoresCargados
                            If Conector.Ruta = CType(item.Valor, String) Then
                                ' ReDim Preserve to index i gives i + 1 slots, so after the loop
                                ' the session holds exactly the connectors resolved, in item
                                ' order.
                                ReDim Preserve Conectores_Sesion(i)
                                Conectores_Sesion(i) = Conector
                                i += 1
                                Exit For
                            End If
                        Next
                    ElseIf TypeOf item.Valor Is CConector Then
                        ReDim Preserve Conectores_Sesion(i)
                        Conectores_Sesion(i) = CType(item.Valor, CConector)
                        i += 1
                    End If
                Next
            End If
            ' If fewer connectors were resolved than items were given, -7 is reported unless the
            ' login itself returned a non-zero code. For example, 3 items with 2 matches and a
            ' clean login return -7.
            If Not IsNothing(Conectores) AndAlso Conectores_Sesion.Length < Conectores.Count Then AvisoDev = -7
            resultado = LoginUsuario(Conectores_Sesion, CodUsuario)
            ' The integer converts to Boolean, so any non-zero login code is returned as is; when
            ' both checks are zero, the function ends and returns the default 0.
            If resultado Then Return resultado
            If AvisoDev Then
                m_UltimaExcepcion = Advertencias(-AvisoDev)
                Return AvisoDev
            End If
        End If
    End Function

    ''' <summary>
    ''' Calls LogOut only on connectors still flagged as logged in; the others count in num but in
    ''' neither tally, and an empty array returns 6, as in the login tally.
    ''' </summary>
    Private Function LogOut(ByVal Ensamblados() As CConector) As Integer
        Dim num As Integer, nFallos As Integer, nAvisos As Integer
        Dim Conector As CConector
        For Each Conector In Ensamblados
            If Not IsNothing(Conector) AndAlso Not IsNothing(Conector.Tipo) AndAlso Conector.bUsuarioLogeado Then
                Conector.SalidaFuncion = Conector.Tipo.InvokeMember("LogOut", _
                                            BindingFlags.InvokeMethod Or BindingFlags.Instance Or _
                                            BindingFlags.DeclaredOnly Or BindingFlags.Public, _
                                            Nothing, Conector.Objeto, Nothing)
                If Conector.SalidaFuncion > 0 Then
                    nFallos += 1
                ElseIf Conector.SalidaFuncion < 0 Then
                    nAvisos += 1
                End If
                ' The flag stays True only when logout failed, so a later retry reaches the same
                ' connector again.
                Conector.bUsuarioLogeado = (Conector.SalidaFuncion > 0)
            End If
            num += 1
        Next
        If nFallos = num Then  'Fracasada la función en todos los casos
            m_UltimaExcepcion = Excepciones(6)
            Return 6
        ElseIf nFallos > 0 Then   'Fracasada al menos en un caso
            m_UltimaExcepcion = Advertencias(3)
            Return -3
        ElseIf nAvisos = num Then 'Ejecutada pero con mensaje de error en todos los casos
            m_UltimaExcepcion = Advertencias(4)
            Return -4
        ElseIf nAvisos > 0 Then   'Ejecutada pero con mensaje de error en al menos un caso
            m_UltimaExcepcion = Advertencias(5)
            Return -5
        Else : Return 0
        End If
    End Function
    ''' <summary>
    ''' Like the parameterless LoginUsuario, this replaces the session with all loaded connectors
    ''' before logging out.
    ''' </summary>
    Public Function LogOut() As Integer
        If Not bDllCargada Then
            m_UltimaExcepcion = Excepciones(1)
            Return 1
        ElseIf IsNothing(Me.ConectoresCargados) Then
            m_UltimaExcepcion = Advertencias(6)
            Return -6
        Else
            Conectores_Sesion = Me.ConectoresCargados
            Return LogOut(Me.ConectoresCargados)
        End If
    End Function
    ''' <summary>
    ''' Unlike the login overload, only string item values are resolved here; any other value adds
    ''' nothing and so counts toward the -7 shortfall.
    ''' </summary>
    Public Function LogOut(ByVal Conectores As ColItem) As Integer
        Dim AvisoDev As Integer
        If Not bDllCargada Then
            m_UltimaExcepcion = Excepciones(1)
            Return 1
        ElseIf IsNothing(Me.ConectoresCargados) Then
            m_UltimaExcepcion = Excepciones(8)
            Return 8
        Else
            Dim resultado As Integer = 0
            If IsNothing(Conectores) OrElse Conectores.Count = 0 Then
                Conectores_Sesion = Me.ConectoresCargados
            Else
                Dim i As Integer = 0
                For Each item As CItem In Conectores
                    If TypeOf item.Valor Is String Then
                        For Each Conector As CConector In ConectoresCargados
                            If Conector.Ruta = CType(item.Valor, String) Then
                                ReDim Preserve Conectores_Sesion(i)
                                Conectores_Sesion(i) = Conector
                                i += 1
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
            If Not IsNothing(Conectores) AndAlso Conectores_Sesion.Length < Conectores.Count Then AvisoDev = -7
            resultado = LogOut(Conectores_Sesion)
            If resultado Then Return resultado
            If AvisoDev Then
                m_UltimaExcepcion = Advertencias(-AvisoDev)
                Return AvisoDev
            End If
        End If
    End Function

    ''' <summary>
    ''' Sends one file to every connector in the session. The file is logged first, and each
    ''' connector's outcome is then appended to that log entry. Needs CargarConfiguracion, a prior
    ''' LoginUsuario or LogOut to set the session, and an existing file.
    ''' </summary>
    Private Function CargarDocumento(ByVal RutaDocumento As String, ByVal args As Object()) As Integer
        Dim ColAdjuntos As ColItem
        If Not bDllCargada Then
            m_UltimaExcepcion = Excepciones(1)
            Return 1
        ElseIf IsNothing(Conectores_Sesion) Then
            m_UltimaExcepcion = Advertencias(6)
            Return -6
        ElseIf Not File.Exists(RutaDocumento) Then
            m_UltimaExcepcion = Excepciones(7)
            Return 7
        End If
        Dim xEnvio As XmlNode
        Try
            ' The last ColItem among the arguments is taken as the attachment list; if there is
            ' none, ColAdjuntos stays Nothing.
            For Each Argumento As Object In args
                If TypeOf Argumento Is ColItem Then
                    ColAdjuntos = Argumento
                End If
            Next
        Catch
        End Try
        ' args(0) is always the document path in the public overloads. The DOCUMENTO entry is
        ' written and saved before any plugin runs, so it exists even if every plugin fails.
        xEnvio = NodoDocumentoEnviado(args(0), ColAdjuntos)
        Dim num As Integer = 0, nFallos As Integer = 0, nAvisos As Integer = 0
        For Each Conector As CConector In Conectores_Sesion
            If Not IsNothing(Conector) Then
                ' A connector that is not logged in is recorded as a failed send with a fixed
                ' message and is never called.
                If Not Conector.bUsuarioLogeado Then
                    RegistrarEnvioDocumento(xEnvio, Conector.Ruta, False, _
                                            "No se ha podido logear este usuario para este plugin")
                    nFallos += 1
                    num += 1
                    Continue For
                End If
                If Not IsNothing(Conector.Tipo) Then
                    ' The whole argument array is passed through, so the plugin method is chosen
                    ' by reflection binding on argument count and types: (path), (path,
                    ' attachments), (path, type) or (path, type, attachments).
                    Conector.SalidaFuncion = Conector.Tipo.InvokeMember("CargarDocumento", _
                                                BindingFlags.InvokeMethod Or BindingFlags.Instance Or _
                                                BindingFlags.DeclaredOnly Or BindingFlags.Public, _
                                                Nothing, Conector.Objeto, args)
                    Dim strExcepcion As String = ""
                    ' Only an exact 0 counts as success in the log, so warnings are stored with
                    ' exito 0 next to the plugin's own message text.
                    Dim bExito As Boolean = (Conector.SalidaFuncion = 0)
                    ' The plugin turns its own result code into text through MensajeExcepcion;
                    ' that text, not the class tables, goes into the send log.
                    strExcepcion = Conector.Tipo.InvokeMember("MensajeExcepcion", _
                                                BindingFlags.InvokeMethod Or BindingFlags.Instance Or _
                                                BindingFlags.DeclaredOnly Or BindingFlags.Public, _
                                                Nothing, Conector.Objeto, New Object() {Conector.SalidaFuncion})
                    RegistrarEnvioDocumento(xEnvio, Conector.Ruta, bExito, strExcepcion)
                    If Conector.SalidaFuncion > 0 Then
                        nFallos += 1
                    End If
                    If Conector.SalidaFuncion < 0 Then
                        nAvisos += 1
                    End If
                End If
            End If
            num += 1
        Next
        ' The num > 0 guards mean an empty session returns 0 here, while the login and logout
        ' tallies return 6 for empty input.
        If num > 0 AndAlso nFallos = num Then  'Fracasada la función en todos los casos
            m_UltimaExcepcion = Excepciones(6)
            Return 6
        ElseIf nFallos > 0 Then   'Fracasada al menos en un caso
            m_UltimaExcepcion = Advertencias(3)
            Return -3
        ElseIf num > 0 AndAlso nAvisos = num Then 'Ejecutada pero con mensaje de error en todos los casos
            m_UltimaExcepcion = Advertencias(4)
            Return -4
        ElseIf nAvisos > 0 Then   'Ejecutada pero con mensaje de error en al menos un caso
            m_UltimaExcepcion = Advertencias(5)
            Return -5
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Example: CargarDocumento("C:\Docs\F001.pdf") sends the single argument {path}, and the log
    ''' entry gets IdDocumento F001 unless an invoice data attachment supplies another ID.
    ''' </summary>
    Public Function CargarDocumento(ByVal RutaDocumento As String) As Integer
        Return CargarDocumento(RutaDocumento, New Object() {RutaDocumento})
    End Function
    Public Function CargarDocumento(ByVal RutaDocumento As String, ByVal ColAdjuntos As ColItem) As Integer
        Return CargarDocumento(RutaDocumento, New Object() {RutaDocumento, ColAdjuntos})
    End Function
    ''' <summary>
    ''' TipoDocumento travels to the plugin as its integer value, for example ETipoDocumento.PDF
    ''' arrives as 3.
    ''' </summary>
    Public Function CargarDocumento(ByVal RutaDocumento As String, ByVal TipoDocumento As ETipoDocumento) As Integer
        Return CargarDocumento(RutaDocumento, New Object() {RutaDocumento, CInt(TipoDocumento)})
    End Function
    Public Function CargarDocumento(ByVal RutaDocumento As String, ByVal TipoDocumento As ETipoDocumento, _
                                        ByVal ColAdjuntos As ColItem) As Integer
        Return CargarDocumento(RutaDocumento, New Object() {RutaDocumento, CInt(TipoDocumento), ColAdjuntos})
    End Function

    ''' <summary>
    ''' Unlike CargarDocumento, no send log is written, logged-in state is not checked, and
    ''' m_UltimaExcepcion is left unchanged.
    ''' </summary>
    Private Function CargarCarpetaDocumentos(ByVal RutaCarpeta As String, ByVal args As Object()) As Integer
        ' Shares the session, the guards and the tallying rules of CargarDocumento, but the tally
        ' codes below are returned without setting any text, so callers read the text through
        ' CasoExcepcion(code).
        If Not bDllCargada Then
            m_UltimaExcepcion = Excepciones(1)
            Return 1
        ElseIf IsNothing(Conectores_Sesion) Then
            m_UltimaExcepcion = Advertencias(6)
            Return -6
        ElseIf Not Directory.Exists(RutaCarpeta) Then
            m_UltimaExcepcion = Excepciones(11)
            Return 11
        End If
        Dim num As Integer = 0, nFallos As Integer = 0, nAvisos As Integer = 0
        For Each Conector As CConector In Conectores_Sesion
            If Not IsNothing(Conector) AndAlso Not IsNothing(Conector.Tipo) Then
                Conector.SalidaFuncion = Conector.Tipo.InvokeMember("CargarCarpetaDocumentos", _
                                            BindingFlags.InvokeMethod Or BindingFlags.Instance Or _
                                            BindingFlags.DeclaredOnly Or BindingFlags.Public, _
                                            Nothing, Conector.Objeto, args)
                If Conector.SalidaFuncion > 0 Then
                    nFallos += 1
                End If
                If Conector.SalidaFuncion < 0 Then
                    nAvisos += 1
                End If
            End If
            num += 1
        Next
        If num > 0 AndAlso nFallos = num Then  'Fracasada la función en todos los casos
            Return 6
        ElseIf nFallos > 0 Then   'Fracasada al menos en un caso
            Return -3
        ElseIf num > 0 AndAlso nAvisos = num Then 'Ejecutada pero con mensaje de error en todos los casos
            Return -4
        ElseIf nAvisos > 0 Then   'Ejecutada pero con mensaje de error en al menos un caso
            Return -5
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Passes {folder, pattern} to the plugin; the overload below adds the document type as an
    ''' integer.
    ''' </summary>
    Public Function CargarCarpetaDocumentos(ByVal RutaCarpeta As String, ByVal Patron As String) As Integer
        Return CargarCarpetaDocumentos(RutaCarpeta, New Object() {RutaCarpeta, Patron})
    End Function
    Public Function CargarCarpetaDocumentos(ByVal RutaCarpeta As String, ByVal Patron As String, _
                                            ByVal TipoDocumento As ETipoDocumento) As Integer
        Return CargarCarpetaDocumentos(RutaCarpeta, New Object() {RutaCarpeta, Patron, CInt(TipoDocumento)})
    End Function

    ''' <summary>
    ''' Runs OpcionesBusqueda on one connector, given by its exact Ruta or as a CConector. With
    ''' several path matches, the last one is used. The plugin receives the caller's ColItem
    ''' instance, so options reach the caller only through changes made to that collection.
    ''' </summary>
    Public Function OpcionesBusqueda(ByVal Conector As CItem, ByRef Opciones As ColItem) As Integer
        Dim Conex As CConector
        If TypeOf Conector.Valor Is String Then
            For Each cLoad As CConector In Me.ConectoresCargados
                If cLoad.Ruta = CType(Conector.Valor, String) Then Conex = cLoad
            Next
        ElseIf TypeOf Conector.Valor Is CConector Then
            Conex = CType(Conector.Valor, CConector)
        End If
        ' The connector is resolved before the configuration check; if none is found, -6 is
        ' returned.
        If Not bDllCargada Then
            m_UltimaExcepcion = Excepciones(1)
            Return 1
        ElseIf IsNothing(Conex) Then
            m_UltimaExcepcion = Advertencias(6)
            Return -6
        End If
        Dim nFallos As Integer = 0, nAvisos As Integer = 0
        If Not IsNothing(Conex) AndAlso Not IsNothing(Conex.Tipo) Then
            Conex.SalidaFuncion = Conex.Tipo.InvokeMember("OpcionesBusqueda", _
                                        BindingFlags.InvokeMethod Or BindingFlags.Instance Or _
                                        BindingFlags.DeclaredOnly Or BindingFlags.Public, _
                                        Nothing, Conex.Objeto, New Object() {Opciones})
            If Conex.SalidaFuncion > 0 Then
                nFallos += 1
            End If
            If Conex.SalidaFuncion < 0 Then
                nAvisos += 1
            End If
        End If
        ' The plugin's result is kept in SalidaFuncion, but the method returns 0 whenever a
        ' connector was found.
        Return 0
    End Function

    ''' <summary>
    ''' The last argument is always the caller's result collection. Each plugin fills it, a copy is
    ''' taken per connector, and only on an overall result of 0 is the caller's collection replaced
    ''' with one item per connector.
    ''' </summary>
    Private Function buscarDocumento(ByVal args As Object()) As Integer
        If Not bDllCargada Then
            m_UltimaExcepcion = Excepciones(1)
            Return 1
        ElseIf IsNothing(Conectores_Sesion) Then
            m_UltimaExcepcion = Advertencias(6)
            Return -6
        End If
        Dim num As Integer = 0, nFallos As Integer = 0, nAvisos As Integer = 0
        Dim Documentos As New ColItem
        For Each Conector As CConector In Conectores_Sesion
            If Not IsNothing(Conector) Then
                ' As in CargarDocumento, a connector that is not logged in counts as a failure and
                ' is skipped.
                If Not Conector.bUsuarioLogeado Then
                    nFallos += 1
                    num += 1
                    Continue For
                End If
                If Not IsNothing(Conector.Tipo) Then
                    Conector.SalidaFuncion = Conector.Tipo.InvokeMember("BuscarDocumento", _
                                                BindingFlags.InvokeMethod Or BindingFlags.Instance Or _
                                                BindingFlags.DeclaredOnly Or BindingFlags.Public, _
                                                Nothing, Conector.Objeto, args)
                    If Conector.SalidaFuncion > 0 Then
                        nFallos += 1
                    End If
                    If Conector.SalidaFuncion < 0 Then
                        nAvisos += 1
                    End If
                    Dim ColCopia As New ColItem
                    ' The same collection is handed to every plugin and not cleared between calls,
                    ' so each copy holds whatever the collection contains after that plugin's
                    ' call.
                    For Each item As CItem In CType(args(args.Length - 1), ColItem)
                        ColCopia.Add(item)
                    Next
                    Documentos.Add(New CItem(Path.GetFileNameWithoutExtension(Conector.Ruta), ColCopia))
                End If
            End If
            num += 1
        Next
        If num > 0 AndAlso nFallos = num Then  'Fracasada la función en todos los casos
            Return 6
        ElseIf nFallos > 0 Then   'Fracasada al menos en un caso
            Return -3
        ElseIf num > 0 AndAlso nAvisos = num Then 'Ejecutada pero con mensaje de error en todos los casos
            Return -4
        ElseIf nAvisos > 0 Then   'Ejecutada pero con mensaje de error en al menos un caso
            Return -5
        Else
            ' On success, with connectors A.dll and B.dll, the caller's collection ends with items
            ' "A" and "B", each holding a ColItem copy of that plugin's results. On any failure or
            ' warning it keeps whatever the plugins left in it.
            CType(args(args.Length - 1), ColItem).Clear()
            For Each c As CItem In Documentos
                CType(args(args.Length - 1), ColItem).Add(c)
            Next
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Each overload packs its search criteria followed by the result collection, so the plugin
    ''' method is chosen by argument count and types: (ID), (year, month, day) or (option, value).
    ''' </summary>
    Public Function BuscarDocumento(ByVal ID As String, ByRef DocumentosLocalizados As ColItem) As Integer
        Return buscarDocumento(New Object() {ID, DocumentosLocalizados})
    End Function
    Public Function BuscarDocumento(ByVal Anno As Integer, ByVal Mes As Integer, ByVal Dia As Integer, ByRef DocumentosLocalizados As ColItem) As Integer
        Return buscarDocumento(New Object() {Anno, Mes, Dia, DocumentosLocalizados})
    End Function
    Public Function BuscarDocumento(ByVal Opcion As String, ByVal ValorBusqueda As String, ByRef DocumentosLocalizados As ColItem) As Integer
        Return buscarDocumento(New Object() {Opcion, ValorBusqueda, DocumentosLocalizados})
    End Function

#End Region

#Region "Registro y Gestión Documentos Enviados"
    Private Const C_BASE_ENVIO As String = "EnvioDocumentos.xml"
    ''' <summary>
    ''' Adds a new DOCUMENTO entry to EnvioDocumentos.xml, saves the file and returns the live node.
    ''' RegistrarEnvioDocumento then appends connector results to the same in-memory document.
    ''' </summary>
    Private Function NodoDocumentoEnviado(ByVal DocumentoEnviado As String, ByVal ColAdjuntos As ColItem) As XmlNode
        Dim XDoc As New XmlDocument()
        Dim rutaXML As String = Path.Combine(DirectorioConfiguracion, C_BASE_ENVIO)
        If Not File.Exists(rutaXML) Then
            XDoc.LoadXml("<ENVIODOCUMENTOS />")
        Else
            Try
                XDoc.Load(rutaXML)
            Catch exlod As Exception
                Try
                    ' A log file that fails to load is renamed with a timestamp suffix and a fresh
                    ' empty log is started, so a damaged file never blocks a send.
                    File.Move(rutaXML, rutaXML & "." & Format(Now, "yyyyMMddHHmmss") & ".xml")
                Catch exmv As Exception
                    Call M_UtlConfiguracion.Log(DirectorioConfiguracion, exmv.ToString)
                End Try
                XDoc.LoadXml("<ENVIODOCUMENTOS />")
            End Try
        End If
        ' New entries are prepended, so the newest document is always the first child, which
        ' ResultadoUltimoDocEnviado relies on.
        Dim NDocumento As XmlNode = XDoc.DocumentElement.PrependChild(XDoc.CreateElement("DOCUMENTO"))
        NDocumento.Attributes.Append(XDoc.CreateAttribute("DirFichero"))
        NDocumento.Attributes("DirFichero").Value = DocumentoEnviado
        NDocumento.Attributes.Append(XDoc.CreateAttribute("IdDocumento"))
        Dim strID As String
        ' For this one consumer, the ID comes from the ORDEN_RECEPCION element of the XML file
        ' whose path is the value of the DatosFactura attachment; a missing element or a bad file
        ' is logged and the fallback below applies.
        If Me.Consumidor = "PriviTix" Then
            If Not IsNothing(ColAdjuntos) AndAlso ColAdjuntos.Count > 0 Then
                Dim ItemDatosFactura As CItem = ColAdjuntos.Item("DatosFactura")
                If Not IsNothing(ItemDatosFactura) Then
                    Try
                        Dim xDatos As New XmlDocument
                        xDatos.Load(ItemDatosFactura.Valor)
                        strID = xDatos.DocumentElement.SelectSingleNode("//RECEPTORES/RECEPTOR/EMISORES/EMISOR/FACTURAS/FACTURA/ORDEN_RECEPCION").InnerText
                    Catch ex As Exception
                        Call M_UtlConfiguracion.Log(DirectorioConfiguracion, ex.ToString)
                    End Try
                End If
            End If
        End If
        ' Fallback ID is the file name without extension, so C:\Docs\F001.pdf gives F001.
        If String.IsNullOrEmpty(strID) Then strID = Path.GetFileNameWithoutExtension(DocumentoEnviado)
        NDocumento.Attributes("IdDocumento").Value = strID
        NDocumento.Attributes.Append(XDoc.CreateAttribute("Fecha"))
        NDocumento.Attributes("Fecha").Value = Format(Now, "yyyy-MM-dd HH:mm:ss")

        If Not IsNothing(ColAdjuntos) AndAlso ColAdjuntos.Count > 0 Then
            Dim xAdjuntos As XmlNode = NDocumento.AppendChild(XDoc.CreateElement("ADJUNTOS"))
            For Each Adjunto As CItem In ColAdjuntos
                With xAdjuntos.AppendChild(XDoc.CreateElement("ADJUNTO"))
                    .Attributes.Append(XDoc.CreateAttribute("texto"))
                    .Attributes("texto").Value = Adjunto.Texto
                    .Attributes.Append(XDoc.CreateAttribute("valor"))
                    ' Each attachment's value is written as text, usually a file path, next to its
                    ' label.
                    .Attributes("valor").Value = Adjunto.Valor
                End With
            Next
        End If

        XDoc.Save(rutaXML)
        Return NDocumento
    End Function
    ''' <summary>
    ''' Appends one CONECTOR result under the document's CONECTORES child, which is created on first
    ''' use, and saves the whole owning document. The log therefore reflects partial progress after
    ''' each connector.
    ''' </summary>
    Public Sub RegistrarEnvioDocumento(ByVal NodoDocumento As XmlNode, ByVal Conector As String, _
                                        ByVal EnvioCorrecto As Boolean, ByVal Excepcion As String)
        Dim XDoc As New XmlDocument()
        Dim rutaXML As String = Path.Combine(DirectorioConfiguracion, C_BASE_ENVIO)
        ' The XmlDocument created above is replaced by the document that owns the node, so the
        ' save writes the DOCUMENTO entry together with all earlier results.
        XDoc = NodoDocumento.OwnerDocument
        Dim NConectores As XmlNode = NodoDocumento.SelectSingleNode("CONECTORES")
        If IsNothing(NConectores) Then NConectores = NodoDocumento.AppendChild(XDoc.CreateElement("CONECTORES"))
        Dim NConector As XmlNode = NConectores.AppendChild(XDoc.CreateElement("CONECTOR"))
        NConector.Attributes.Append(XDoc.CreateAttribute("nombre"))
        NConector.Attributes("nombre").Value = Conector
        NConector.Attributes.Append(XDoc.CreateAttribute("exito"))
        ' Success is stored as "1" and anything else as "0".
        NConector.Attributes("exito").Value = IIf(EnvioCorrecto, 1, 0)
        NConector.Attributes.Append(XDoc.CreateAttribute("excepcion"))
        NConector.Attributes("excepcion").Value = Excepcion

        XDoc.Save(rutaXML)

    End Sub

    ''' <summary>
    ''' Reloads the log from disk and returns its newest DOCUMENTO entry, or Nothing when no log or
    ''' no entry exists. Changes to the returned node are not saved.
    ''' </summary>
    Public Function ResultadoUltimoDocEnviado() As XmlNode
        Dim XDoc As New XmlDocument()
        Dim rutaXML As String = Path.Combine(DirectorioConfiguracion, C_BASE_ENVIO)
        If Not File.Exists(rutaXML) Then Return Nothing
        XDoc.Load(rutaXML)
        If Not XDoc.DocumentElement.HasChildNodes Then Return Nothing
        Return XDoc.DocumentElement.FirstChild
    End Function

    ''' <summary>
    ''' Returns the root ENVIODOCUMENTOS element of a fresh copy of the log, newest entry first, or
    ''' Nothing when the file does not exist.
    ''' </summary>
    Public Function DocEnviados() As XmlNode
        Dim XDoc As New XmlDocument()
        Dim rutaXML As String = Path.Combine(DirectorioConfiguracion, C_BASE_ENVIO)
        If Not File.Exists(rutaXML) Then Return Nothing
        XDoc.Load(rutaXML)
        Return XDoc.DocumentElement
    End Function
#End Region

End Class
