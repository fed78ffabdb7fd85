Imports System.IO
Imports System.Reflection
Imports PriviTix
Imports PriviTix.DLLCOM
Imports Xunit

''' <summary>
''' Jobs of the processing screen whose form (FrmControlFacturasPro, with 014's WPF image surface) does not load
''' under Mono: the routines behind its buttons are run as the form calls them, on the state it leaves, from
''' behind the licence check (PriviTixProcesoTests.PrepararSesion).
''' </summary>
<Collection("PriviTix")>
Public Class PriviTixProceso3Tests
    Implements IDisposable

    Private ReadOnly Cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub Dispose() Implements IDisposable.Dispose
        PriviTixProcesoTests.Restablecer()
        Threading.Thread.CurrentThread.CurrentCulture = Cultura
    End Sub

    ''' <summary>The COM object as another program makes it (its licence dialogs closed), then the session state.</summary>
    Private Shared Function Sesion(ByRef raiz As String) As CUserFact
        Dim uf As CUserFact = Nothing
        PriviTixComTests.CerrandoMensajes(Sub() uf = New CUserFact())
        raiz = PriviTixProcesoTests.PrepararSesion()
        Return uf
    End Function

    Private Shared Function Campo(nombre As String) As FieldInfo
        Return GetType(CUserFact).GetField(nombre, BindingFlags.NonPublic Or BindingFlags.Instance)
    End Function

    <Fact>
    Public Sub AutoDetectar_ProveedorPorElTelefonoAprendidoYNoSiEstaEnLaListaNegra()
        Dim raiz As String = Nothing
        Dim uf = Sesion(raiz)
        CUserFact.m_Configuracion.CambiarDirConfigAutoProveedores(Directory.CreateDirectory(Path.Combine(raiz, "AutoProveedores")).FullName)
        Dim provs As New ColProveedores
        provs.Add(New CProveedor(CEmpresa.Persona.Juridica, CEmpresa.Residencia.Residente, PriviTixProcesoTests.NifProveedor, "SUMINISTROS NORTE SL"))
        provs.Add(New CProveedor(CEmpresa.Persona.Juridica, CEmpresa.Residencia.Residente, "A87654323", "PAPELERIA SUR SA"))
        M_Utilidades.GuardarProveedores(provs)
        CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
        Dim cuenta As New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "B11111119", "EMPRESA PRUEBA SL")
        CUserFact.m_CuentasExplotacion = New ColCuentasExplotacion
        CUserFact.m_CuentasExplotacion.Add(cuenta)
        ' The invoice's OCR text carries no NIF: the supplier is known only by what was learnt of it.
        Dim datos As New BelraFen.clsDatosFacturas
        datos.ProcesarResultadoDatosOCR("PAPELERIA SUR SA" & vbCrLf & "Tel: 912 345 678" & vbCrLf & "FACTURA" & vbCrLf & "Numero Factura: F-77" & vbCrLf & "Total Factura: 121,00")
        ' DeteccionCompletaDocumento takes the first account before it calls LocalizarProveedor.
        Campo("CuentaExplotacion").SetValue(uf, cuenta)
        Assert.False(uf.LocalizarProveedor(datos))

        ' AutoDetectar found nobody, so the form shows FrmConfigAutoProveedores: the phone read is kept for the supplier.
        Using f As New FrmConfigAutoProveedores(datos, cuenta)
            f.Show()
            f.cmbProveedores.SelectedItem = f.cmbProveedores.Items.Cast(Of CProveedor).Single(Function(p) p.NIF = "A87654323")
            Assert.Equal("912345678", f.cmbAddTelefonos.Text)
            f.btnAddTelefonos.PerformClick()
        End Using
        Assert.True(uf.LocalizarProveedor(datos))
        Dim encontrado As CProveedor = Campo("Proveedor").GetValue(uf)
        Assert.Equal("A87654323", encontrado.NIF)

        ' "Corregir / seguir buscando" puts the supplier on the blacklist: the same clue no longer finds it.
        Campo("ListaNegraProveedores").SetValue(uf, New CProveedor() {encontrado})
        Campo("Proveedor").SetValue(uf, Nothing)
        Assert.False(uf.LocalizarProveedor(datos))
    End Sub

    <Fact>
    Public Sub Registrar_EnviaLaFacturaCertificadaALosConectoresYMuestraSuResultado()
        Dim raiz = PriviTixProcesoTests.PrepararSesion()
        Dim pdf = Path.Combine(raiz, "doc.pdf")
        File.WriteAllText(pdf, "%PDF-1.4 certificado")
        Dim factura = PriviTixProcesoTests.FacturaDe("F-2024-0155", Path.Combine(raiz, "doc.tif"), "Factura Certificada")
        Assert.True(factura.Registrar("", pdf, False), CUserFact.MensajesError)
        ' The plug-in manager past its usage-code gate, with the folder connector and a user for the account.
        CUserFact.oGestorPlugins = FenbeNiaTests.GestorCargado("PriviTix")
        Dim conector = FenbeNiaTests.CopiaConector()
        CUserFact.oGestorPlugins.AddConector(conector)
        CUserFact.oGestorPlugins.AddUsuarioConector(factura.CuentaExplotacion.NIF, "ana", "", "", "")

        Dim cols As New ColFacturas
        cols.Add(factura)
        Using fep As New FrmEnviaraPlugins(True, True, cols)
            ' The sending thread hands its steps to the form's thread, so nothing is finished before the form shows.
            Threading.Thread.Sleep(1500)
            Assert.NotEqual("Proceso de envío completado", fep.lbInfo.Text)
            fep.Show()
            Dim limite = Date.Now.AddSeconds(30)
            Do While fep.Visible AndAlso Date.Now < limite
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            Assert.False(fep.Visible, "el envío no terminó en 30 s")
        End Using
        Dim resultado = CUserFact.oGestorPlugins.ResultadoUltimoDocEnviado
        Assert.Equal("1", resultado.SelectSingleNode("CONECTORES/CONECTOR[@nombre='" & conector & "']").Attributes("exito").Value)
        ' The folder connector keeps what it is sent beside the copy of it that was loaded.
        Dim cargado = AppDomain.CurrentDomain.GetAssemblies().First(Function(a) a.GetName().Name = "ConectorCarpeta").Location
        Dim enviados = Directory.GetFiles(Path.Combine(Path.GetDirectoryName(cargado), "Documentos"), "*", SearchOption.AllDirectories).Select(Function(e) Path.GetFileName(e))
        Assert.Contains(Path.GetFileName(factura.RutaDocumento), enviados)
        ' With it the invoice data (FacturaXML) as its DatosFactura attachment.
        Assert.Contains(enviados, Function(e) e.EndsWith(Path.GetFileName(factura.RutaDocumento) & ".xml"))

        Using info As New FrmCorrectResultYGestPlug(factura.CuentaExplotacion.NIF, factura.NumeroFactura, factura.Proveedor.NIF, factura.TipoDocumento.Tipo, factura.PeriodoLiquidacion, factura, resultado)
            Assert.Equal(resultado.SelectNodes("CONECTORES/CONECTOR").Count, info.pnDocEnviados.Controls.Count)
            ' Its open and save-copy buttons act on the registered document, which the search finds in the store.
            Dim encontrado As CResultado = GetType(FrmCorrectResultYGestPlug).GetField("resultado", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(info)
            Assert.Equal(factura.RutaDocumento, encontrado.RutaArchivo)
        End Using
        CUserFact.oGestorPlugins.EliminarConector(New PririLia.CItem("ConectorCarpeta", conector))
    End Sub

    <Fact>
    Public Sub FinDeLote_EntregaLasFacturasEnColaAlEnvioEnSegundoPlano()
        ' With the plug-ins extended but not run at registering, btnRegistrar queues the registered certified invoice and
        ' the batch end (finalizarDigiAndOCR; that form does not load here) hands the queue to IniciarEnvioBG, all to be sent.
        Dim raiz = PriviTixProcesoTests.PrepararSesion()
        Dim pdf = Path.Combine(raiz, "doc.pdf")
        File.WriteAllText(pdf, "%PDF-1.4 certificado")
        Dim factura = PriviTixProcesoTests.FacturaDe("F-2024-0156", Path.Combine(raiz, "doc.tif"), "Factura Certificada")
        Assert.True(factura.Registrar("", pdf, False), CUserFact.MensajesError)
        CUserFact.factAEnviar.Add(factura)
        Dim temporales = Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp")

        M_Global.IniciarEnvioBG(True, CUserFact.factAEnviar)
        CUserFact.factAEnviar.Clear()
        Dim lista = Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp").Except(temporales).Single(Function(t) File.ReadAllText(t) = factura.NumOrden & " ")
        Assert.Equal({"-todos", "1", "-archivo", lista}, ArgumentosDelEnvioEnSegundoPlano(lista))
        File.Delete(lista)
    End Sub

    <Fact>
    Public Sub DigitalizarFacturas_ComprobacionesAntesYDespuesDelEscaner()
        Dim raiz As String = Nothing
        Dim uf = Sesion(raiz)
        Dim r As Integer
        M_Global.SalirDeDigiFactIn = True
        Assert.Equal(9, uf.DigitalizarFacturas("Factura"))
        M_Global.SalirDeDigiFactIn = False
        M_Global.NivelLicencia = ENivelLicencia.Buscador
        Assert.Equal(14, uf.DigitalizarFacturas("Factura"))
        M_Global.NivelLicencia = ENivelLicencia.Completa
        ' A limited (Lite) licence past its documents is blocked before anything else.
        EstadoLicencia.MaxDocumentos = 10
        M_Global.LiteBloqueada = True
        r = uf.DigitalizarFacturas("Factura")
        EstadoLicencia.MaxDocumentos = 0
        M_Global.LiteBloqueada = False
        Assert.Equal(8, r)
        Assert.Equal("No se ha podido digitalizar la imagen, DigiFactIn está bloqueado", uf.UltimaExcepcion)
        ' The stand-in scanner has a feeder: its options (FrmUtilADF) come first, and leaving them cancels.
        ' 057's licence window, opened before, is closed too.
        Dim vistos = PriviTixComTests.CerrandoMensajes(Sub() r = uf.DigitalizarFacturas("Factura Electrónica"))
        Assert.Equal(1, r)
        Assert.Contains(vistos, Function(v) v.StartsWith("FrmUtilADF"))
        ' An electronic invoice needs the certificate, which the configuration names and this system lacks.
        CUserFact.m_Configuracion.NoMostrarForm = 1
        GetType(CConfiguracion).GetField("m_certificado", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(CUserFact.m_Configuracion, Path.Combine(raiz, "no.pfx"))
        PriviTixComTests.CerrandoMensajes(Sub() r = uf.DigitalizarFacturas("Factura Electrónica"))
        Assert.Equal(13, r)

        EstadoLicencia.DeboBloquearDigitalizacionNoCertificada = True
        PriviTixComTests.CerrandoMensajes(Sub() r = uf.DigitalizarFacturas("Factura"))
        EstadoLicencia.DeboBloquearDigitalizacionNoCertificada = False
        Assert.Equal(8, r)
        Assert.Equal("Su licencia solo le permite digitalizar documentos certificados", uf.UltimaExcepcion)
        ' Past the checks the scanner (TWAIN stand-in) is reached, and 057's own licence check refuses.
        PriviTixComTests.CerrandoMensajes(Sub() r = uf.DigitalizarFacturas("Factura"))
        Assert.Equal(7, r)
        Assert.Contains("licencia", uf.UltimaExcepcion)
        Assert.True(Directory.Exists(Path.Combine(CUserFact.m_Configuracion.NoProcesadas, "Factura")))
    End Sub
End Class
