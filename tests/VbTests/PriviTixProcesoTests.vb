' Holds processing-screen tests plus the helpers the other PriviTix test classes share:
' PrepararSesion puts a granted-licence session with its configuration folders under a new
' temporary root, Restablecer clears it, FacturaEscaneada draws an invoice page, FacturaDe builds
' a CFactura and saves its TIFF, and Responder answers a modal dialog. Each test calls
' PrepararSesion first, saves the masters it needs, then runs OCR, registration or search against
' that root. Dispose runs Restablecer after every test. Registration tests check where the
' document is archived, the period index and search, and the OCR tests read number, date and total
' from the drawn page.
Imports System.Drawing
Imports System.IO
Imports PriviTix
Imports PriviTix.DLLCOM
Imports Xunit

''' <summary>
''' Jobs of the processing screen (scan, OCR, supplier detection, registration), run from behind
''' the licence check: the licence stand-ins refuse, so each test sets the state the check sets.
''' </summary>
<Collection("PriviTix")>
Public Class PriviTixProcesoTests
    Implements IDisposable

    ''' <summary>
    ''' The supplier NIF printed on the drawn page and saved as a master; detection and the
    ''' archive-path check need the two to match, and the CIF test expects it to pass its control
    ''' digit.
    ''' </summary>
    Friend Const NifProveedor As String = "B12345674"

    Public Sub Dispose() Implements IDisposable.Dispose
        Restablecer()
    End Sub

    ''' <summary>Puts back the shared 044 state PrepararSesion and the jobs set, for the next test class.</summary>
    Friend Shared Sub Restablecer()
        ' Both licence flags go back to false, so a later class finds the licence unchecked
        ' instead of granted.
        EstadoLicencia.YaComprobado = False
        EstadoLicencia.PermisoEjecutar = False
        M_Global.NivelLicencia = Nothing
        M_Global.nombreProducto = ""
        CUserFact.MostrarMensajes = True
        ' Configuration and masters are dropped so nothing keeps pointing at a finished test's
        ' temporary folders.
        CUserFact.m_Configuracion = Nothing
        CUserFact.m_Proveedores = Nothing
        CUserFact.m_CuentasExplotacion = Nothing
        CUserFact.m_TiposDocumentos = Nothing
        CUserFact.ProveedoresSesion = Nothing
        CUserFact.oGestorPlugins = Nothing
    End Sub

    ''' <summary>State LicenciaCorrecta and the CUserFact constructor leave after a granted licence.</summary>
    Friend Shared Function PrepararSesion() As String
        ' The GUID in "N" format (32 hex digits, no hyphens) makes each session root unique, so
        ' tests never share archived files or indexes.
        Dim raiz As String = Path.Combine(Path.GetTempPath(), "PriviTix10_" & Guid.NewGuid.ToString("N"))
        EstadoLicencia.YaComprobado = True
        EstadoLicencia.PermisoEjecutar = True
        M_Global.NivelLicencia = ENivelLicencia.Completa
        M_Global.nombreProducto = "DigiFactIn"
        M_Global.SalirDeDigiFactIn = False
        M_Global.ControlLicencia = New ControlLicencias(EnumModalidad.Completa)
        CUserFact.MostrarMensajes = False
        CUserFact.m_Configuracion = New CConfiguracion
        ' NoProcesadas and Procesadas sit under the new root; registration, search and period
        ' folders all resolve from them.
        CUserFact.m_Configuracion.CambiarNoProcesadas(GartaRia.M_Arrays.CreaRuta(Path.Combine(raiz, "NoProcesadas")))
        CUserFact.m_Configuracion.CambiarProcesadas(GartaRia.M_Arrays.CreaRuta(Path.Combine(raiz, "Procesadas")))
        ' MensajesError is emptied so a failed assertion shows only what this test produced.
        CUserFact.MensajesError = ""
        CUserFact.m_Proveedores = Nothing
        CUserFact.m_CuentasExplotacion = Nothing
        CUserFact.m_TiposDocumentos = Nothing
        ' Document data types start as an empty collection rather than Nothing.
        CUserFact.m_TiposDatos = New ColTiposDatos
        Return raiz
    End Function

    ''' <summary>A scanned-looking invoice page that Tesseract reads.</summary>
    Friend Shared Function FacturaEscaneada() As Bitmap
        ' 1240×1754 pixels at 150 dpi is 8.27×11.69 inches, an A4 page at a resolution OCR reads
        ' well.
        Dim b As New Bitmap(1240, 1754)
        b.SetResolution(150, 150)
        Using g = Graphics.FromImage(b), f As New Font("DejaVu Sans", 22)
            g.Clear(Color.White)
            Dim lineas() As String = {"SUMINISTROS NORTE SL", "CIF: " & NifProveedor, "C/ Mayor 1, 28001 Madrid", "", "FACTURA",
                "Numero Factura: F-2024-0153", "Fecha: 15/03/2024", "", "Base Imponible: 100,00", "IVA 21%: 21,00", "Total Factura: 121,00"}
            For i = 0 To lineas.Length - 1
                ' Lines start at y 120 and step 60 pixels, so the eleventh ends near y 720; the
                ' empty entries leave gaps between the supplier, header and amount blocks.
                g.DrawString(lineas(i), f, Brushes.Black, 120, 120 + i * 60)
            Next
        End Using
        Return b
    End Function

    ''' <summary>Answers the first modal dialog of type T that opens, as a user would.</summary>
    Friend Shared Sub Responder(Of T As Form)(respuesta As Action(Of T))
        ' A Windows Forms timer ticks on the UI thread whenever messages are pumped, and the modal
        ' dialog's own loop pumps them, so the handler reaches the dialog while ShowDialog still
        ' blocks the test.
        Dim reloj As New Timer With {.Interval = 100}
        AddHandler reloj.Tick, Sub()
                                   ' Only a modal form of type T is taken, so a non-modal form of
                                   ' the same type that is already open is ignored.
                                   Dim f = FormulariosAbiertos().OfType(Of T)().FirstOrDefault(Function(x) x.Modal)
                                   If f Is Nothing Then Return
                                   ' The timer stops before answering so the dialog is handled
                                   ' once; if no matching dialog opens it keeps ticking.
                                   reloj.Stop()
                                   respuesta(f)
                               End Sub
        reloj.Start()
    End Sub

    <Fact>
    Public Sub DetectarDatosProveedorCompleto_LeeNumeroFechaYTotalDeLaFacturaEscaneada()
        PrepararSesion()
        CUserFact.InstanciarMotorOcr("") ' as the processing screen does: the tessdata folder beside TorneTra.dll
        CUserFact.m_Configuracion.LeerImporte = 1
        Dim provs As New ColProveedores
        provs.Add(New CProveedor(CEmpresa.Persona.Juridica, CEmpresa.Residencia.Residente, NifProveedor, "SUMINISTROS NORTE SL"))
        M_Utilidades.GuardarProveedores(provs)
        Using b = FacturaEscaneada()
            ' The last argument is the page to read; the result holds number, date and total in
            ' that order.
            Dim datos = CUserFact.DetectarDatosProveedorCompleto(b, M_Utilidades.ProveedorPorNif(NifProveedor), 1)
            Assert.Equal("F-2024-0153", CStr(datos(0).Valor))
            Assert.Equal("15/03/2024", CStr(datos(1).Valor))
            Assert.Equal(121D, CDec(datos(2).Valor))
        End Using
    End Sub

    ''' <summary>
    ''' The account becomes the only saved master and the session's list, the drawn page is written
    ''' to tif, and the invoice gets number, date, period and total, which registering needs.
    ''' </summary>
    Friend Shared Function FacturaDe(numero As String, tif As String, Optional tipo As String = "Factura") As CFactura
        Dim cuenta As New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "B11111119", "EMPRESA PRUEBA SL")
        Dim cuentas As New ColCuentasExplotacion
        cuentas.Add(cuenta)
        M_Utilidades.GuardarCuentasExplotacion(cuentas)
        CUserFact.m_CuentasExplotacion = cuentas
        Dim prov As New CProveedor(CEmpresa.Persona.Juridica, CEmpresa.Residencia.Residente, NifProveedor, "SUMINISTROS NORTE SL")
        Dim datos As New ColDatosFactura
        datos.Add(CDatoFactura.ETipoDato.Numero, CDatoFactura.ETipoIntroduccion.OCR, numero)
        datos.Add(CDatoFactura.ETipoDato.Fecha, CDatoFactura.ETipoIntroduccion.OCR, "15/03/2024")
        datos.Add(CDatoFactura.ETipoDato.PeriodoLiquidacion, CDatoFactura.ETipoIntroduccion.Calculo, "3,2024")
        datos.Add(CDatoFactura.ETipoDato.Total, CDatoFactura.ETipoIntroduccion.OCR, "121,00")
        Using b = FacturaEscaneada()
            b.Save(tif, Imaging.ImageFormat.Tiff)
        End Using
        Return New CFactura(cuenta, prov, New CTipoDocumento(tipo), datos)
    End Function

    <Fact>
    Public Sub Registrar_ArchivaLaFacturaEnLaCarpetaDeLaCuentaYElPeriodo()
        Dim raiz = PrepararSesion()
        Dim tif = Path.Combine(raiz, "doc.tif")
        Dim factura = FacturaDe("F-2024-0153", tif)
        ' The TIFF is passed as the image and no PDF; on success the file is moved out of its
        ' place into an archive path that contains the supplier NIF.
        Assert.True(factura.Registrar(tif, "", False), CUserFact.MensajesError)
        Assert.False(File.Exists(tif))
        Assert.True(File.Exists(factura.RutaDocumento), factura.RutaDocumento)
        Assert.Contains(NifProveedor, factura.RutaDocumento)
    End Sub

    <Fact>
    Public Sub Registrar_FacturaCertificadaQuedaEnElIndiceDelPeriodoYSeEncuentraSinTipo()
        ' A new install: the document types are the ones the program ships.
        PriviTixTests.ComoUsuarioNuevo(Sub()
                                           Dim raiz = PrepararSesion()
                                           Dim pdf = Path.Combine(raiz, "doc.pdf")
                                           File.WriteAllText(pdf, "%PDF-1.4 certificado")
                                           Dim factura = FacturaDe("F-2024-0154", Path.Combine(raiz, "doc.tif"), "Factura Certificada")
                                           Assert.True(factura.Registrar("", pdf, False), CUserFact.MensajesError)
                                           ' Single demands exactly one index file anywhere under
                                           ' Procesadas for the registered period.
                                           Dim indice = Directory.GetFiles(CUserFact.m_Configuracion.Procesadas, "indFacturas.xml", SearchOption.AllDirectories).Single()
                                           Dim doc As New Xml.XmlDocument
                                           doc.Load(indice)
                                           Dim entrada = doc.SelectSingleNode("//FACTURAS/FACTURA[@numfact='F-2024-0154']")
                                           Assert.Equal(NifProveedor, entrada.Attributes("nifproveedor").Value)
                                           Assert.Equal("1", doc.SelectSingleNode("//CABECERA/TOTALFACTURAS").InnerText)

                                           ' A search with no type looks in every type the search form loads; the result loads by its order number.
                                           CUserFact.m_TiposDocumentos = M_Utilidades.ObtenerTiposDocumentos(True)
                                           Dim resultados As ColResultados = Nothing
                                           Call New CBuscador().Buscar(factura.CuentaExplotacion.NIF, "", "", "", "", resultados)
                                           Assert.Equal("F-2024-0154", resultados.Cast(Of CResultado).Single().NumeroDocumento)
                                           Dim cargado As New CResultado()
                                           ' Cargar returns 0 on success; the order number is the
                                           ' one assigned when the invoice was registered.
                                           Assert.True(cargado.Cargar(CInt(factura.NumOrden)) = 0, cargado.UltimaExcepcion)
                                           Assert.Equal("F-2024-0154", cargado.NumeroDocumento)
                                       End Sub)
    End Sub

    <Fact>
    Public Sub Registrar_SinNumeroRespondeConElMensajeDelCampoVacio()
        Dim raiz = PrepararSesion()
        Dim tif = Path.Combine(raiz, "doc.tif")
        ' With an empty number Registrar refuses, and the TIFF is still in place, so validation
        ' comes before any file is moved.
        Dim factura = FacturaDe("", tif)
        Assert.False(factura.Registrar(tif, "", False))
        Assert.StartsWith("No se puede registrar un documento sin asignarle un Número de documento", CUserFact.MensajesError)
        Assert.True(File.Exists(tif))
    End Sub

    <Theory>
    <InlineData("B12345674", True)>
    <InlineData("b-1234567-4", True)>
    <InlineData("ESB12345674", True)>
    <InlineData("B12345675", False)>
    <InlineData("I12345674", False)>
    Public Sub Verificar_CIF_CompruebaElDigitoDeControl(cif As String, valido As Boolean)
        Assert.Equal(valido, M_Utilidades.Verificar_CIF(cif))
    End Sub

    <Fact>
    Public Sub DetectarDatosProveedorCompleto_LeeLaPaginaPedidaDeUnTiffDeVariasPaginas()
        Dim raiz = PrepararSesion()
        CUserFact.InstanciarMotorOcr("")
        CUserFact.m_Configuracion.LeerImporte = 1
        Dim provs As New ColProveedores
        provs.Add(New CProveedor(CEmpresa.Persona.Juridica, CEmpresa.Residencia.Residente, NifProveedor, "SUMINISTROS NORTE SL"))
        M_Utilidades.GuardarProveedores(provs)
        ' A blank first page, the invoice on page 2.
        Dim tif = Path.Combine(raiz, "dos.tif")
        ' A blank first page forces the reader to pick page 2 rather than default to the first.
        Dim blanca As New Bitmap(1240, 1754)
        Using g = Graphics.FromImage(blanca)
            g.Clear(Color.White)
        End Using
        Using t As New TiffImage.InMemoryTiff(blanca), factura = FacturaEscaneada()
            t.MergeToFile(tif, {factura})
        End Using
        ' The shared page count is set to 2 before the read, matching the two pages merged into
        ' the file.
        CUserFact.PaginaTotal = 2
        Using b As New Bitmap(tif)
            Dim datos = CUserFact.DetectarDatosProveedorCompleto(b, M_Utilidades.ProveedorPorNif(NifProveedor), 2)
            Assert.Equal("F-2024-0153", CStr(datos(0).Valor))
        End Using
    End Sub

End Class
