' Keeps an invoice-reading template as an array of CZona zones, each bound to a CDatoFactura held
' in ColDatos, together with settings read from a template XML file and one PlantillaXmlV4 per
' page. The constructor works out the template path, DireccionEnDisco and RutaPlantillaActual, and
' CargarPlantillaSinInterfaz then loads the settings, builds zones and adds the required manual
' zones. ObtenerDatosOCR walks OCR text line by line, stores each line whose position matches a
' zone's OCR order on the page, and buffers the other lines as concepts that CambiarConceptos
' later joins in page order. AddZona, AddZonasCalculadas, EliminarZona and ImportesAutomaticos
' keep the zone array, the linked calculated zones and the data collection in step, while
' bCargandoPlantilla suppresses dialogs and the Guardada reset during loading.
Imports System.IO
Imports DigiFactIn.DatosAInterpretar
Imports System.Windows.Forms

Namespace DLLCOM
 ''' <summary>
 ''' ComVisible(False) keeps this class out of COM type exposure, even if the assembly is
 ''' COM-visible.
 ''' </summary>
 <System.Runtime.InteropServices.ComVisible(False)> Friend Class CPlantillaOCRSinInterfaz
#Region "Variables"
    ''' <summary>
    ''' One entry is appended each time ObtenerDatosOCR or ObtenerConceptos meets unmatched lines on
    ''' a page, so the same page can appear more than once. CambiarConceptos reads the entries in
    ''' page order and then sets the field back to Nothing.
    ''' </summary>
    Private OrdenConceptos() As SOrdConcepto
    ''' <summary>
    ''' Holds the page number and the concept text gathered from it, each line preceded by CRLF.
    ''' </summary>
    Private Structure SOrdConcepto
        Public pagina As Integer
        Public Conceptos As String
    End Structure

    ''' <summary>
    ''' Zones are addressed by array position, and loops such as obZona, ZonasEnPagina and
    ''' NumeroZonasOCRPag dereference every element. Deletion code sets slots to Nothing and then
    ''' shrinks the array again, so outside of deletion each element is expected to hold a zone.
    ''' </summary>
    Friend m_Zonas() As CZona
    Private m_Nombre As String
    Private m_DireccionEnDisco As String
    Private m_ConfiguracionXML As System.Xml.XmlDocument
    ''' <summary>
    ''' CargarZonasXmlPla appends one annotation for each page XML it loads, and nothing here clears
    ''' the collection.
    ''' </summary>
    Private m_AnotacionesImagen As New ColAnotaciones
    Private m_TipoDocumento As CTipoDocumento
    Private m_Proveedor As CProveedor
    Private m_NumDecimales As Integer
    Private m_OCRXPortapapeles As Boolean
    Private m_OCRMatricial As Boolean
    Private m_SinOCR As Boolean
    ''' <summary>
    ''' The data that the zones point at. Zones add their datum through ColDatos.Add and remove it
    ''' with ColDatos.Remove when they are deleted, and LimpiarDatos swaps in a freshly cloned
    ''' collection.
    ''' </summary>
    Private m_ColDatos As New ColDatosFactura(True)
    Private m_ConfiguracionZonasV4 As System.Xml.XmlDocument
    Public m_Templates() As PlantillaXmlV4
    ''' <summary>
    ''' CargarZonasXmlPla fills this list with the base XML first, followed by each numbered page
    ''' file that exists.
    ''' </summary>
    Private _LZonasPlaV4Pagina As List(Of PlantillaXmlV4)
    Private _ZonasOcrRecalculadas() As Boolean

    Friend pUnirConceptos As String = String.Empty
    Private _RutaPlantillaActual As String
    Private _ResultadoOCRCompleto As String

    ''' <summary>
    ''' m_zonaConceptos, bComprobadaZonaConceptos and m_IdConceptos cache the concept zone and its
    ''' index. An index of -1 means it has not been found yet. AddZona and EliminarZona reset these
    ''' caches when a concept zone comes or goes.
    ''' </summary>
    Private m_zonaConceptos As CZona
    Private bComprobadaZonaConceptos As Boolean
    Private m_IdConceptos As Integer = -1
    Friend ZonaReleerCampo As CZona
    Friend Guardada As Boolean
    Friend Terminada As Boolean
    Friend PlantillaMinima As Boolean
    Friend VersionPlantilla As Integer
    Private m_CuentaExplotacion As CCuentaExplotacion = Nothing
    Private ArchOCRAutoProv As String
    ''' <summary>
    ''' Set for the whole of CargarPlantillaSinInterfaz. While it is True, AddZona and EliminarZona
    ''' leave Guardada alone and AddZonasCalculadas opens no reference-selection dialog.
    ''' </summary>
    Private bCargandoPlantilla As Boolean
    Private bFalloOCRAutomatic As Boolean
    Private bAutoProvOCRMatricial As Boolean
    Friend bAutoDectProv As Boolean
    ''' <summary>
    ''' Filled by ObtenerDatosOCR from the DatosInterpretados candidates. DarFormato then reshapes
    ''' it against the mask in DatoNumero.Formato.
    ''' </summary>
    Friend NumeroFactLeidoOCR As String

    ''' <summary>
    ''' DarFormato writes the formatted number into DatoNumero, so DatoNumero must be set before it
    ''' runs with a non-empty NumeroFactLeidoOCR. ObtenerDatosOCR sets DatoFecha whenever a Fecha
    ''' zone receives a value, and DarFormato takes its year for '$' mask positions.
    ''' </summary>
    Friend DatoNumero As CDatoFactura
    Friend DatoFecha As CDatoFactura

    Public Event SeHaGuardadoComo(ByVal nuevoNombre As String)
    Private Delegate Sub _generico()
#End Region

    ''' <summary>
    ''' Returns the array object itself. ReDim Preserve in AddZona and the deletion methods creates
    ''' a new array, so a reference a caller keeps can go stale after zones are added or removed.
    ''' </summary>
    Friend ReadOnly Property Zonas() As CZona()
        Get
            Return Me.m_Zonas
        End Get
    End Property

    Public Event CambioProveedor(ByVal Proveedor As CProveedor)

    Public Property Nombre() As String
        Get
            Return Me.m_Nombre
        End Get
        Set(ByVal Value As String)
            Me.m_Nombre = Value
        End Set
    End Property

    Public Property DireccionEnDisco() As String
        Get
            Return Me.m_DireccionEnDisco
        End Get
        Set(ByVal Value As String)
            Me.m_DireccionEnDisco = Value
        End Set
    End Property

    Public Property ConfiguracionXML() As System.Xml.XmlDocument
        Get
            Return Me.m_ConfiguracionXML
        End Get
        Set(ByVal Value As System.Xml.XmlDocument)
            Me.m_ConfiguracionXML = Value
        End Set
    End Property

    Public ReadOnly Property AnotacionesImagen() As ColAnotaciones
        Get
            Return Me.m_AnotacionesImagen
        End Get
    End Property

    Public Property TipoDocumento() As CTipoDocumento
        Get
            Return Me.m_TipoDocumento
        End Get
        Set(ByVal Value As CTipoDocumento)
            Me.m_TipoDocumento = Value
        End Set
    End Property

    ''' <summary>
    ''' Besides storing the supplier, the setter reloads the account lists of CCC zones. Because For
    ''' Each over Nothing throws, m_Zonas must already exist.
    ''' </summary>
    Public Property Proveedor() As CProveedor
        Get
            Return Me.m_Proveedor
        End Get
        Set(ByVal Value As CProveedor)
            Me.m_Proveedor = Value

            Dim bTema As Boolean
            ' bTema is set after the first CCC zone is reloaded and ends the loop after the second
            ' one, so at most two CCC zones are refreshed.
            For Each Zona As CZona In m_Zonas
                If Not Zona Is Nothing Then
                    If Zona.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.CCC Then
                        Zona.CntrlZona.recargarCCC()
                        If bTema Then Exit For
                        bTema = True
                    End If
                End If
            Next
        End Set
    End Property

    Public Property NumDecimales() As Integer
        Get
            Return Me.m_NumDecimales
        End Get
        Set(ByVal Value As Integer)
            Me.m_NumDecimales = Value
        End Set
    End Property

    Public Property OCRXPortapapeles() As Boolean
        Get
            Return Me.m_OCRXPortapapeles
        End Get
        Set(ByVal Value As Boolean)
            Me.m_OCRXPortapapeles = Value
        End Set
    End Property

    Public Property OCRMatricial() As Boolean
        Get
            Return Me.m_OCRMatricial
        End Get
        Set(ByVal Value As Boolean)
            Me.m_OCRMatricial = Value
        End Set
    End Property

    Public Property SinOCR() As Boolean
        Get
            Return Me.m_SinOCR
        End Get
        Set(ByVal Value As Boolean)
            Me.m_SinOCR = Value
        End Set
    End Property


    Public Property ColDatos() As DLLCOM.ColDatosFactura
        Get
            Return Me.m_ColDatos
        End Get
        Set(ByVal Value As DLLCOM.ColDatosFactura)
            Me.m_ColDatos = Value
        End Set
    End Property

    Public Property ConfiguracionZonasV4() As System.Xml.XmlDocument
        Get
            Return Me.m_ConfiguracionZonasV4
        End Get
        Set(ByVal Value As System.Xml.XmlDocument)
            Me.m_ConfiguracionZonasV4 = Value
        End Set
    End Property

    Default Public Property TemplatesFactura(ByVal indice As Integer) As PlantillaXmlV4
        Get
            Return Me.m_Templates(indice)
        End Get
        Set(ByVal Value As PlantillaXmlV4)
            Me.m_Templates(indice) = Value
        End Set
    End Property

    Public Property LZonasPlaV4Pagina() As Generic.List(Of PlantillaXmlV4)
        Get
            Return Me._LZonasPlaV4Pagina
        End Get
        Set(ByVal Value As Generic.List(Of PlantillaXmlV4))
            Me._LZonasPlaV4Pagina = Value
        End Set
    End Property

    Public Property ZonasOcrRecalculadas() As Boolean()
        Get
            Return Me._ZonasOcrRecalculadas
        End Get
        Set(ByVal Value As Boolean())
            Me._ZonasOcrRecalculadas = Value
        End Set
    End Property

    Public Property RutaPlantillaActual() As String
        Get
            Return Me._RutaPlantillaActual
        End Get
        Set(ByVal Value As String)
            Me._RutaPlantillaActual = Value
        End Set
    End Property

    Public Property ResultadoOCRCompleto() As String
        Get
            Return Me._ResultadoOCRCompleto
        End Get
        Set(ByVal Value As String)
            Me._ResultadoOCRCompleto = Value
        End Set
    End Property

    ''' <summary>
    ''' Searches lazily for the first zone whose data type is Conceptos and caches its index, so
    ''' zones Numero, Fecha and Conceptos give 2. While no such zone exists the value stays -1 and
    ''' the scan runs again on each call. EliminarZona resets the cache to -1 when it removes an OCR
    ''' concept zone.
    ''' </summary>
    Private ReadOnly Property idConceptos() As Integer
        Get
            If m_IdConceptos = -1 Then
                If Not m_Zonas Is Nothing Then
                    For i As Integer = 0 To m_Zonas.Length - 1
                        If Not m_Zonas(i).Dato Is Nothing Then
                            If Not m_Zonas(i).Dato.Tipo Is Nothing Then
                                If m_Zonas(i).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
                                    m_IdConceptos = i
                                    Return i
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            Return m_IdConceptos
        End Get
    End Property

    ''' <summary>
    ''' The scan runs at most once per cycle, because bComprobadaZonaConceptos is set even when
    ''' nothing was found, including the case where m_Zonas or its first slot is Nothing. Later
    ''' calls return the cached result, possibly Nothing, until AddZona or EliminarZona clears the
    ''' flag.
    ''' </summary>
    Private ReadOnly Property zonaConceptos() As CZona
        Get
            If Not bComprobadaZonaConceptos Then
                If m_zonaConceptos Is Nothing Then
                    If Not m_Zonas Is Nothing Then
                        If Not IsNothing(m_Zonas(0)) Then
                            For Each zona As CZona In m_Zonas
                                If Not zona.Dato Is Nothing Then
                                    If Not zona.Dato.Tipo Is Nothing Then
                                        If zona.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
                                            m_zonaConceptos = zona
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            bComprobadaZonaConceptos = True
            Return m_zonaConceptos
        End Get
    End Property

    ''' <summary>
    ''' Storing a new operating account also reloads the month lists of PeriodoLiquidacion zones and
    ''' the centre lists of Centro_Administrativo zones.
    ''' </summary>
    Public Property CuentaExplotacion() As CCuentaExplotacion
        Get
            Return Me.m_CuentaExplotacion
        End Get
        Set(ByVal Value As CCuentaExplotacion)
            Me.m_CuentaExplotacion = Value

            Dim tema As Boolean = False
            If Not Me.m_Zonas Is Nothing Then
                For Each Zona As CZona In Me.m_Zonas
                    If Not Zona Is Nothing Then
                        If Not Zona.Dato Is Nothing Then
                            If Not Zona.Dato.Tipo Is Nothing Then
                                If Zona.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion Then
                                    ' For automatically entered periods, NoCambiar is raised only
                                    ' for the duration of recargarMesesPeriodo and lowered
                                    ' straight after it. Manual periods are reloaded without
                                    ' touching the flag.
                                    If Zona.Dato.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Automatico Then
                                        Zona.CntrlZona.NoCambiar = True
                                    End If
                                    Zona.CntrlZona.recargarMesesPeriodo()
                                    If Zona.Dato.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Automatico Then Zona.CntrlZona.NoCambiar = False
                                    ' Both zone kinds share the one tema flag, so the loop stops
                                    ' once two matching zones of either kind have been reloaded.
                                    If tema Then Exit For
                                    tema = True
                                End If
                                If Zona.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Centro_Administrativo Then
                                    Zona.CntrlZona.recargarCentrosAdm()
                                    If tema Then Exit For
                                    tema = True
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End Set
    End Property

#Region "++PLANTILLA"
    ''' <summary>
    ''' Builds a minimal template from four manual zones at indexes 0 to 3: Numero, Fecha,
    ''' NumeroRegistroIVA and PeriodoLiquidacion. A LineasDetalle zone is added at index 4 only when
    ''' both form-recognition options are on. Each zone receives its index as identifier and a datum
    ''' newly added to ColDatos.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        ' m_Zonas starts as Nothing, so ReDim Preserve with upper bound 3 creates a four-element
        ' array.
        ReDim Preserve Me.m_Zonas(3)
        Me.m_Zonas(0) = New CZona(Me, 0, CZona.ETipoZona.ZonaManual,
                              Me.ColDatos.Add(CDatoFactura.ETipoDato.Numero, CDatoFactura.ETipoIntroduccion.Manual), True)
        Me.m_Zonas(1) = New CZona(Me, 1, CZona.ETipoZona.ZonaManual,
                              Me.ColDatos.Add(CDatoFactura.ETipoDato.Fecha, CDatoFactura.ETipoIntroduccion.Manual), True)
        Me.m_Zonas(2) = New CZona(Me, 2, CZona.ETipoZona.ZonaManual,
                              Me.ColDatos.Add(CDatoFactura.ETipoDato.NumeroRegistroIVA, CDatoFactura.ETipoIntroduccion.Manual), True)
        Me.m_Zonas(3) = New CZona(Me, 3, CZona.ETipoZona.ZonaManual,
                              Me.ColDatos.Add(CDatoFactura.ETipoDato.PeriodoLiquidacion, CDatoFactura.ETipoIntroduccion.Manual), True)
        If CUserFact.opcUsarFormRecognition AndAlso CUserFact.opcGetConceptosFormRecognition Then
            ReDim Preserve Me.m_Zonas(4)
            Me.m_Zonas(4) = New CZona(Me, 4, CZona.ETipoZona.ZonaManual,
                                    Me.ColDatos.Add(CDatoFactura.ETipoDato.LineasDetalle, CDatoFactura.ETipoIntroduccion.Manual), True)
        End If
        ' PlantillaMinima is set only here; the path-based constructors leave it False.
        PlantillaMinima = True
    End Sub

    Friend Sub New(ByVal archPlantilla As String, ByVal TipoDoc As CTipoDocumento, ByVal Proveedor As CProveedor)
        ' Passes copiar as False, so an existing file is used in place and the template counts as
        ' saved.
        Me.New(archPlantilla, TipoDoc, Proveedor, False)
    End Sub

    Friend Sub New(ByVal archPlantilla As String, ByVal TipoDoc As CTipoDocumento, ByVal Proveedor As CProveedor,
                   ByVal copiar As Boolean)
        MyBase.New()
        ' Passes the class name to QuararelLog.LogServidor before any path handling.
        QuararelLog.LogServidor("CPlantillaOCRSinInterfaz")
        Dim archivo As String = String.Empty
        Dim siEsArchRelativo As Boolean = False
        Try
            ' For example, "D:\pl\abc.pla4" gives "D:\pl\abc\abc". CargarZonasXmlPla then appends
            ' ".xml", the page number plus ".xml", or ".obmeza".
            RutaPlantillaActual = Path.Combine(Path.Combine(Path.GetDirectoryName(archPlantilla), Path.GetFileNameWithoutExtension(archPlantilla)), Path.GetFileNameWithoutExtension(archPlantilla))

            ' Any invalid path character means the argument is treated as a template name rather
            ' than a path. Nombre then keeps the raw text, and archivo becomes whatever
            ' adaptStrANombreFichero returns.
            Dim invalid = Path.GetInvalidPathChars()
            Dim existeFaltaDeCaracterInvalido As Boolean = False
            For Each c In invalid
                If archPlantilla.Contains(c) Then
                    existeFaltaDeCaracterInvalido = True
                    Exit For
                End If
            Next
            If existeFaltaDeCaracterInvalido Then
                Me.Nombre = archPlantilla
                archivo = GartaRia.M_Arrays.adaptStrANombreFichero(archPlantilla)
            Else
                ' A rooted path that contains a separator is used as the file itself, and the name
                ' is taken from the file name through convNombreFicheroAStr. A path that does not
                ' end in "4" is only logged, and only when there is no SAP integration.
                If archPlantilla.Contains(Path.DirectorySeparatorChar) AndAlso
                        Path.IsPathRooted(archPlantilla) Then
                    Me.Nombre = GartaRia.M_Arrays.convNombreFicheroAStr(Path.GetFileNameWithoutExtension(archPlantilla))
                    If Not archPlantilla.EndsWith("4") Then
                        If CUserFact.m_Configuracion.IntegracionSap = EIntegracionSap.ninguna Then QuararelLog.LogServidor("Error en la versión de la plantilla. No termina en pla4 " & archPlantilla)
                    End If
                    archivo = archPlantilla
                Else
                    ' Anything else is a bare name and gets the same name conversion as the
                    ' invalid-character case.
                    Me.Nombre = archPlantilla
                    archivo = GartaRia.M_Arrays.adaptStrANombreFichero(archPlantilla)
                    siEsArchRelativo = True
                End If
            End If
        Catch ex As Exception
            QuararelLog.LogServidor(ex.ToString & "---" & If(ex.InnerException Is Nothing, "", ex.InnerException.ToString))
            M_Global.Log(ex)
        End Try
        QuararelLog.LogServidor(archivo.ToString)
        ' For an existing file with copiar set, DireccionEnDisco points at a destination under
        ' RutaGuardarPlantillas and Guardada stays False. Without copiar it points at the file
        ' itself and the template counts as saved.
        If File.Exists(archivo) Then
            If copiar Then
                Dim Rutahasta4 As String
                ' With RutasPlantillas "C:\Datos\Plantillas" the split gives 3 parts, plus 2 makes
                ' 5. A file "C:\Datos\Plantillas\X\Y\t.pla4" splits into indexes 0 to 5, so
                ' Rutahasta4 is "t.pla4", and the path needs at least that many segments.
                Dim longitudRutaAntigua As Integer = CUserFact.m_Configuracion.RutasPlantillas.Split(Path.DirectorySeparatorChar).Length
                longitudRutaAntigua += 2
                If archivo.Contains("\Plantillas") Then
                    Rutahasta4 = archivo.Split("\")(longitudRutaAntigua)
                Else
                    Rutahasta4 = archivo
                End If
                Dim RutaDestino As String = Path.Combine(CUserFact.m_Configuracion.RutaGuardarPlantillas, Rutahasta4)
                Me.DireccionEnDisco = RutaDestino
                QuararelLog.LogServidor(RutaDestino)
            Else
                Me.DireccionEnDisco = archivo
                Me.Guardada = True
            End If
        Else
            ' When the file is missing, the destination under RutaGuardarPlantillas is only
            ' computed for the log. DireccionEnDisco still becomes archivo, so
            ' CargarPlantillaSinInterfaz will later return False.
            Dim rutaHasta4 As String
            Dim longitudRutaAntigua As Integer = CUserFact.m_Configuracion.RutasPlantillas.Split(Path.DirectorySeparatorChar).Length
            longitudRutaAntigua += 2
            If archivo.Contains("\Plantillas") Then
                rutaHasta4 = archivo.Split("\")(longitudRutaAntigua)
            Else
                rutaHasta4 = archivo
            End If
            Dim RutaDestino As String = Path.Combine(CUserFact.m_Configuracion.RutaGuardarPlantillas, rutaHasta4)
            Me.DireccionEnDisco = archivo
            QuararelLog.LogServidor(RutaDestino)
        End If


        ' The fields are assigned directly, so the Proveedor setter's CCC reload does not run
        ' here, and a Nothing argument leaves the field unset.
        If Not TipoDoc Is Nothing Then Me.m_TipoDocumento = TipoDoc
        If Not Proveedor Is Nothing Then Me.m_Proveedor = Proveedor

    End Sub

    ''' <summary>
    ''' Appends the number's text to the name, so "Fact" and 2 give "Fact2".
    ''' </summary>
    Friend Sub AgnadirNumeroPla(ByVal Numero As Integer)
        Me.Nombre = Me.Nombre & Numero
    End Sub

    ''' <summary>
    ''' Returns False only when DireccionEnDisco is empty or does not exist. Once both loaders have
    ''' run it returns True, even if they or the zone padding logged errors.
    ''' </summary>
    Public Function CargarPlantillaSinInterfaz() As Boolean
        Dim zonaConceptosEncontrado As Boolean
        Try
            bCargandoPlantilla = True
            If String.IsNullOrEmpty(Me.m_DireccionEnDisco) OrElse Not File.Exists(Me.m_DireccionEnDisco) Then Return False
            bCargandoPlantilla = True

            Try
                ' Order matters here. CargarConfiguracionArchivoPla first builds zones from the
                ' template file's child nodes, and CargarZonasXmlPla then reads the page XMLs and
                ' annotations through RutaPlantillaActual, which the constructor set.
                CargarConfiguracionArchivoPla()
                CargarZonasXmlPla()

                Try
                    ' Padding happens only without SAP integration. It makes sure a
                    ' NumeroRegistroIVA and a PeriodoLiquidacion manual zone exist, plus
                    ' LineasDetalle when both form-recognition options are on.
                    ' zonaConceptosEncontrado is reused as a plain found flag for each check.
                    If CUserFact.m_Configuracion.IntegracionSap = EIntegracionSap.ninguna Then
                        If Not Zonas Is Nothing Then
                            zonaConceptosEncontrado = False
                            For Each z As CZona In Me.Zonas
                                If z.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.NumeroRegistroIVA Then
                                    zonaConceptosEncontrado = True
                                    Exit For
                                End If
                            Next

                            Dim tamArray As Integer
                            If Not zonaConceptosEncontrado Then

                                tamArray = Zonas.Length
                                ' ReDim Preserve with the old length as upper bound grows the
                                ' array by one, so with 6 zones the new zone lands at index 6 and
                                ' also takes 6 as its identifier.
                                ReDim Preserve m_Zonas(tamArray)
                                m_Zonas(tamArray) = New CZona(Me, tamArray, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.NumeroRegistroIVA, CDatoFactura.ETipoIntroduccion.Manual), True)
                            End If

                            zonaConceptosEncontrado = False

                            For Each z As CZona In Me.Zonas
                                If z.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion Then
                                    zonaConceptosEncontrado = True
                                    Exit For
                                End If
                            Next

                            If Not zonaConceptosEncontrado Then

                                Dim tamArrayNuevo = Zonas.Length
                                ReDim Preserve m_Zonas(tamArrayNuevo)
                                m_Zonas(tamArrayNuevo) = New CZona(Me, tamArrayNuevo, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.PeriodoLiquidacion, CDatoFactura.ETipoIntroduccion.Manual), True)
                            End If

                            If CUserFact.opcUsarFormRecognition AndAlso CUserFact.opcGetConceptosFormRecognition Then
                                zonaConceptosEncontrado = False
                                For Each z As CZona In Me.Zonas
                                    If z.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.LineasDetalle Then
                                        zonaConceptosEncontrado = True
                                        Exit For
                                    End If
                                Next

                                If Not zonaConceptosEncontrado Then
                                    Dim tamArrayNuevo = Me.Zonas.Length
                                    ReDim Preserve m_Zonas(tamArrayNuevo)
                                    m_Zonas(tamArrayNuevo) = New CZona(Me, tamArrayNuevo, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.LineasDetalle, CDatoFactura.ETipoIntroduccion.Manual), True)
                                End If
                            End If

                        Else
                            ' When loading produced no zones, this builds the same default zones
                            ' as the parameterless constructor, but leaves PlantillaMinima unset.
                            ReDim Preserve m_Zonas(3)
                            Me.m_Zonas(0) = New CZona(Me, 0, CZona.ETipoZona.ZonaManual,
                                              Me.ColDatos.Add(CDatoFactura.ETipoDato.Numero, CDatoFactura.ETipoIntroduccion.Manual), True)
                            Me.m_Zonas(1) = New CZona(Me, 1, CZona.ETipoZona.ZonaManual,
                                                  Me.ColDatos.Add(CDatoFactura.ETipoDato.Fecha, CDatoFactura.ETipoIntroduccion.Manual), True)
                            Me.m_Zonas(2) = New CZona(Me, 2, CZona.ETipoZona.ZonaManual,
                                                  Me.ColDatos.Add(CDatoFactura.ETipoDato.NumeroRegistroIVA, CDatoFactura.ETipoIntroduccion.Manual), True)
                            Me.m_Zonas(3) = New CZona(Me, 3, CZona.ETipoZona.ZonaManual,
                                                  Me.ColDatos.Add(CDatoFactura.ETipoDato.PeriodoLiquidacion, CDatoFactura.ETipoIntroduccion.Manual), True)
                            If CUserFact.opcUsarFormRecognition AndAlso CUserFact.opcGetConceptosFormRecognition Then
                                ReDim Preserve Me.m_Zonas(4)
                                Me.m_Zonas(4) = New CZona(Me, 4, CZona.ETipoZona.ZonaManual,
                                                        Me.ColDatos.Add(CDatoFactura.ETipoDato.LineasDetalle, CDatoFactura.ETipoIntroduccion.Manual), True)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Padding errors are only logged, and the method still returns True.
                    M_Global.Log(ex)
                End Try
                Return True
            Finally
            End Try
        Finally
            ' The outer Finally clears the loading flag on every exit, including the early Return
            ' False.
            bCargandoPlantilla = False
        End Try
    End Function

    '   ''''' = PRIVADOS = ''''' 
    Private Function quitarExtension(ByVal archivo As String) As String
        ' An existing file with an extension is copied into the temp folder under a random name
        ' without extension, and the copy's path is returned. When the copy fails, or the file has
        ' no extension or does not exist, the input path comes back unchanged.
        If File.Exists(archivo) AndAlso Path.HasExtension(archivo) Then
            Dim archTemp As String = Path.Combine(Path.GetTempPath, Path.GetFileNameWithoutExtension(Path.GetRandomFileName))
            Try
                File.Copy(archivo, archTemp)
                Return archTemp
            Catch
            End Try
        End If
        Return archivo
    End Function

    Friend Function contieneZona(ByVal Zona As CZona, ByRef orden As Integer) As Boolean
        ' Compares by IdZona rather than by reference, and orden receives the array position of
        ' the first match. When nothing matches, the result is False and orden keeps its incoming
        ' value.
        If Not Zona Is Nothing Then

            Dim NumZonas As Integer = 0
            If Not Me.m_Zonas Is Nothing Then
                For Each Z As CZona In Me.m_Zonas
                    If Zona.IdZona = Z.IdZona Then
                        orden = NumZonas
                        Return True
                    End If
                    NumZonas = NumZonas + 1
                Next
            End If
        End If
    End Function

    'Se utiliza para cambiar el nombre a la plantilla
    Public Function CambiarNombre(ByVal nuevoNombre As String) As Boolean
        ' An unsaved template is renamed only in memory, with its path completed by CompletarRuta,
        ' and counts as saved if a file already exists at that path. A saved template has its file
        ' moved on disk instead.
        If Not Guardada Then
            Me.Nombre = Path.GetFileNameWithoutExtension(nuevoNombre)
            Me.DireccionEnDisco = CompletarRuta(nuevoNombre)
            If File.Exists(Me.DireccionEnDisco) Then Guardada = True

            Return True
        Else
            Dim bArchivoBloqueado As Boolean = False
            Dim numIntento As Integer = 0
            ' Up to five move attempts are made, with a 500 ms pause before each retry, so at most
            ' about 2 seconds are spent waiting. Only IOException counts as a lock; any other
            ' exception leaves the method. The target keeps the directory and takes the new name
            ' with a ".pla3" extension.
            Do
                Try
                    If numIntento > 0 Then System.Threading.Thread.Sleep(500)
                    numIntento += 1
                    File.Move(Me.m_DireccionEnDisco,
                                IO.Path.Combine(Path.GetDirectoryName(Me.m_DireccionEnDisco),
                                Path.GetFileNameWithoutExtension(nuevoNombre) & ".pla3"))
                    bArchivoBloqueado = False
                Catch e As IOException
                    bArchivoBloqueado = True
                End Try
            Loop Until numIntento >= 5 OrElse Not bArchivoBloqueado

            ' After five failed attempts a message box is shown and False is returned, leaving
            ' Nombre and DireccionEnDisco unchanged.
            If bArchivoBloqueado Then
                MsgBox("No se ha podido cambiar el nombre a la plantilla porque el archivo está bloqueado por otro proceso." & vbCrLf &
                       "Archivo: " & Me.m_DireccionEnDisco, MsgBoxStyle.Exclamation, "Error al cambiar el nombre a la plantilla")
                Return False
            Else
                Me.Nombre = Path.GetFileNameWithoutExtension(nuevoNombre)
                Me.DireccionEnDisco =
                            Path.Combine(Path.GetDirectoryName(Me.m_DireccionEnDisco),
                            Path.GetFileNameWithoutExtension(nuevoNombre) & ".pla3")
                Return True
            End If
        End If
    End Function

    Private Function SiExisteCompletaRuta(ByVal NombreArchivo As String) As String
        ' Returns the completed path only when a file exists there, and "" otherwise.
        Dim ArchivoCompleto As String = CompletarRuta(NombreArchivo)
        If File.Exists(ArchivoCompleto) Then
            Return ArchivoCompleto
        Else
            Return ""
        End If
    End Function

    Private Function CompletarRuta(ByVal NombreArchivo As String) As String
        If String.IsNullOrEmpty(NombreArchivo) Then Return ""
        Dim nom As String

        ' A path containing ":\" or ":/" counts as absolute and is returned as given.
        If Not (NombreArchivo.Contains(":\") Or NombreArchivo.Contains(":/")) Then
            ' Relative names are placed under Application.StartupPath. With StartupPath "C:\App",
            ' "pl\a.pla3" goes through Path.Combine to "C:\App\pl\a.pla3". "\pl\a.pla3" is
            ' concatenated instead, because Path.Combine would return the rooted second argument,
            ' and gives the same result.
            If Not (NombreArchivo.StartsWith("\") Or NombreArchivo.StartsWith("/")) _
                    Or (NombreArchivo.StartsWith(".\") _
                    Or NombreArchivo.StartsWith("./") _
                    Or NombreArchivo.StartsWith("..\") _
                    Or NombreArchivo.StartsWith("../")) Then
                nom = System.IO.Path.Combine(Application.StartupPath, NombreArchivo)
            Else
                nom = Application.StartupPath & NombreArchivo
            End If
        Else
            nom = NombreArchivo
        End If

        Return nom

    End Function

    Friend Function ordenZona(ByVal iterador As Integer) As CZona
        ' Positions past the end return Nothing, and a negative position throws.
        If iterador < Me.m_Zonas.Length Then
            Return Me.m_Zonas(iterador)
        Else
            Return Nothing
        End If
    End Function

    Friend Function ZonasEnPagina(ByVal pag As Integer) As Integer
        Dim cont As Integer = 0
        If Not Me.m_Zonas Is Nothing Then
            Dim i As Integer = 0
            For Each zona As CZona In Me.m_Zonas
                ' A zone on page 0 is counted as page 1, so zone pages 0, 1 and 2 with pag 1 give
                ' 2.
                If zona.Pagina = pag OrElse
                        (zona.Pagina = 0 AndAlso pag = 1) Then cont += 1
            Next
        End If
        Return cont
    End Function

    ''' <summary>
    ''' Either demotes the zone to manual or calculated, clearing its OCR order and page, or deletes
    ''' it together with its linked reference and percentage zones and then compacts the array. The
    ''' Finally block recomputes automatic amounts and marks the template unsaved unless loading,
    ''' even after an early Exit Sub.
    ''' </summary>
    Friend Sub EliminarZona(ByVal zona As CZona)
        Try
            Dim i As Integer = Array.IndexOf(Me.Zonas, zona)
            Dim bZonaEliminada = False
            If i > -1 Then
                ' Removing any automatic zone removes every automatic zone. The Finally block then
                ' skips ImportesAutomaticos because the zone type is automatic.
                If zona.Tipo = CZona.ETipoZona.ZonaAutomatica Then
                    Me.EliminarZonasAutomaticas()
                    Exit Sub
                End If

                ' Removing an OCR concept zone marks the template unfinished and clears both
                ' concept caches.
                If Me.Zonas(i).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
                    If Me.m_Zonas(i).Tipo = CZona.ETipoZona.ZonaOCR Then
                        Me.Terminada = False
                        m_IdConceptos = -1
                        m_zonaConceptos = Nothing
                    End If
                End If

                Dim res As Boolean = True
                Dim bCalculadasEnTema As Boolean
                'Actualizar el orden OCR
                For iter As Integer = 0 To Me.m_Zonas.Length - 1
                    If iter <> i Then
                        bCalculadasEnTema = Me.m_Zonas(iter).Dato.Tipo.tipoComprobacion <> CTipoDato.ETipoComprobacion.NoInterfiere
                        If bCalculadasEnTema Then res = False
                        If Me.m_Zonas(iter).Pagina = Me.m_Zonas(i).Pagina Then
                            If Me.m_Zonas(iter).OrdOCR > Me.m_Zonas(i).OrdOCR Then
                                Me.m_Zonas(iter).m_ordOcr -= 1
                            End If
                        End If
                    End If
                Next

                Dim dato As CDatoFactura = Me.ColDatos.Item(Me.m_Zonas(i).Dato.refDato)
                ' Decides between demoting and deleting, where True means demote. The five listed
                ' types are always demoted. Any other type without a reference type, without a
                ' reference datum, or whose reference zone is calculated is deleted, except a
                ' Total with no other checking zones. All remaining types are demoted.
                If Me.Zonas(i).Dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.Base_Imponible _
                        AndAlso Me.Zonas(i).Dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.Entidad_Emisora _
                        AndAlso Me.Zonas(i).Dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.CCC _
                        AndAlso Me.Zonas(i).Dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.PeriodoLiquidacion _
                        AndAlso Me.Zonas(i).Dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.LineasDetalle Then
                    If Me.m_Zonas(i).Dato.Tipo.TipoDatoRef <= -1 OrElse Me.m_Zonas(i).Dato.refDato <= -1 _
                            OrElse (Not dato Is Nothing AndAlso Not dato.ZonaRef Is Nothing _
                            AndAlso dato.ZonaRef.Tipo = CZona.ETipoZona.ZonaCalculada) Then
                        If Me.m_Zonas(i).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Total Then
                            bZonaEliminada = res
                        Else bZonaEliminada = False
                        End If
                    Else
                        bZonaEliminada = True
                    End If
                Else
                    bZonaEliminada = True
                End If

                If bZonaEliminada Then
                    Dim etipo As CZona.ETipoZona
                    ' pasaAManual is True for every type outside the five listed, so those zones become
                    ' manual. The five listed types become calculated only when they have no
                    ' reference datum.
                    Dim pasaAManual As Boolean = Me.Zonas(i).Dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.Base_Imponible _
                        AndAlso Me.Zonas(i).Dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.Entidad_Emisora _
                        AndAlso Me.Zonas(i).Dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.CCC _
                        AndAlso Me.Zonas(i).Dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.PeriodoLiquidacion _
                        AndAlso Me.Zonas(i).Dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.LineasDetalle

                    If pasaAManual Then
                        etipo = CZona.ETipoZona.ZonaManual
                    Else
                        If m_Zonas(i).Dato.refDato <= -1 OrElse
                                Me.m_Zonas(i).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Total Then
                            etipo = CZona.ETipoZona.ZonaCalculada
                        End If
                    End If

                    ' If the zone already has the target type, nothing more changes, although the
                    ' Finally block still runs.
                    If Me.m_Zonas(i).Tipo = etipo Then
                        Exit Sub
                    End If

                    ' Order and page are set to -1 before the type change, so obZona no longer
                    ' matches this zone to any OCR line.
                    Me.Zonas(i).m_ordOcr = -1
                    Me.Zonas(i).m_Pagina = -1

                    Me.Zonas(i).CambiarTipo(etipo)
                Else

                    ' When deleting a zone that has a reference datum, the zone holding that datum
                    ' is found through ColDatos and ZonaRef, then disposed, its datum removed, and
                    ' its slot set to Nothing.
                    If Me.m_Zonas(i).Dato.Tipo.TipoDatoRef > -1 AndAlso Me.m_Zonas(i).Dato.refDato > -1 Then
                        Dim ie As Integer =
                            Array.IndexOf(Me.m_Zonas, Me.ColDatos.Item(Me.Zonas(i).Dato.refDato).ZonaRef)
                        m_Zonas(ie).CntrlZona.Dispose()
                        Me.ColDatos.Remove(Me.m_Zonas(ie).Dato)
                        m_Zonas(ie) = Nothing
                    End If

                    'BORRAMOS LA ZONA PORCENTAJE
                    Dim pb As Double
                    ' A Porcentaje that is not numeric names another datum. Any percentage zone
                    ' whose refDato equals this datum's IdDato is removed too, and iter tracks its
                    ' array position.
                    If Not Double.TryParse(Me.m_Zonas(i).Dato.Tipo.Porcentaje, pb) Then
                        Dim iter As Integer = 0
                        For Each zonaPorc As CZona In Me.m_Zonas
                            If zonaPorc IsNot Nothing AndAlso zonaPorc.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje Then
                                If zonaPorc.Dato.refDato = Me.m_Zonas(i).Dato.IdDato Then
                                    bZonaEliminada = True
                                    Exit For
                                End If
                            End If
                            iter = iter + 1
                        Next
                        If bZonaEliminada Then
                            Me.m_Zonas(iter).CntrlZona.Dispose()
                            Me.ColDatos.Remove(Me.m_Zonas(iter).Dato)
                            Me.m_Zonas(iter) = Nothing
                        End If
                    End If

                    Try
                        If Me.m_Zonas(i).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
                            Me.bComprobadaZonaConceptos = False
                        End If
                    Catch ex As Exception

                        Log(ex.ToString)
                    End Try

                    ' The datum is removed from ColDatos before the zone's control is disposed and
                    ' its slot cleared.
                    Me.ColDatos.Remove(Me.m_Zonas(i).Dato)

                    ' Unless a period zone was removed, the code checks whether any remaining zone
                    ' still takes part in checks. If none does, one calculated zone is dropped as
                    ' well.
                    bCalculadasEnTema = Me.m_Zonas(i).Dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.PeriodoLiquidacion
                    m_Zonas(i).CntrlZona.Dispose()
                    m_Zonas(i) = Nothing
                    If bCalculadasEnTema Then
                        bCalculadasEnTema = False
                        ' IterNulo counts positions only while res is True, and res turns False at
                        ' the first PeriodoLiquidacion zone, so IterNulo stops at that zone's
                        ' index. If res was already False it stays 0. An index past the end or a
                        ' Nothing slot raises an error that the empty Catch absorbs.
                        Dim IterNulo As Integer = 0
                        For Each z As CZona In m_Zonas
                            If Not z Is Nothing Then
                                If z.Dato.Tipo.tipoComprobacion <> CTipoDato.ETipoComprobacion.NoInterfiere Then
                                    bCalculadasEnTema = True
                                    Exit For
                                ElseIf z.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion Then
                                    res = False
                                End If
                            End If
                            If res Then IterNulo += 1
                        Next

                        If Not bCalculadasEnTema Then
                            Try
                                If m_Zonas(IterNulo).Tipo = CZona.ETipoZona.ZonaCalculada Then
                                    m_Zonas(IterNulo).CntrlZona.Dispose()
                                    ColDatos.Remove(m_Zonas(IterNulo).Dato)
                                    m_Zonas(IterNulo) = Nothing
                                End If
                            Catch
                            End Try
                        End If
                    End If
                    ' EliminarNulos' return value is used as the new element count, and ReDim
                    ' Preserve keeps that many leading slots.
                    ReDim Preserve Me.m_Zonas(GartaRia.M_Arrays.EliminarNulos(Me.m_Zonas) - 1)


                End If

            End If
        Finally
            ' Only non-automatic zones trigger a recomputation of automatic amounts and the
            ' Guardada reset, and the reset is skipped while loading.
            If zona.Tipo <> CZona.ETipoZona.ZonaAutomatica Then
                ImportesAutomaticos()
                If Not bCargandoPlantilla Then Guardada = False
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Builds a fresh ConfiguracionXML whose ZONAS root carries the four settings as attribute
    ''' text, with booleans written as "True" or "False". Each zone that is neither automatic nor
    ''' calculated adds a child node. CargarConfiguracionArchivoPla reads these attributes back.
    ''' </summary>
    Private Sub cargarConfiguracion()
        Me.ConfiguracionXML = New System.Xml.XmlDocument
        Dim nCOnf As System.Xml.XmlNode = Me.ConfiguracionXML.CreateElement("ZONAS")
        nCOnf.Attributes.Append(Me.ConfiguracionXML.CreateAttribute("numdecimales"))
        nCOnf.Attributes("numdecimales").Value = Me.NumDecimales
        nCOnf.Attributes.Append(Me.ConfiguracionXML.CreateAttribute("ocrxportapapeles"))
        nCOnf.Attributes("ocrxportapapeles").Value = Me.OCRXPortapapeles
        nCOnf.Attributes.Append(Me.ConfiguracionXML.CreateAttribute("ocrmatricial"))
        nCOnf.Attributes("ocrmatricial").Value = Me.OCRMatricial
        nCOnf.Attributes.Append(Me.ConfiguracionXML.CreateAttribute("sinocr"))
        nCOnf.Attributes("sinocr").Value = Me.SinOCR

        If Me.m_Zonas IsNot Nothing Then
            For Each z As CZona In Me.m_Zonas
                If z IsNot Nothing Then
                    If z.Tipo <> CZona.ETipoZona.ZonaAutomatica AndAlso
                        z.Tipo <> CZona.ETipoZona.ZonaCalculada Then
                        nCOnf.AppendChild(z.crearNodo(Me.ConfiguracionXML))

                    End If
                End If
            Next
        End If

        Me.ConfiguracionXML.AppendChild(nCOnf)
    End Sub

    Public Function ArchivoControl() As String
        ' Creates or overwrites "cntrlOBMEZA" in the temp folder with a single marker line and
        ' returns its path.
        Dim strControl As String = IO.Path.Combine(IO.Path.GetTempPath(), "cntrlOBMEZA")
        Dim sw As IO.StreamWriter = New IO.StreamWriter(New IO.FileStream(strControl, IO.FileMode.Create))
        sw.WriteLine("DIGIFACTV2")
        sw.Close()

        Return strControl
    End Function

#Region "Trabajo con datos OCR"
    Public Function ObtenerDatosOCR(ByVal txtOCR As String) As Boolean
        ' Reads page 1 with empty formats, which allows the fallback reference and number
        ' detection in the main overload.
        Return ObtenerDatosOCR(txtOCR, 1, "", "")

    End Function

    Private Function NumeroZonasOCRPag(ByVal pagina As Integer) As Integer
        Dim numZonas As Integer = 0
        ' Counts only OCR zones on the given page, and returns 0 when the first slot is Nothing.
        If Not Me.m_Zonas(0) Is Nothing Then
            For Each zona As CZona In Me.m_Zonas
                If zona.Pagina = pagina AndAlso zona.Tipo = CZona.ETipoZona.ZonaOCR Then
                    numZonas += 1
                End If
            Next
        End If
        Return numZonas
    End Function

    Private Function ObtenerValorNumericoCampoLineaSuperior(ByVal texto As String) As String
        Dim PatronDeDigitosYEspacios As String = String.Empty
        ' Keeps digits and whitespace and then removes spaces only, so tabs stay. "Ref 12 34a"
        ' gives "1234".
        For Each TextoCaracter As Char In texto
            If Char.IsNumber(TextoCaracter) OrElse
                    Char.IsWhiteSpace(TextoCaracter) Then
                PatronDeDigitosYEspacios &= TextoCaracter
            End If
        Next

        PatronDeDigitosYEspacios = PatronDeDigitosYEspacios.Replace(" ", "")
        Return PatronDeDigitosYEspacios
    End Function

    Private Function ObtenerValorNumericoCampoLineaSuperiorLongitudFija(ByVal texto As String, ByVal longitud As Integer) As String
        ' Letters are first replaced through
        ' M_Utilidades.remplazarLetrasXNumerosConservandoEspacios, then digits are kept as above
        ' and the result is cut to longitud. "12 345 678" with longitud 6 gives "123456".
        Dim textoremplazandoLetras As String = M_Utilidades.remplazarLetrasXNumerosConservandoEspacios(texto)
        Dim PatronDeDigitosYEspacios As String = String.Empty
        For Each TextoCaracter As Char In textoremplazandoLetras
            If Char.IsNumber(TextoCaracter) OrElse
                    Char.IsWhiteSpace(TextoCaracter) Then
                PatronDeDigitosYEspacios &= TextoCaracter
            End If
        Next

        PatronDeDigitosYEspacios = PatronDeDigitosYEspacios.Replace(" ", "")
        If PatronDeDigitosYEspacios.Length > longitud Then
            Return PatronDeDigitosYEspacios.Substring(0, longitud)

        Else Return (PatronDeDigitosYEspacios)

        End If

    End Function

    Private Function ObtenerValorFechaCampoLineaSuperior(ByVal texto As String) As String
        Dim Textoremplazado As String = M_Utilidades.remplazarLetrasXNumeros(texto)
        Dim PatronDeDigitosYEspacios As String = String.Empty
        ' Also keeps '/' and does not strip spaces, and returns at most the first 10 characters,
        ' exactly the length of dd/mm/yyyy.
        For Each TextoCaracter As Char In Textoremplazado
            If (Char.IsNumber(TextoCaracter) OrElse
                Char.IsWhiteSpace(TextoCaracter)) OrElse TextoCaracter = CChar("/") Then

                PatronDeDigitosYEspacios &= TextoCaracter
            End If
        Next
        If PatronDeDigitosYEspacios.Length >= 10 Then Return PatronDeDigitosYEspacios.Substring(0, 10) Else Return PatronDeDigitosYEspacios.Substring(0)
    End Function

    Private Function AsegurarDosPuntosDespuesDeTitulos(ByVal linea As String) As String
        ' The list holds title words and OCR misreadings of them.
        Dim listastringsincluirdospuntos As Object = New List(Of String)({"entrada", "diario", "folio", "asiento", "fecha", "entmda", "diano", "d¡ano", "d¡ario", "d¡ar¡o", "entnida", "entn1a", "entwda", "entiada", "enh2da", "diauio", "as¡ento", "diado", "diaño", "intmada", "d¡a,io", "entnda", "diajio", "diatio", "entrcja", "entitda", "díano", "as¡ent4r", "entradic", "fntrada",
                                                "entmdm", "as¡ent4", "d¡aiio", "fdlio", "asiénto", "entmde", "ent¡ada", "entru1a", "dmano", "entrnda", "dano", "fobo", "fccha", "entrtda", "feclu", "entrad4", "foho", "fecba"})

        ' The line is lowercased and '~' is removed. Each listed word then gets a ':' after every
        ' occurrence, unless "word:" already appears somewhere in the line, so "fecha 3" becomes
        ' "fecha: 3". The result stays lowercase.
        Dim res As String = linea.ToLower.Replace("~", "")
        For Each pal As String In listastringsincluirdospuntos
            If res.Contains(pal) Then
                If Not res.Contains(pal & ":") Then
                    res = res.Replace(pal, pal & ":")
                End If
            End If
        Next
        Return res

    End Function

    Private Function obZonaPorNombreEnXML(ByVal nombreEnXML As String) As CZona
        ' Returns the first zone whose type's enXML equals the given name, skipping zones that
        ' have no datum.
        For Each zon As CZona In Me.m_Zonas
            If zon.Dato IsNot Nothing Then
                If zon.Dato.Tipo.enXML = nombreEnXML Then Return zon
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills zones from OCR text, which is read from a file when txtOCR is an existing path and
    ''' used as literal text otherwise. The returned bRealizandoOCR is True only when a fallback
    ''' candidate was found, and the Finally block then resets the global to False.
    ''' </summary>
    Public Function ObtenerDatosOCR(ByVal txtOCR As String, ByVal Pag As Integer, ByVal formatoFecha As String,
                                    ByVal formatoNumero As String) As Boolean
        M_Global.bRealizandoOCR = False
        Try
            Dim ResOCR As String
            Dim sReferencia As String
            Dim sFecha As String
            If System.IO.File.Exists(txtOCR) Then
                ' Declaring the array with upper bound Length gives Length + 1 bytes. The text is
                ' decoded with Encoding.Default, the system ANSI code page.
                Dim sReader As IO.Stream = New IO.FileStream(txtOCR, IO.FileMode.Open)
                Dim bBytes(sReader.Length) As Byte
                Try
                    sReader.Read(bBytes, 0, bBytes.Length)
                    If bBytes.Length > 0 Then ResOCR = System.Text.Encoding.Default.GetString(bBytes)
                Catch ex As Exception
                    M_Global.Log(ex.ToString)
                Finally
                    sReader.Close()
                End Try
            Else
                ResOCR = txtOCR
            End If

            If ResOCR IsNot Nothing Then

                ' Lines are split only on CR, so any LF stays at the start of the next line and is
                ' removed by Trim when values are stored. The line position CurrentLin is matched
                ' against each zone's OCR order.
                Dim lineas = ResOCR.Split(Convert.ToChar(13))
                Dim CurrentLin As Integer = 0
                Dim YaCreadoOrdConc As Boolean = False
                Dim IterZonasNulas As Integer = 0
                Dim ItrSOrdConc As Integer
                Dim daInterpretados As New DatosInterpretados
                daInterpretados.Lineas = lineas
                daInterpretados.Pagina = Pag
                daInterpretados.formatoFecha = formatoFecha
                daInterpretados.formatoNumero = formatoNumero

                For Each linea As String In lineas
                    daInterpretados.InterpretarLinea(CurrentLin, Pag)

                    'Ver si la línea está vacía con sólo carácteres de control. En este caso se ignora pues son caracteres de separación.
                    Dim lon As Integer = linea.Trim.Length
                    Dim nCaracteresControl As Integer = 0
                    For Each c As Char In linea.Trim
                        If Char.IsControl(c) Then nCaracteresControl += 1
                    Next
                    ' A trimmed line made only of control characters is skipped but still advances
                    ' the counter, which keeps later lines aligned with their zones.
                    If lon > 0 AndAlso nCaracteresControl >= lon Then CurrentLin += 1 : Continue For

                    Dim zona As CZona = Me.obZona(CurrentLin, Pag)
                    If Not zona Is Nothing Then
                        If Not zona.Dato Is Nothing Then
                            If Not zona.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
                                If Not EstadoLicencia.VersionNotasDeDespacho Then
                                    ' cambiarValor returning more than 0 means rejection, and the
                                    ' type's TextoExtendido plus UltimaExcepcion are appended to
                                    ' MensajesError. No value is stored at all when the
                                    ' VersionNotasDeDespacho licence flag is set.
                                    If zona.Dato.cambiarValor(linea.Trim(), CDatoFactura.ETipoIntroduccion.OCR) > 0 _
                                        Then _
                                        CUserFact.MensajesError += zona.Dato.Tipo.TextoExtendido & vbTab &
                                                                   zona.Dato.UltimaExcepcion & vbCrLf
                                    If zona.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Fecha Then DatoFecha = zona.Dato
                                    ' A negative period read by OCR is stored as its absolute
                                    ' value, so -3 is written again as "3".
                                    If zona.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion Then
                                        If zona.Dato.Valor < 0 Then
                                            Dim porcentaje As Double = zona.Dato.Valor * -1
                                            If zona.Dato.cambiarValor(porcentaje.ToString, CDatoFactura.ETipoIntroduccion.OCR) > 0 _
                                                Then _
                                                CUserFact.MensajesError += zona.Dato.Tipo.TextoExtendido & vbTab &
                                                                           zona.Dato.UltimaExcepcion & vbCrLf
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        'ES EL CASO DE LOS CONCEPTOS
                        If Not zonaConceptos Is Nothing Then
                            ''''' = CONCEPTOS
                            If OCRXPortapapeles Then linea = linea.Replace("_" & vbCrLf, "" & vbCrLf)
                            If Not YaCreadoOrdConc Then
                                ItrSOrdConc = 0
                                If OrdenConceptos IsNot Nothing Then ItrSOrdConc = OrdenConceptos.Length

                                ReDim Preserve OrdenConceptos(ItrSOrdConc)
                                OrdenConceptos(ItrSOrdConc).pagina = Pag
                                YaCreadoOrdConc = True
                            End If
                            OrdenConceptos(ItrSOrdConc).Conceptos &= vbCrLf & linea.Trim
                        End If
                    End If
                    CurrentLin += 1
                Next

                ' After sorting ascending, the last element is the largest. The reference is the
                ' last of Numeros when it is positive, otherwise the last of OtrosNumeros, and
                ' only when both formats are empty, so Numeros 12.5, 80 and 121 give "121".
                daInterpretados.OtrosNumeros.Sort()
                daInterpretados.Numeros.Sort()
                daInterpretados.OtrasFechas.Sort()

                If (daInterpretados.Numeros.Count > 0 AndAlso Double.Parse(daInterpretados.Numeros(daInterpretados.Numeros.Count - 1).ToString) > 0 _
                        And daInterpretados.formatoFecha = "" And daInterpretados.formatoNumero = "") Then
                    M_Global.bRealizandoOCR = True
                    sReferencia = daInterpretados.Numeros(daInterpretados.Numeros.Count - 1).ToString
                ElseIf daInterpretados.OtrosNumeros.Count > 0 And daInterpretados.formatoFecha = "" And daInterpretados.formatoNumero = "" Then
                    M_Global.bRealizandoOCR = True
                    sReferencia = daInterpretados.OtrosNumeros(daInterpretados.OtrosNumeros.Count - 1).ToString
                End If
                ' OtraFactura is preferred as the invoice number, otherwise the first of
                ' OtrasFacturas.
                If daInterpretados.OtraFactura <> "" Then
                    M_Global.bRealizandoOCR = True
                    NumeroFactLeidoOCR = daInterpretados.OtraFactura
                ElseIf daInterpretados.OtrasFacturas.Count >= 1 Then
                    M_Global.bRealizandoOCR = True
                    NumeroFactLeidoOCR = daInterpretados.OtrasFacturas(0).ToString
                End If

                ' OtraFecha is checked first, then the latest sorted OtrasFechas entry if it
                ' parses. Otherwise comprobarFecha("") builds a date from today. sFecha stays
                ' Nothing when a Fecha zone was read and no candidate exists.
                If daInterpretados.OtraFecha <> "" Then
                    M_Global.bRealizandoOCR = True
                    sFecha = comprobarFecha(daInterpretados.OtraFecha)
                ElseIf daInterpretados.OtrasFechas.Count >= 1 Then
                    M_Global.bRealizandoOCR = True
                    Dim fech As String = daInterpretados.OtrasFechas(daInterpretados.OtrasFechas.Count - 1).ToString
                    Dim diaFecha As DateTime
                    If DateTime.TryParse(fech, diaFecha) = False Then
                        sFecha = comprobarFecha("")
                    Else
                        sFecha = comprobarFecha(fech)
                    End If
                ElseIf IsNothing(DatoFecha) Then
                    sFecha = comprobarFecha("")
                End If

                Dim NumZonas As Integer = NumeroZonasOCRPag(Pag)
                ' IterZonasNulas stays 0 in this method, so the two tests come down to this:
                ' exactly one OCR zone on this page and no concept zone.
                If IterZonasNulas < NumZonas Then
                    If Not (Not IterZonasNulas = NumZonas - 1 Or Not idConceptos = -1) Then
                        ' With AdvertenciasOCR set to 1, a warning is put in front of the gathered
                        ' errors and shown.
                        If CUserFact.m_Configuracion.AdvertenciasOCR = 1 Then
                            CUserFact.MensajesError =
                                "Se han dejado zonas OCR en blanco. " & vbCrLf &
                                "Puede que los datos leídos por OCR sean incorrectos. " & vbCrLf &
                                "Se recomienda que utilice OCR Minucioso para esta plantilla, ubicado en Opc. Plantilla. " & vbCrLf &
                                CUserFact.MensajesError

                            M_Global.MostrarErrores()
                        End If
                        ' Each zone on this page is looked up again by its OCR order and filled by
                        ' value type. Currency or percentage zones titled "Total" take the
                        ' reference, number zones take 0, string zones titled "Nº Doc." take the
                        ' invoice number, and date zones take sFecha.
                        For i As Integer = IterZonasNulas To Me.Zonas.Length - 1
                            If Pag = Me.Zonas(i).Pagina Then
                                Dim zona As CZona = obZona(Me.Zonas(i).OrdOCR, Pag)
                                If zona IsNot Nothing Then
                                    If zona.Dato IsNot Nothing Then
                                        If zona.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda OrElse
                                            zona.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje Then
                                            If Not IsNothing(sReferencia) And zona.Dato.Tipo.Texto = "Total" Then
                                                If zona.Dato.cambiarValor(sReferencia, CDatoFactura.ETipoIntroduccion.OCR) > 0 _
                                                    Then _
                                                    CUserFact.MensajesError += zona.Dato.Tipo.TextoExtendido & vbTab &
                                                                               zona.Dato.UltimaExcepcion & vbCrLf
                                            End If
                                        ElseIf zona.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Numero OrElse
                                                zona.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.NumeroEntero Then
                                            If zona.Dato.cambiarValor(0, CDatoFactura.ETipoIntroduccion.OCR) > 0 Then _
                                                CUserFact.MensajesError += zona.Dato.Tipo.TextoExtendido & vbTab &
                                                                           zona.Dato.UltimaExcepcion & vbCrLf
                                        ElseIf zona.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Cadena Then
                                            If Not IsNothing(NumeroFactLeidoOCR) And zona.Dato.Tipo.Texto = "Nº Doc." Then
                                                If zona.Dato.cambiarValor(NumeroFactLeidoOCR, CDatoFactura.ETipoIntroduccion.OCR) _
                                                    > 0 Then _
                                                    CUserFact.MensajesError += zona.Dato.Tipo.TextoExtendido & vbTab &
                                                                               zona.Dato.UltimaExcepcion & vbCrLf
                                            End If
                                        ElseIf zona.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Fecha Then
                                            If Not IsNothing(sFecha) Then
                                                If zona.Dato.cambiarValor(sFecha, CDatoFactura.ETipoIntroduccion.OCR) > 0 _
                                                    Then _
                                                    CUserFact.MensajesError += zona.Dato.Tipo.TextoExtendido & vbTab &
                                                                               zona.Dato.UltimaExcepcion & vbCrLf
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

            End If
            Return M_Global.bRealizandoOCR
        Catch ex As Exception
            M_Global.Log(ex.ToString)
        Finally
            M_Global.bRealizandoOCR = False
        End Try

    End Function

    Private Function comprobarFecha(fecha As String) As String
        ' Parses with DateTime.Parse in the current culture, so an unparsable text throws to the
        ' caller. The result is "d/m/yyyy" without padding, so day 5 of month 3 gives "5/3/"
        ' followed by the year.
        If fecha <> "" Then
            Dim fechacomprobada As String = fecha
            Dim diaFecha As DateTime = DateTime.Parse(fechacomprobada)
            Dim anyo As String = diaFecha.Year.ToString
            Dim mes As String = diaFecha.Month.ToString
            Dim dia As String = diaFecha.Day.ToString
            ' AnyoCurso -1 takes the current year, and a positive value is used as given. 0 keeps
            ' the parsed year, but when its first two digits exceed 20 the century becomes "20",
            ' so a year read as 29xy turns into 20xy.
            If CUserFact.m_Configuracion.AnyoCurso = -1 Then
                anyo = DateTime.Now.Year.ToString
            ElseIf CUserFact.m_Configuracion.AnyoCurso = 0 Then
                If Integer.Parse(anyo.Substring(0, 2)) > 20 Then
                    anyo = "20" & anyo.Substring(2, 2)
                End If
            Else
                anyo = CUserFact.m_Configuracion.AnyoCurso.ToString
            End If

            ' MesCurso -1 takes the current month, 0 keeps the parsed month, and any other value
            ' is used as given.
            If CUserFact.m_Configuracion.MesCurso = -1 Then
                mes = DateTime.Now.Month.ToString
            ElseIf CUserFact.m_Configuracion.MesCurso = 0 Then
            Else
                mes = CUserFact.m_Configuracion.MesCurso.ToString
            End If

            fecha = dia & "/" & mes & "/" & anyo
        Else
            ' With no date, today's day is combined with the configured month and year, and -1
            ' or 0 take the current month or year.
            fecha = Date.Now.Day & "/" & If(CUserFact.m_Configuracion.MesCurso <= 0, Date.Now.Month.ToString, CUserFact.m_Configuracion.MesCurso.ToString) & "/" & If(CUserFact.m_Configuracion.AnyoCurso <= 0, Date.Now.Year.ToString, CUserFact.m_Configuracion.AnyoCurso.ToString)
        End If
        Return fecha
    End Function

    ''' <summary>
    ''' Reshapes NumeroFactLeidoOCR with the DatoNumero.Formato mask. '!' takes a digit, '?' a
    ''' letter, '$' takes year digits, '*' a digit and switches to free copying, and any other mask
    ''' character is copied literally. "!*" stores only the numeric part, and an empty mask stores
    ''' the number as read.
    ''' </summary>
    Friend Sub DarFormato(Optional ByVal LiberarDatos As Boolean = True)
        If Not String.IsNullOrEmpty(NumeroFactLeidoOCR) Then
            If DatoNumero.Formato = "!*" Then
                DatoNumero.cambiarValor(M_Utilidades.EsNumero(NumeroFactLeidoOCR), CDatoFactura.ETipoIntroduccion.OCR)

            Else
                If Not String.IsNullOrEmpty(Me.DatoNumero.Formato) Then
                    ' Spaces are removed from the read number unless the mask itself contains a
                    ' space.
                    If Not Me.DatoNumero.Formato.Contains(" ") Then NumeroFactLeidoOCR = NumeroFactLeidoOCR.Replace(" ", "")
                    Dim formato As String = Me.DatoNumero.Formato
                    Dim Resultado() As Char
                    Dim i As Integer = 0
                    ' When the read length matches neither the stored value nor the mask, and the
                    ' mask is not longer than the stored value, the stored value replaces the read
                    ' number and DatoNumero stays as it is.
                    If Me.NumeroFactLeidoOCR.Length <> Me.DatoNumero.Valor.ToString.Trim.Length AndAlso
                    formato.Length <> Me.NumeroFactLeidoOCR.Length AndAlso
                    Not formato.Length > Me.DatoNumero.Valor.ToString.Trim.Length Then
                        Me.NumeroFactLeidoOCR = Me.DatoNumero.Valor.ToString.Trim
                        Return
                    End If

                    Dim contAnyo As Integer = 0
                    Dim anyo As String = Now.Year
                    ' Only characters in this set, compared in lowercase, take a mask position.
                    ' Anything else is skipped without advancing i.
                    Dim PermitidosAleatorio As String = "abcdefghijklmnñopqrstuvwxyz-/\" & "0123456789_|. "
                    Dim bYaReescrito As Boolean
                    Dim bCaracterPermitido As Boolean
                    If Not Me.DatoFecha Is Nothing Then
                        If TypeOf DatoFecha.Valor Is DateTime Then
                            anyo = CDate(Me.DatoFecha.Valor).Year
                        End If
                    End If
                    For Each c As Char In NumeroFactLeidoOCR

                        If PermitidosAleatorio.Contains(Char.ToLower(c)) Then
                            ' After a '*', every further allowed character is appended. If the
                            ' last mask character seen was '!', only characters that convert to
                            ' digits are kept; otherwise characters are copied raw. Mask "A-!*"
                            ' with "A-12345" gives "A-12345".
                            If bYaReescrito Then
                                If bCaracterPermitido Then
                                    Dim sNum As String = M_Utilidades.EsNumero(c, True, True)
                                    If String.IsNullOrEmpty(sNum) Then Continue For
                                    ReDim Preserve Resultado(i)
                                    Resultado(i) = CChar(sNum)
                                Else
                                    ReDim Preserve Resultado(i)
                                    Resultado(i) = c
                                End If
                            Else
                                ' Running past the end of the mask stops the scan, so any extra
                                ' characters are dropped.
                                If i >= formato.Length Then Exit For
                                Select Case formato(i)
                                    Case "!"c
                                        bCaracterPermitido = True
                                        Dim sNum As String = M_Utilidades.EsNumero(c, True, True)
                                        ' A character that does not convert to a digit is skipped,
                                        ' and i stays put so the next character tries the same '!'
                                        ' position.
                                        If String.IsNullOrEmpty(sNum) Then Continue For
                                        ReDim Preserve Resultado(i)
                                        Resultado(i) = CChar(sNum)
                                    Case "?"c
                                        Dim PermitoAlfabetico As String = "abcdefghijklmnñopqrstuvwxyz"
                                        bCaracterPermitido = False
                                        If PermitoAlfabetico.Contains(Char.ToLower(c)) Then
                                            ReDim Preserve Resultado(i)
                                            Resultado(i) = c
                                        Else
                                            If Char.IsDigit(c) Then
                                                ' For a digit at a '?' position,
                                                ' remplazarNumeroXLetras may map it to a letter. If
                                                ' it does, the letter is stored and the position
                                                ' advanced; otherwise a space is stored.
                                                Dim LetraXNumero As String = M_Utilidades.remplazarNumeroXLetras(c)
                                                If PermitoAlfabetico.Contains(Char.ToLower(CChar(LetraXNumero))) Then
                                                    ReDim Preserve Resultado(i)
                                                    Resultado(i) = CChar(LetraXNumero)
                                                    i += 1
                                                    Continue For

                                                End If
                                            End If
                                            ReDim Preserve Resultado(i)
                                            Resultado(i) = " "c
                                        End If
                                    Case "$"c
                                        bCaracterPermitido = False
                                        ReDim Preserve Resultado(i)
                                        ' contAnyo counts '$' positions across the whole mask. At
                                        ' the 2nd, the year's last two digits fill the current and
                                        ' previous slots; at the 4th, all four digits overwrite
                                        ' slots i-3 to i.
                                        contAnyo += 1
                                        If contAnyo = 4 Then
                                            Resultado(i - 3) = anyo(0)
                                            Resultado(i - 2) = anyo(1)
                                            Resultado(i - 1) = anyo(2)
                                            Resultado(i) = anyo(3)
                                        ElseIf contAnyo = 2 Then
                                            Resultado(i - 1) = anyo(2)
                                            Resultado(i) = anyo(3)
                                        End If
                                    Case "*"c
                                        Dim sNum As String = M_Utilidades.EsNumero(c, True, True)
                                        If String.IsNullOrEmpty(sNum) Then Continue For
                                        ReDim Preserve Resultado(i)
                                        bYaReescrito = True
                                        Resultado(i) = CChar(sNum)
                                    ' A literal mask character replaces the read character, which
                                    ' only uses up the position.
                                    Case Else
                                        bCaracterPermitido = False
                                        ReDim Preserve Resultado(i)
                                        Resultado(i) = formato(i)
                                End Select
                            End If

                            i += 1
                        End If
                    Next
                    Try
                        ' A result longer than the mask is cut to the mask length, keeping the
                        ' leading characters. If no character took a position, Resultado is
                        ' Nothing, and the exception from .Length is caught, leaving DatoNumero
                        ' unchanged.
                        If Resultado.Length > formato.Length Then
                            Dim nResultado() As Char
                            ReDim nResultado(formato.Length - 1)
                            Dim ic As Integer = 0
                            For ct As Integer = formato.Length - 1 To ic Step -1
                                nResultado(ct) = Resultado(ct)
                            Next

                            ReDim Resultado(formato.Length)
                            Resultado = nResultado
                        End If

                        DatoNumero.cambiarValor(Resultado, CDatoFactura.ETipoIntroduccion.OCR)
                    Catch ex As Exception
                    End Try
                Else
                    Me.DatoNumero.cambiarValor(Me.NumeroFactLeidoOCR, CDatoFactura.ETipoIntroduccion.OCR)
                End If
            End If
        End If
    End Sub


    Public Function comprobarNumeroconFormato(ByRef facturaEncontrada As Boolean, ByVal palabra As String, ByRef factura As String, formato As String) As Integer
        ' With a mask that has no spaces, the word is tested first with its spaces removed and
        ' then piece by piece after splitting on spaces. facturaEncontrada reflects the last piece
        ' tested, while factura keeps the last match. A mask with spaces tests nothing, and the
        ' result is always 0.
        If formato.Split(" ").Length = 1 Then
            Dim PalabraSinEspacio() As String
            ReDim Preserve PalabraSinEspacio(0)
            PalabraSinEspacio(0) = palabra.Replace(" ", String.Empty)
            comprobarFormatoNumero(facturaEncontrada, PalabraSinEspacio, formato, factura)
            PalabraSinEspacio = palabra.Split(" ")
            comprobarFormatoNumero(facturaEncontrada, PalabraSinEspacio, formato, factura)
        Else
            Dim PalabraSinEspacio() As String
            ReDim Preserve PalabraSinEspacio(0)
            PalabraSinEspacio(0) = palabra
        End If
        Return 0
    End Function

    Private Sub comprobarFormatoNumero(ByRef facturaEncontrada As Boolean, ByVal PalabraSinEspacio() As String, formato As String, ByRef factura As String)
        For Each palabra As String In PalabraSinEspacio

            Dim palabraSeparada() As String
            ' Unless the mask contains ':', each piece is also split on ':' and each part tested
            ' separately.
            If formato.Split(":").Length = 1 Then
                palabraSeparada = palabra.Split(":")
            Else
                ReDim Preserve palabraSeparada(0)
                palabraSeparada(0) = palabra
            End If
            Dim i As Integer = 0
            Dim iterFormato As Integer = -1
            For Each palabra1 As String In palabraSeparada
                i = 0
                iterFormato = -1
                comprobarBarra(formato, palabra1)
                ' Any mask containing '*' ends the whole method after the first part, and only
                ' "!*" can match, through IsNumeric.
                If formato.Contains("*") Then
                    facturaEncontrada = False
                    If formato = "!*" Then
                        If IsNumeric(palabra1) Then
                            facturaEncontrada = True
                            factura = palabra1
                        End If

                    End If
                    Exit Sub

                End If
                ' A part matches only at the mask's length. '!' or '$' need a digit, '?' a letter,
                ' and other characters must be equal. iterFormato reaches Length - 1 only when
                ' every position matched, so "!!/!!" matches "12/34" but not "12-34".
                If palabra1.Length = formato.Length Then
                    For Each letra As Char In palabra1
                        If Char.IsDigit(letra) And (formato(i) = "!" Or formato(i) = "$") Then
                            iterFormato = iterFormato + 1
                        ElseIf Char.IsLetter(letra) And formato(i) = "?" Then
                            iterFormato = iterFormato + 1
                        Else
                            If formato(i) = letra Then
                                iterFormato = iterFormato + 1
                            Else
                                iterFormato = -1
                                Exit For
                            End If
                        End If
                        i = i + 1
                    Next

                End If
                If iterFormato = formato.Length - 1 Then

                    facturaEncontrada = True
                    factura = palabra1
                Else
                    facturaEncontrada = False

                End If
            Next
        Next
    End Sub

    Private Sub comprobarBarra(formato As String, ByRef palabra As String)
        ' When the mask contains '/', the word has a different number of '/' segments and the
        ' lengths match, a '1' at each mask slash position is turned into '/'. Mask "!!/!!!!" with
        ' "1211234" gives "12/1234".
        Dim formatobarra() As String = formato.Split("/")
        If formatobarra.Length > 1 Then
            Dim palabrabarra() As String = palabra.Split("/")
            If Not palabrabarra.Length = formatobarra.Length And formato.Length = palabra.Length Then
                Dim i As Integer = 0
                For Each formatoSubString As String In formatobarra
                    Dim indexOcr As Integer = formatoSubString.Length + i
                    If indexOcr < palabra.Length AndAlso palabra(indexOcr) = "1" Then
                        palabra = palabra.Remove(indexOcr, 1).Insert(indexOcr, "/")
                    End If
                    i = i + formatoSubString.Length + 1
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only reads from a file and never assigns zone values. It appends to OrdenConceptos lines
    ''' with no zone, or whose zone's IdDato equals the Conceptos value, when the template has a
    ''' concept zone. bRealizandoOCR is True only for the duration of the call.
    ''' </summary>
    Public Function ObtenerConceptos(ByVal txtOCR As String, ByVal Pag As Integer) As Boolean
        M_Global.bRealizandoOCR = True
        Try
            Dim ResOCR As String

            If Not System.IO.File.Exists(txtOCR) Then Return False
            Dim sReader As IO.Stream = New IO.FileStream(txtOCR, IO.FileMode.Open)
            Dim bBytes(sReader.Length) As Byte
            Try
                sReader.Read(bBytes, 0, bBytes.Length)
                If bBytes.Length > 0 Then ResOCR = System.Text.Encoding.Default.GetString(bBytes)
            Catch ex As Exception
                M_Global.Log(ex.ToString)
            Finally
                sReader.Close()
            End Try

            If ResOCR IsNot Nothing Then
                Dim lineas = ResOCR.Split(Convert.ToChar(13))
                Dim CurrentLin As Integer = 0
                Dim YaCreadoOrdConc As Boolean = False
                Dim ItrSOrdConc As Integer
                For Each linea As String In lineas
                    Dim zona As CZona = Me.obZona(CurrentLin, Pag)
                    If zona Is Nothing OrElse zona.Dato.IdDato = CDatoFactura.ETipoDato.Conceptos Then
                        If Not zonaConceptos Is Nothing Then
                            ''''' = CONCEPTOS
                            If Not YaCreadoOrdConc Then
                                ItrSOrdConc = 0
                                If OrdenConceptos IsNot Nothing Then ItrSOrdConc = OrdenConceptos.Length

                                ReDim Preserve OrdenConceptos(ItrSOrdConc)
                                OrdenConceptos(ItrSOrdConc).pagina = Pag
                                YaCreadoOrdConc = True
                            End If
                            OrdenConceptos(ItrSOrdConc).Conceptos &= vbCrLf & linea.Trim
                        End If

                    End If
                    CurrentLin += 1

                Next
            End If
        Catch ex As Exception
            M_Global.Log(ex.ToString)
        Finally
            M_Global.bRealizandoOCR = False
        End Try
    End Function

    ''' <summary>
    ''' Joins the buffered concept text in ascending page order, picking the lowest remaining page
    ''' on each pass, and skips blank entries. The joined text is written to the concept zone, and
    ''' the buffer is cleared. False is returned only when an exception occurs.
    ''' </summary>
    Public Function CambiarConceptos() As Boolean
        Try
            Dim conceptos As String = ""

            If Not OrdenConceptos Is Nothing AndAlso OrdenConceptos.Length > 0 Then
                Dim tmpOC As New List(Of SOrdConcepto)
                For Each ocr As SOrdConcepto In OrdenConceptos
                    tmpOC.Add(ocr)
                Next
                Dim IdOrdConc As Integer
                While tmpOC.Count > 0
                    ' The first entry with the lowest page wins, so entries for pages 2 and 1 give
                    ' page 1's text first.
                    Dim pagMin As Integer = 500
                    For Each za As SOrdConcepto In tmpOC
                        If za.pagina < pagMin Then
                            pagMin = za.pagina
                            IdOrdConc = tmpOC.IndexOf(za)
                        End If
                    Next

                    If Not String.IsNullOrEmpty(tmpOC(IdOrdConc).Conceptos.Trim) Then
                        conceptos &= tmpOC(IdOrdConc).Conceptos & vbCrLf
                        If conceptos.Length < tmpOC(IdOrdConc).Conceptos.Length Then conceptos = tmpOC(IdOrdConc).Conceptos & vbCrLf
                    End If
                    tmpOC.Remove(tmpOC(IdOrdConc))
                End While
                OrdenConceptos = Nothing
            End If

            If Me.idConceptos > -1 Then Me.m_Zonas(Me.idConceptos).Dato.cambiarValor(conceptos, CDatoFactura.ETipoIntroduccion.OCR)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
#End Region

    Friend Function AddZona(ByVal tipo As CZona.ETipoZona, ByVal tipoDato As CTipoDato, ByVal ordenOCR As Integer, ByVal pagina As Integer) As CZona
        ' Passes no IVA type and tipoAccion 0, so an existing zone of the same data type is
        ' reused.
        Return AddZona(tipo, tipoDato, Nothing, ordenOCR, pagina, 0)
    End Function

    ''' <summary>
    ''' Creates a zone from a template XML node. "ZONA" becomes an OCR zone whose order is the
    ''' node's position, and "ZONA_MANUAL" becomes a manual zone. "titulo" selects the data type,
    ''' and nodes with "idzona" may override order, page and type and carry a DATO child. The final
    ''' call appends a new zone and needs dato to have been set above.
    ''' </summary>
    Friend Function AddZona(ByVal nod As System.Xml.XmlNode, ByVal orden As Integer) As CZona
        Dim dato As CDatoFactura
        Dim tipo1 As CZona.ETipoZona
        Dim ordocr As Integer

        Dim pagina As Integer
        Dim tIntro As CDatoFactura.ETipoIntroduccion

        If nod.Attributes.Count > 0 Then
            If nod.Attributes("titulo") IsNot Nothing Then
                Dim tipo As CDatoFactura.ETipoDato
                Select Case nod.LocalName
                    Case "ZONA"
                        tipo1 = CZona.ETipoZona.ZonaOCR
                        tIntro = CDatoFactura.ETipoIntroduccion.OCR
                        ordocr = orden
                    Case "ZONA_MANUAL"
                        tipo1 = CZona.ETipoZona.ZonaManual
                        tIntro = CDatoFactura.ETipoIntroduccion.Manual
                End Select
                tipo = CType(Integer.Parse(nod.Attributes("titulo").Value), CDatoFactura.ETipoDato)
                If Not M_Utilidades.EsEnTipoDato(tipo) Then
                    ' A type outside EsEnTipoDato with value Otros becomes a custom type named by
                    ' the "otros" attribute. "Ejercicio" gets a numeric value and any other name
                    ' text. New types are added to the shared collection and saved.
                    If Integer.Parse(nod.Attributes("titulo").Value) = CDatoFactura.ETipoDato.Otros Then
                        Dim nombreTipo As String = nod.Attributes("otros").Value
                        If CUserFact.m_TiposDatos Is Nothing Then CUserFact.m_TiposDatos = New ColTiposDatos
                        Dim tip As CTipoDato
                        If Not CUserFact.m_TiposDatos.Contains(nombreTipo) Then
                            If nombreTipo = "Ejercicio" Then
                                tip = New CTipoDato(nombreTipo, nombreTipo, CTipoDato.ETipoValor.Numero, CTipoDato.ETipoComprobacion.NoInterfiere)
                            Else
                                tip = New CTipoDato(nombreTipo, nombreTipo, CTipoDato.ETipoValor.Cadena, CTipoDato.ETipoComprobacion.NoInterfiere)
                            End If

                            CUserFact.m_TiposDatos.Add(tip)
                            ' Created types in a freshly built ColTiposDatos that are missing from
                            ' the user collection by enXML are added before saving.
                            Dim ColTipDato As New ColTiposDatos
                            For Each Tipdato As CTipoDato In ColTipDato
                                If Tipdato.DatoCreado Then
                                    If CUserFact.m_TiposDatos.Item(Tipdato.enXML) Is Nothing Then
                                        CUserFact.m_TiposDatos.Add(Tipdato)
                                    End If
                                End If
                            Next
                            CUserFact.m_TiposDatos.GuardarTiposDatos()
                        Else
                            tip = CUserFact.m_TiposDatos.Item(nombreTipo)
                        End If
                        dato = Me.ColDatos.Item(tip)
                        If dato Is Nothing Then _
                            dato = Me.ColDatos.Add(tip, tIntro, Nothing)
                    End If
                Else
                    If CUserFact.m_TiposDatos Is Nothing Then CUserFact.m_TiposDatos = New ColTiposDatos
                    dato = Me.ColDatos.Item(tipo)
                    If dato Is Nothing Then _
                        dato = Me.ColDatos.Add(tipo, tIntro)
                End If
                If nod.Attributes("pagina") IsNot Nothing Then pagina = Integer.Parse(nod.Attributes("pagina").Value)
            End If
            If nod.Attributes("idzona") IsNot Nothing Then
                For Each atr As System.Xml.XmlAttribute In nod.Attributes
                    Select Case atr.Name
                        Case "ordocr"
                            ordocr = Integer.Parse(atr.Value)
                        Case "pagina"
                            pagina = Integer.Parse(atr.Value)
                        Case "tipo"
                            ' CType converts the attribute text as a number into the enum, so the
                            ' text must be numeric.
                            tipo1 = CType(atr.Value, CZona.ETipoZona)
                    End Select
                Next
                Try
                    ' DATO updates an existing datum with the same type and IVA, or adds a new
                    ' one. Read errors are ignored, and dato keeps the value from "titulo".
                    If nod.SelectSingleNode("DATO") IsNot Nothing Then
                        Try
                            Dim obDato As New CDatoFactura(Nothing, nod.SelectSingleNode("DATO"))
                            If m_ColDatos Is Nothing Then m_ColDatos = New ColDatosFactura(True)
                            dato = Me.ColDatos.Item(obDato.Tipo, obDato.TipoIva)
                            If dato Is Nothing Then
                                dato = Me.ColDatos.Add(nod.SelectSingleNode("DATO"))
                            Else
                                dato.Modificar(nod.SelectSingleNode("DATO"))
                            End If
                        Catch
                        End Try
                    End If
                Catch
                End Try
            End If
        End If

        Return AddZona(tipo1, dato.Tipo, dato.TipoIva, ordocr, pagina, 1)
    End Function

#Region "ADICCION DE ZONAS"
    ''' <summary>
    ''' With tipoAccion 0, the first zone with the same data type, and the same IVA type when one is
    ''' given, is converted and has its order and page set. With tipoAccion 1, a new zone is always
    ''' appended. Both paths that create zones also run AddZonasCalculadas, which can call back into
    ''' this method.
    ''' </summary>
    Friend Function AddZona(ByVal tipo As CZona.ETipoZona, ByVal tipoDato As CTipoDato, ByVal tipoIVA As CTipoIva, ByVal ordenOCR As Integer, ByVal pagina As Integer,
        ByVal tipoAccion As Integer) As CZona

        Dim nuevaZonaCreada As Boolean = True
        Dim Tope As Integer = 0

        Try
            'Sólo borrar automáticas para las que se están calculando.

            If tipo = CZona.ETipoZona.ZonaCalculada OrElse
            tipo = CZona.ETipoZona.ZonaManual Then
                If tipoDato IsNot Nothing Then
                    If tipoDato.tipoComprobacion <> CTipoDato.ETipoComprobacion.NoInterfiere OrElse tipoDato.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion Then
                        Me.EliminarZonasAutomaticas()
                    End If
                End If
            End If

            If Not Zonas Is Nothing Then
                Tope = Zonas.Length

                If tipoAccion = 0 Then
                    For Each Zona As CZona In Me.m_Zonas
                        If Zona.Dato.Tipo.idTipoDato = tipoDato.idTipoDato Then
                            Dim bExisteZona As Boolean
                            If tipoIVA Is Nothing Then
                                bExisteZona = True
                            Else
                                If Zona.Dato.TipoIva.Tipo = tipoIVA.Tipo Then bExisteZona = True
                            End If

                            If bExisteZona Then
                                Zona.CambiarTipo(tipo)
                                Zona.m_ordOcr = ordenOCR
                                Zona.m_Pagina = pagina
                                nuevaZonaCreada = False
                                AddZona = Zona
                                If tipoDato.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
                                    Me.Terminada = True
                                End If
                                Exit For
                            End If
                        End If
                    Next
                End If
            Else
                Tope = 0
            End If

            Dim dato As CDatoFactura
            If tipoAccion = 1 Then
                ' tipoAccion 1 expects the datum to be in ColDatos already, as the XML overload
                ' ensures. With 7 zones, Tope is 7 and the new zone goes to index 7.
                ReDim Preserve Me.m_Zonas(Tope)

                dato = Me.ColDatos.Item(tipoDato, tipoIVA)
                Me.m_Zonas(Tope) = New CZona(Me, Tope, tipo, dato, True)
                Me.m_Zonas(Tope).CambiarTipo(tipo)
                Me.m_Zonas(Tope).m_ordOcr = ordenOCR
                Me.m_Zonas(Tope).m_Pagina = pagina
                AddZona = Me.m_Zonas(Tope)
            End If

            If nuevaZonaCreada Then
                Dim etipoIntro As CDatoFactura.ETipoIntroduccion
                ' The entry mode follows the zone type, and other zone types leave it at its
                ' default.
                Select Case tipo
                    Case CZona.ETipoZona.ZonaCalculada
                        etipoIntro = CDatoFactura.ETipoIntroduccion.Calculo
                    Case CZona.ETipoZona.ZonaManual
                        etipoIntro = CDatoFactura.ETipoIntroduccion.Manual
                    Case CZona.ETipoZona.ZonaOCR
                        etipoIntro = CDatoFactura.ETipoIntroduccion.OCR
                End Select
                dato = Me.ColDatos.Item(tipoDato, tipoIVA)
                If dato Is Nothing Then _
                dato = Me.ColDatos.Add(tipoDato, etipoIntro, tipoIVA)

                ' When tipoAccion 1 has already filled slot Tope, this ReDim keeps the size and
                ' the Nothing test stops a second zone. Otherwise the array grows by one.
                ReDim Preserve Me.m_Zonas(Tope)
                If Me.m_Zonas(Tope) Is Nothing Then
                    Me.m_Zonas(Tope) = New CZona(Me, Tope, tipo, dato, True)
                    Me.m_Zonas(Tope).CambiarTipo(tipo)
                    Me.m_Zonas(Tope).m_ordOcr = ordenOCR
                    Me.m_Zonas(Tope).m_Pagina = pagina
                End If
                AddZona = Me.m_Zonas(Tope)

                If dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
                    If tipo = CZona.ETipoZona.ZonaOCR Then Terminada = True
                End If

                Me.AddZonasCalculadas(dato, tipoIVA)
            End If
            If Not AddZona Is Nothing Then
                If AddZona.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then Me.bComprobadaZonaConceptos = False
            End If
            Return AddZona
        Catch ex As Exception
            Log(ex)
            Return Nothing
        Finally
            ' Only non-automatic, non-calculated zones added outside loading mark the template
            ' unsaved.
            If Not bCargandoPlantilla AndAlso
                Not AddZona Is Nothing AndAlso
            AddZona.Tipo <> CZona.ETipoZona.ZonaAutomatica AndAlso
            AddZona.Tipo <> CZona.ETipoZona.ZonaCalculada Then _
                    Me.Guardada = False
        End Try
    End Function

    ''' <summary>
    ''' Creates or links the zones a datum depends on. A positive TipoDatoRef links this datum both
    ''' ways to an existing zone of that type, or adds a calculated zone for it. Otherwise a
    ''' Porcentaje naming a type is handled the same way, and the reference datum is chosen by
    ''' dialog or taken from refDato. Check types finally make sure a calculated Total exists.
    ''' </summary>
    Public Sub AddZonasCalculadas(ByVal dato As CDatoFactura, ByVal tipoIVA As CTipoIva)
        Try
            If dato.Tipo.TipoDatoRef <> -1 Then
                If dato.Tipo.TipoDatoRef > 0 Then 'El "0" o "-1" No admiten Datos de Referencia
                    If Not CUserFact.m_TiposDatos.Item(dato.Tipo.TipoDatoRef) Is Nothing Then
                        Dim TipDatoRef As CTipoDato = CUserFact.m_TiposDatos.Item(dato.Tipo.TipoDatoRef)
                        Dim nuevoDato As Boolean = True
                        For Each Z As CZona In Me.Zonas
                            ' Is compares the object references, so a match needs the same
                            ' CTipoDato instance from the shared collection, not merely an equal
                            ' one.
                            If Z.Dato.Tipo Is TipDatoRef Then
                                If tipoIVA Is Nothing OrElse Z.Dato.TipoIva.Tipo = tipoIVA.Tipo Then
                                    nuevoDato = False
                                    Z.Dato.AsignarDatoRef(dato)
                                    dato.AsignarDatoRef(Z.Dato)
                                    Exit For
                                End If
                            End If
                        Next
                        If nuevoDato Then
                            Dim Zona As CZona = Me.AddZona(CZona.ETipoZona.ZonaCalculada, TipDatoRef, tipoIVA, -1, -1, 0)
                        End If
                    End If

                Else
                    Dim pcs As Double
                    If Not Double.TryParse(dato.Tipo.Porcentaje, pcs) Then
                        ' A non-numeric Porcentaje such as "id7" has "id" removed and is converted
                        ' with CInt, which gives type 7.
                        Dim Tip As CTipoDato = CUserFact.m_TiposDatos.Item(
                             CInt(dato.Tipo.Porcentaje.Replace("id", "")))
                        If Not Tip Is Nothing Then
                            Dim nuevoDato As Boolean = True
                            For Each Z As CZona In Me.Zonas
                                If Z.Dato.Tipo Is Tip Then
                                    If tipoIVA Is Nothing OrElse Z.Dato.TipoIva.Tipo = tipoIVA.Tipo Then
                                        nuevoDato = False
                                        Z.Dato.AsignarDatoRef(dato)
                                        dato.AsignarDatoRef(Z.Dato)
                                        Exit For
                                    End If
                                End If
                            Next
                            If nuevoDato Then
                                Dim Zona As CZona = Me.AddZona(CZona.ETipoZona.ZonaCalculada, Tip, tipoIVA, -1, -1, 0)
                                dato.AsignarDatoPorcentaje(Zona.Dato)
                                Zona.Dato.AsignarDatoRef(dato)
                            End If
                        End If
                    End If

                    If dato.refDato = -1 Then
                        ' With no reference datum, the user picks one in FrmSelecDatoRef, except
                        ' while loading, when the link is left unset.
                        If Not bCargandoPlantilla Then
                            Dim frmDatosRef As New FrmSelecDatoRef(Me.ColDatos, dato)
                            If frmDatosRef.ShowDialog = Windows.Forms.DialogResult.OK Then
                                dato.AsignarDatoRef(frmDatosRef.DatoSeleccionado, True)
                            End If
                        End If
                    Else
                        Dim dat As CDatoFactura = Me.ColDatos.Item(dato.refDato)
                        If Not dat Is Nothing Then dato.AsignarDatoRef(dat)
                    End If
                End If
            End If

            If dato.Tipo.tipoComprobacion <> CTipoDato.ETipoComprobacion.NoInterfiere Then
                Dim bTotalAñadido As Boolean = False
                For Each Z As CZona In Me.m_Zonas
                    If Z.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Total Then
                        bTotalAñadido = True
                        Exit For
                    End If
                Next

                If Not bTotalAñadido Then
                    Dim datoTotal As CTipoDato = CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Total)
                    Dim Zona As CZona = Me.AddZona(CZona.ETipoZona.ZonaCalculada, datoTotal, Nothing, -1, -1, 0)
                End If
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Public Sub AddTodasZonasCalculadas()
        Try
            ' The upper bound is evaluated once, so zones appended by AddZona during the loop are
            ' not visited.
            For p As Integer = 0 To Me.m_Zonas.Length - 1
                If Not Me.m_Zonas(p) Is Nothing Then
                    AddZonasCalculadas(Me.m_Zonas(p).Dato, Me.m_Zonas(p).Dato.TipoIva)
                End If
            Next
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

#End Region

    Friend Function obZona(ByVal orden As Integer, ByVal pagina As Integer) As CZona
        ' Returns the first zone with this page and OCR order that is not a concept zone. When the
        ' first slot is Nothing, nothing is searched and Nothing is returned.
        If Not IsNothing(Me.m_Zonas(0)) Then
            For Each zona As CZona In Me.m_Zonas
                If zona.Pagina = pagina AndAlso zona.OrdOCR = orden AndAlso
                    zona.Dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.Conceptos Then
                    Return zona
                End If
            Next
        End If

        Return Nothing
    End Function

    Friend Function obZona(ByVal tipoDato As CTipoDato, ByVal tipoIVA As CTipoIva) As CZona
        For Each zona As CZona In Me.m_Zonas
            If zona.Dato IsNot Nothing Then
                If zona.Dato.Tipo Is tipoDato Then
                    ' A Nothing tipoIVA matches any zone of the type, and otherwise the zone's IVA
                    ' type must be equal.
                    If tipoIVA Is Nothing OrElse (Not zona.Dato.TipoIva Is Nothing AndAlso _
                    zona.Dato.TipoIva.Tipo = tipoIVA.Tipo) Then Return zona
                End If
            End If
        Next
        Return Nothing
    End Function


    Public Overrides Function ToString() As String
        Return Me.Nombre
    End Function


    Public Function TieneZonasOCR() As Boolean
        If Not Me.m_Zonas Is Nothing Then
            For Each zona As CZona In Me.m_Zonas
                If zona.Tipo = CZona.ETipoZona.ZonaOCR Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    Public Function IniciarOCR() As Integer
        ' Returns 1 when the template is marked SinOCR and 0 otherwise.
        If SinOCR Then
            Return 1

        End If
        Dim bZonasOCR As Boolean
        For Each zona As CZona In Me.m_Zonas
            If zona.Tipo = CZona.ETipoZona.ZonaOCR Then
                bZonasOCR = True
                Exit For
            End If
        Next

        Return 0
    End Function

    Private Sub volverAHacerOCR()
        ' Sets bFalloOCRAutomatic before calling IniciarOCR.
        Me.bFalloOCRAutomatic = True
        Me.IniciarOCR()
    End Sub

    Friend Sub ImportesAutomaticos()

        ' No automatic amounts are added while any zone takes part in checks or is a Total.
        If ContieneZonasContables() Then Exit Sub

        ' With reading allowed and obDatosFactura present, each non-zero base and tax amount for
        ' the General, Reducido and Superreducido IVA types, plus the total, gets an automatic
        ' zone. AddZona with tipoAccion 0 reuses an existing zone of the same type and IVA. The
        ' value is then stored as Automatico.
        If CUserFact.m_Configuracion.LeerImporte = EImportesAutomaticosOCR.Permite_la_lectura Then
            If M_Global.obDatosFactura Is Nothing Then Exit Sub
            If CUserFact.m_TiposDatos Is Nothing Then CUserFact.m_TiposDatos = New ColTiposDatos
            If M_Global.obDatosFactura.resdbBaseGeneral <> 0 Then
                Dim ZBase As CZona = Me.AddZona(CZona.ETipoZona.ZonaAutomatica,
                    CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Base_Imponible), CUserFact.m_Configuracion.TiposIVA.Item("General"), -1, -1, 0)
                ZBase.Dato.cambiarValor(M_Global.obDatosFactura.resdbBaseGeneral, CDatoFactura.ETipoIntroduccion.Automatico)
            End If
            If M_Global.obDatosFactura.resdbImpIVAGeneral <> 0 Then
                Dim ZIVA As CZona =
                    Me.AddZona(CZona.ETipoZona.ZonaAutomatica, CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Impuesto),
                        CUserFact.m_Configuracion.TiposIVA.Item("General"), -1, -1, 0)
                ZIVA.Dato.cambiarValor(M_Global.obDatosFactura.resdbImpIVAGeneral, CDatoFactura.ETipoIntroduccion.Automatico)
            End If

            If M_Global.obDatosFactura.resdbBaseReducido <> 0 Then
                Dim ZBase As CZona = Me.AddZona(CZona.ETipoZona.ZonaAutomatica, CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Base_Imponible), CUserFact.m_Configuracion.TiposIVA.Item("Reducido"), -1, -1, 0)
                ZBase.Dato.cambiarValor(M_Global.obDatosFactura.resdbBaseReducido, CDatoFactura.ETipoIntroduccion.Automatico)
            End If
            If M_Global.obDatosFactura.resdbImpIVAReducido <> 0 Then
                Dim ZIVA As CZona = Me.AddZona(CZona.ETipoZona.ZonaAutomatica, CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Impuesto), CUserFact.m_Configuracion.TiposIVA.Item("Reducido"), -1, -1, 0)
                ZIVA.Dato.cambiarValor(M_Global.obDatosFactura.resdbImpIVAReducido, CDatoFactura.ETipoIntroduccion.Automatico)
            End If

            If M_Global.obDatosFactura.resdbBaseSuperReducido <> 0 Then
                Dim ZBase As CZona = Me.AddZona(CZona.ETipoZona.ZonaAutomatica, CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Base_Imponible), CUserFact.m_Configuracion.TiposIVA.Item("Superreducido"), -1, -1, 0)
                ZBase.Dato.cambiarValor(M_Global.obDatosFactura.resdbBaseSuperReducido, CDatoFactura.ETipoIntroduccion.Automatico)
            End If
            If M_Global.obDatosFactura.resdbImpIVASuperReducido <> 0 Then
                Dim ZIVA As CZona = Me.AddZona(CZona.ETipoZona.ZonaAutomatica, CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Impuesto), CUserFact.m_Configuracion.TiposIVA.Item("SuperReducido"), -1, -1, 0)
                ZIVA.Dato.cambiarValor(M_Global.obDatosFactura.resdbImpIVASuperReducido, CDatoFactura.ETipoIntroduccion.Automatico)

            End If
            If M_Global.obDatosFactura.resdbTotalFactura <> 0 Then
                Dim ZTotal As CZona =
                    Me.AddZona(CZona.ETipoZona.ZonaAutomatica, CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Total), Nothing, -1,
                        -1, 0)
                ZTotal.Dato.cambiarValor(M_Global.obDatosFactura.resdbTotalFactura, CDatoFactura.ETipoIntroduccion.Automatico)
            End If
        End If
    End Sub


    Private Function ContieneZonasContables() As Boolean
        ' Errors on a single zone, such as a Nothing slot, are skipped. The result is True on the
        ' first zone with a check type or a Total, and False otherwise.
        Try
            If Not Me.Zonas Is Nothing AndAlso Me.Zonas.Length > 0 Then
                For Each zona As CZona In Me.Zonas
                    Try
                        If zona.Dato.Tipo.tipoComprobacion <> CTipoDato.ETipoComprobacion.NoInterfiere _
                                OrElse zona.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Total Then
                            Return True
                        End If
                    Catch
                    End Try
                Next
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Function EliminarZonasXTipo(ByVal tipZona As CZona.ETipoZona) As Boolean
        Try
            ' Each matching zone has its datum removed and its control disposed before its slot is
            ' cleared, and the array is then compacted. The result is False if anything throws,
            ' for example when m_Zonas is Nothing.
            For i As Integer = 0 To Me.m_Zonas.Length - 1
                If Not Me.m_Zonas(i) Is Nothing AndAlso
                Me.m_Zonas(i).Tipo = tipZona Then
                    Me.ColDatos.Remove(Me.m_Zonas(i).Dato)
                    Me.m_Zonas(i).CntrlZona.Dispose()
                    Me.m_Zonas(i) = Nothing
                End If
            Next
            ReDim Preserve Me.m_Zonas(GartaRia.M_Arrays.EliminarNulos(Me.m_Zonas) - 1)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Function EliminarZonasAutomaticas() As Boolean
        Return Me.EliminarZonasXTipo(CZona.ETipoZona.ZonaAutomatica)
    End Function

    ''' <summary>
    ''' Clears values but keeps the layout. Automatic zones are removed, each zone's datum is cloned
    ''' into a new collection, references are relinked and every mode is set to NoAsignado. The new
    ''' collection then replaces ColDatos, and with no zones ColDatos becomes Nothing. Errors are
    ''' swallowed.
    ''' </summary>
    Public Sub LimpiarDatos()
        Try
            If Me.m_Zonas Is Nothing Then
                Me.m_ColDatos = Nothing
                Exit Sub
            End If
            Me.EliminarZonasAutomaticas()
            Dim ColAux As ColDatosFactura = New ColDatosFactura(True)
            For Each z As CZona In Me.m_Zonas
                z.AsignarDato(z.Dato.Clone(ColAux))
                z.bLimpiarZona = True
            Next
            For Each dat As CDatoFactura In ColAux
                ' The reference is looked up in ColAux, so the link points at the cloned datum
                ' rather than the discarded original.
                If dat.refDato > -1 Then dat.AsignarDatoRef(ColAux.Item(dat.refDato))
            Next

            For Each dat As CDatoFactura In ColAux
                dat.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.NoAsignado
            Next
            Me.m_ColDatos = Nothing
            Me.m_ColDatos = ColAux
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Loads the template file as XML and reads the root's settings back from the attributes that
    ''' cargarConfiguracion writes. Booleans use Boolean.Parse. Every child node, including ones
    ''' that yield no zone, advances orden, which becomes the OCR order of "ZONA" nodes.
    ''' </summary>
    Private Sub CargarConfiguracionArchivoPla()
        Try
            Me.ConfiguracionXML = New System.Xml.XmlDocument
            Me.ConfiguracionXML.Load(Me.m_DireccionEnDisco)

            If Me.ConfiguracionXML.DocumentElement.Attributes IsNot Nothing Then
                If Me.ConfiguracionXML.DocumentElement.Attributes("numdecimales") IsNot Nothing Then

                    ' TryParse receives the property ByRef, which Visual Basic copies back after
                    ' the call. A missing or non-integer value falls back to 2 decimals.
                    If Not Integer.TryParse(Me.ConfiguracionXML.DocumentElement.Attributes("numdecimales").Value, Me.NumDecimales) Then
                        Me.NumDecimales = 2
                    End If
                Else
                    Me.NumDecimales = 2
                End If
                If Me.ConfiguracionXML.DocumentElement.Attributes("ocrxportapapeles") IsNot Nothing _
                    Then
                    Me.OCRXPortapapeles = Boolean.Parse(Me.ConfiguracionXML.DocumentElement.Attributes("ocrxportapapeles").Value)
                End If
                If Me.ConfiguracionXML.DocumentElement.Attributes("ocrmatricial") IsNot Nothing Then
                    Me.OCRMatricial = Boolean.Parse(Me.ConfiguracionXML.DocumentElement.Attributes("ocrmatricial").Value)
                End If
                If Me.ConfiguracionXML.DocumentElement.Attributes("sinocr") IsNot Nothing Then
                    Me.SinOCR = Boolean.Parse(Me.ConfiguracionXML.DocumentElement.Attributes("sinocr").Value)
                End If
            End If

            Dim ZonasOCR As System.Xml.XmlNodeList = Me.ConfiguracionXML.DocumentElement.ChildNodes
            Dim orden As Integer = 0
            For Each ZonaOCR As System.Xml.XmlNode In ZonasOCR
                AddZona(ZonaOCR, orden)
                orden += 1
            Next

        Catch ex As Exception
            M_Global.Log(ex)

        End Try
    End Sub

    ''' <summary>
    ''' RutaPlantillaActual "D:\pl\abc\abc" with two pages loads abc.xml, then abc1.xml and abc2.xml
    ''' when present. Each loaded file adds a CAnotacion for its PaginaZonas. A missing base file
    ''' shows a message and loads nothing.
    ''' </summary>
    Private Sub CargarZonasXmlPla()
        Dim Rutaxmlv4 As String

        ' The old list is cleared and then replaced by a new one.
        If _LZonasPlaV4Pagina IsNot Nothing Then LZonasPlaV4Pagina.Clear()
        LZonasPlaV4Pagina = New Generic.List(Of PlantillaXmlV4)
        Rutaxmlv4 = RutaPlantillaActual & ".xml"


        If Not System.IO.File.Exists(Rutaxmlv4) Then
            MessageBox.Show("No se ha encontrado el archivo de plantillas " & Rutaxmlv4, "Error de plantillas", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Dim primerXML As New PlantillaXmlV4
            primerXML.DeserializarDesdeXML(Rutaxmlv4)

            Me.LZonasPlaV4Pagina.Add(primerXML)
            Dim anotacion1 As New CAnotacion(primerXML.PaginaZonas)  'Si la primera Pagina de zonas es mayor que la 1, anotaciones ha de recibir un valor

            Dim RutaanotacionActual As String = ""
            ' The base XML's annotation uses the unnumbered ".obmeza" path.
            anotacion1.RutaAnotacioneV4 = RutaPlantillaActual & ".obmeza"

            Me.AnotacionesImagen.Add(anotacion1)
            Dim numTotalPáginasXML As Integer = primerXML.NumeroTotalPaginas

            ' The page count comes from the base XML, and missing page files are simply skipped.
            For i As Integer = 1 To numTotalPáginasXML

                Rutaxmlv4 = RutaPlantillaActual & i.ToString.Trim & ".xml"

                If IO.File.Exists(Rutaxmlv4) Then

                    Dim xmlDePagina As New PlantillaXmlV4
                    xmlDePagina.DeserializarDesdeXML(Rutaxmlv4)

                    Me.LZonasPlaV4Pagina.Add(xmlDePagina)
                    Dim anotación As New CAnotacion(xmlDePagina.PaginaZonas)
                    RutaanotacionActual = ""
                    ' The annotation file is numbered one below its zone page. For example, page 3
                    ' reads "...2.obmeza", and pages 1 and below have no number.
                    If xmlDePagina.PaginaZonas > 1 Then
                        RutaanotacionActual = (xmlDePagina.PaginaZonas - 1).ToString.Trim

                    End If
                    anotación.RutaAnotacioneV4 = RutaPlantillaActual & RutaanotacionActual & ".obmeza"

                    Me.AnotacionesImagen.Add(anotación)

                End If

            Next
        End If


    End Sub
#End Region
End Class
End Namespace
