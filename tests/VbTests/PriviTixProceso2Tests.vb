' Runs more processing-screen jobs as xUnit tests on the static session state that
' PriviTixProcesoTests.PrepararSesion fills and Restablecer clears, once per test through Dispose.
' Tests that wait on tasks pump window messages through Esperar, and modal dialogs opened by a
' button click are answered by PriviTixProcesoTests.Responder, armed before the click. The
' download test starts a local server on a port from PuertoLibre, sends it a drawn TIFF, then
' reads the document back through FrmDocDigitizer. The other tests cover account and VAT masters,
' amount arithmetic, a percentage linked to another value, and detail-line lists. The Collection
' attribute keeps these classes from running in parallel on that shared state.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports PriviTix
Imports PriviTix.DLLCOM
Imports Xunit

''' <summary>
''' More jobs of the processing screen (DocDigitizer download, masters, VAT types, amounts, supplier
''' detection), run from behind the licence check with the state PriviTixProcesoTests.PrepararSesion sets.
''' </summary>
<Collection("PriviTix")>
Public Class PriviTixProceso2Tests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards, so every test leaves
    ''' the static session state cleared for the next one.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        PriviTixProcesoTests.Restablecer()
    End Sub

    ''' <summary>Runs the UI thread's messages until the task ends, as the program's message loop would.</summary>
    Private Shared Function Esperar(Of T)(tarea As Task(Of T)) As T
        ' The deadline bounds the wait to 30 seconds; at 20 ms per pass that is about 1500 rounds
        ' of message pumping.
        Dim limite = Date.Now.AddSeconds(30)
        ' DoEvents runs work queued to this thread's message loop, so a task whose continuations
        ' are posted here can still complete while the test thread waits.
        Do Until tarea.IsCompleted OrElse Date.Now > limite
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        ' The task is checked before Result is read, so a hung task fails with this message
        ' instead of blocking; once complete, Result returns at once or rethrows the task's
        ' failure.
        Assert.True(tarea.IsCompleted, "sin respuesta en 30 s")
        Return tarea.Result
    End Function

    ''' <summary>
    ''' Port 0 makes the system pick a free loopback port, and the listener is stopped so the server
    ''' can bind it; nothing holds the port between Stop and the server start.
    ''' </summary>
    Private Shared Function PuertoLibre() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim p = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return p
    End Function

    ''' <summary>Without the sent file, the original is downloaded in the same pass and its invoice loads.</summary>
    <Theory, InlineData(False), InlineData(True)>
    Public Sub DocDigitizer_DescargaLaFacturaEnviadaYLaCargaDesdeSuXml(sinOriginal As Boolean)
        ' The session comes first because the configuration object it creates is then given the
        ' server URL, password and database path.
        Dim raiz = PriviTixProcesoTests.PrepararSesion()
        Using servidor = New DocDigitizer.ServidorDocDigitizer(PuertoLibre()).Iniciar()
            CUserFact.m_Configuracion.DocDigitizerUrl = servidor.Url.TrimEnd("/"c)
            CUserFact.m_Configuracion.DocDigitizerPass = "clave"
            CUserFact.m_Configuracion.BBDDConfig = Path.Combine(raiz, "docdigitizer.db")
            Dim provs As New ColProveedores
            ' The supplier and the account are saved as masters so the invoice read back can be
            ' matched to them by NIF.
            provs.Add(New CProveedor(CEmpresa.Persona.Juridica, CEmpresa.Residencia.Residente, PriviTixProcesoTests.NifProveedor, "SUMINISTROS NORTE SL"))
            M_Utilidades.GuardarProveedores(provs)
            Dim tif = Path.Combine(raiz, "enviada.tif")
            Dim cuentas As New ColCuentasExplotacion
            cuentas.Add(New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "B11111119", "EMPRESA PRUEBA SL"))
            M_Utilidades.GuardarCuentasExplotacion(cuentas)
            ' An extra customer line is drawn below the invoice text so the read document carries
            ' the account's NIF.
            Using b = PriviTixProcesoTests.FacturaEscaneada(), g = Drawing.Graphics.FromImage(b), f As New Drawing.Font("DejaVu Sans", 22)
                g.DrawString("Cliente: EMPRESA PRUEBA SL  CIF: B11111119", f, Drawing.Brushes.Black, 120, 900)
                b.Save(tif, Drawing.Imaging.ImageFormat.Tiff)
            End Using
            ' The period later asked of ObtenerDocumentosAsync starts one minute before the send,
            ' so the document sent now falls inside it.
            Dim desde = Date.Now.AddMinutes(-1)
            Assert.Equal(202, Esperar(ComDocDigitizer.EnvioDocDigitizer({tif}, CUserFact.m_Configuracion.DocDigitizerUrl, "clave", CUserFact.m_Configuracion.BBDDConfig)).Estado)

            ' With sinOriginal the sent TIFF is gone and the certified-invoice folder exists, so
            ' the form must fetch the original, and the expected path becomes the document path
            ' with a .tiff extension instead of the sent file.
            If sinOriginal Then
                File.Delete(tif)
                Directory.CreateDirectory(Path.Combine(CUserFact.m_Configuracion.NoProcesadas, "Factura Certificada"))
            End If
            Using frm As New FrmDocDigitizer
                ' The test thread runs no message loop: the awaits go on in the pool.
                Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
                Dim facturas = Esperar(frm.ObtenerDocumentosAsync(desde))
                ' A fresh session folder gives a new database, so the one document sent here is
                ' the only one listed.
                Assert.Equal(1, facturas.Count)
                Dim fac As CFactura = facturas.ArrayFacturas(0)
                Assert.Equal(If(sinOriginal, Path.ChangeExtension(fac.RutaDocumento, "tiff"), tif), fac.RutaDocumento)
                Assert.Equal("B11111119", fac.CuentaExplotacion.NIF)
                Assert.Equal("F-2024-0153", fac.NumeroFactura)
                Assert.Equal(PriviTixProcesoTests.NifProveedor, fac.Proveedor.NIF)
                ' "Cargar seleccionados" with the listed document left unselected loads none.
                frm.Show()
                frm.DataGridView1.ClearSelection()
                frm.btnCargarSeleccionados.PerformClick()
                Assert.Empty(frm.DocumentosSQLite)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub FrmEdCuentasExplotacion_CambiaElNifDeLaCuentaYMueveSuCarpeta()
        ' The session supplies the Procesadas folder under which the account's period folders
        ' live.
        PriviTixProcesoTests.PrepararSesion()
        Dim cuentas As New ColCuentasExplotacion
        cuentas.Add(New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "B11111119", "EMPRESA PRUEBA SL"))
        M_Utilidades.GuardarCuentasExplotacion(cuentas)
        ' A period folder under the old NIF, to check it is moved under the new one when the NIF
        ' changes.
        Directory.CreateDirectory(Path.Combine(CUserFact.m_Configuracion.Procesadas, "B11111119", "2024-03"))
        Using f As New FrmEdCuentasExplotacion(True)
            f.Show()
            ' Responder is armed before btnNif is clicked because the click opens the input box
            ' modally and blocks until the timer fills it and sets OK.
            PriviTixProcesoTests.Responder(Of TormeNia.FrmInputBox)(Sub(d)
                                                   d.txtEntrada.Text = "A87654323"
                                                   d.DialogResult = DialogResult.OK
                                               End Sub)
            f.btnNif.PerformClick()
            f.btnGuardar.PerformClick()
        End Using
        Assert.Equal("EMPRESA PRUEBA SL", M_Utilidades.CuentaExplotacionPorNif("A87654323", True).Nombre)
        Assert.True(Directory.Exists(Path.Combine(CUserFact.m_Configuracion.Procesadas, "A87654323", "2024-03")))
    End Sub

    <Fact>
    Public Sub FrmTiposIVA_AnnadeUnaColeccionDeImpuestosYLaGuarda()
        Dim raiz = PriviTixProcesoTests.PrepararSesion()
        Dim archivo = Path.Combine(raiz, "tiposiva.xml")
        ' The bundled VAT types are written to a file and made the configuration's tax file; 0 is
        ' the success result expected.
        File.WriteAllBytes(archivo, PriviTix.My.Resources.Resources.tiposiva)
        Assert.Equal(0, CUserFact.m_Configuracion.CambiarXMLConfigImpuestos(archivo))
        CUserFact.ColTiposIVA = M_Utilidades.ObtenerColTiposIVA()
        ' The group count is taken from what was loaded, so the check below asks for exactly one
        ' more group whatever the resource holds.
        Dim grupos = CUserFact.ColTiposIVA.Length
        Using f As New FrmTiposIVA()
            f.Show()
            ' The dialog answer fills the abbreviation and description and clicks Button1 itself;
            ' the new group is then saved with btnGuardar.
            PriviTixProcesoTests.Responder(Of FrmColTipoIVA)(Sub(d)
                                                   d.txtSiglas.Text = "IGIC"
                                                   d.txtDescripcion.Text = "Impuesto General Indirecto Canario"
                                                   d.Button1.PerformClick()
                                               End Sub)
            f.btnAnnadir.PerformClick()
            f.btnGuardar.PerformClick()
        End Using
        Dim guardados = M_Utilidades.ObtenerColTiposIVA()
        Assert.Equal(grupos + 1, guardados.Length)
        ' Seleccion is compared against the abbreviation typed into the dialog.
        Assert.Contains("IGIC", guardados.Select(Function(c) c.Seleccion))
    End Sub

    <Fact>
    Public Sub ImportesFactura_BaseIvaYTotalCuadranDesdeCualquieraDeEllos()
        ' Worked numbers at 21%: base 100 gives VAT 100×21/100 = 21 and total 121; total 121 gives
        ' base 121/1.21 = 100 and VAT 21; VAT 21 gives base 21×100/21 = 100.
        Assert.Equal(21.0, CImportesFacturasHelper.CalculoImporteIvaSoloconBase(100, 21))
        Assert.Equal(21.0, CImportesFacturasHelper.CalculoImporteIvaSoloConTotal(121, 21))
        Assert.Equal(100.0, CImportesFacturasHelper.CalculoBaseImponibleSoloconTotal(121, 21))
        Assert.Equal(100.0, CImportesFacturasHelper.CalculoBaseImponibleSoloconIva(21, 21))
        Assert.Equal(121.0, CImportesFacturasHelper.CalculoTotalSoloconBase(100, 21))
        Assert.Equal(121.0, CImportesFacturasHelper.CalculoTotalSoloconIva(21, 21))
        ' With the read total equal to the computed one, a base under 1 counts as not read.
        Assert.True(CImportesFacturasHelper.PareceMejorLeidoBaseImpoQueTotalBase(121, 121, 100, 21))
        Assert.False(CImportesFacturasHelper.PareceMejorLeidoBaseImpoQueTotalBase(121, 121, 0.5, 21))
    End Sub

    <Fact>
    Public Sub ImportesFactura_SoloConLaBaseSeCalculanIvaYTotalAlTipoGeneral()
        ' With only BaseImponible set, ReCalcularCampos fills the other two at the rate of the
        ' type named General: 100 → VAT 21 → total 121.
        Dim importes As New CImportesFactura("General")
        importes.BaseImponible = 100
        importes.ReCalcularCampos()
        Assert.Equal(21.0, importes.ImporteIva)
        Assert.Equal(121.0, importes.TotalBaseImponible)
    End Sub

    <Fact>
    Public Sub DatoConPorcentajeFijo_SeRecalculaDeSuReferenciaCuandoEstaCambia()
        PriviTixProcesoTests.PrepararSesion()
        Dim tImporte As New CTipoDato("Importe", "Imp.", CTipoDato.ETipoValor.Moneda, CTipoDato.ETipoComprobacion.NoInterfiere)
        ' The reference to tImporte and the 15 make Recargo a fixed 15% of Importe: 1000 gives 150
        ' and, after the change, 2000 gives 300.
        Dim tRecargo As New CTipoDato("Recargo", "Rec.", CTipoDato.ETipoValor.Moneda, CTipoDato.ETipoComprobacion.NoInterfiere, tImporte, 15)
        Dim datos As New ColDatosFactura(True)
        Dim importe = datos.Add(tImporte, CDatoFactura.ETipoIntroduccion.OCR, 1000.0)
        Dim recargo = datos.Add(tRecargo, CDatoFactura.ETipoIntroduccion.Calculo, 150.0)
        ' The link must succeed before the change, or changing the importe would not reach the
        ' recargo.
        Assert.True(recargo.AsignarDatoRef(importe))
        M_Global.bRealizandoOCR = False ' no OCR runs while the value changes (an OCR job of an earlier test leaves it set)
        importe.cambiarValor(2000.0, CDatoFactura.ETipoIntroduccion.OCR)
        Assert.Equal(300.0, CDbl(recargo.Valor))
    End Sub

    <Fact>
    Public Sub LineasDetalle_UnaListaHechaDeLaColeccionRecibeSusLineasYLaDejaIgual()
        ' ToList must keep insertion order and return the same instances, not copies, and the
        ' collection must still answer by zero-based index afterwards.
        Dim lineas As New ColLineasDetalle()
        Dim primera As New CLineaDetalleFactura()
        Dim segunda As New CLineaDetalleFactura()
        lineas.Add(primera)
        lineas.Add(segunda)
        Dim lista = lineas.ToList()
        Assert.Equal(2, lista.Count)
        Assert.Same(primera, lista(0))
        Assert.Same(segunda, lista(1))
        Assert.Same(segunda, lineas.Item(1))
    End Sub

End Class
