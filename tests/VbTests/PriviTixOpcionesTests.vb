' Drives PDF-to-TIFF conversion, the about window, certificate assignment, the unreachable
' Procesadas folder, the auto-detection folder and the VAT rate editors through their calls and
' forms. Windows are either closed by CerrandoMensajes, which also returns what it saw, or
' answered by Responder, arranged before the call that opens them. Tests that change the
' configuration file, static flags or the thread culture keep the old value and put it back in
' Finally.
Imports System.IO
Imports PriviTix
Imports PriviTix.DLLCOM
Imports Xunit

''' <summary>
''' 044's COM calls beyond the web API and hot folder (PDF to TIFF, the about window), and the
''' certificate choice and acceptance, and the unreachable Procesadas folder at load; run from behind the licence check (its state set as the check leaves it).
''' </summary>
<Collection("PriviTix")>
Public Class PriviTixOpcionesTests
    ''' <summary>
    ''' Construction is wrapped in CerrandoMensajes so any message it shows is closed instead of
    ''' blocking the test; the object comes out through the captured variable.
    ''' </summary>
    Private Shared Function Crear() As CUserFact
        Dim cuf As CUserFact = Nothing
        PriviTixComTests.CerrandoMensajes(Sub() cuf = New CUserFact("DigiFactIn"))
        Return cuf
    End Function

    <Fact>
    Public Sub CrearTifDesdePdf_YAcercaDe()
        Dim raiz = PriviTixProcesoTests.PrepararSesion()
        Dim pdf = Path.Combine(raiz, "doc.pdf")
        ' A one-paragraph PDF is built with iTextSharp; Close is called inside the Using so the
        ' document is finished before the file stream is disposed.
        Dim doc As New iTextSharp.text.Document()
        Using fs = File.Create(pdf)
            iTextSharp.text.pdf.PdfWriter.GetInstance(doc, fs)
            doc.Open()
            doc.Add(New iTextSharp.text.Paragraph("Factura"))
            doc.Close()
        End Using
        Dim cuf = Crear()
        Dim tif = Path.Combine(raiz, "doc.tif")
        ' The conversion asks 004 for its licence, which the licence stand-in refuses (its window is closed).
        Dim convertido As Boolean = True
        PriviTixComTests.CerrandoMensajes(Sub() convertido = cuf.CrearTifDesdePdf(pdf, tif))
        Assert.False(convertido)
        Assert.False(File.Exists(tif))

        ' CerrandoMensajes returns strings for the windows it closed, so the about window is found
        ' by one starting with FrmAbout.
        Dim vistos = PriviTixComTests.CerrandoMensajes(Sub() cuf.MostrarFormAcercade())
        Assert.Contains(vistos, Function(v) v.StartsWith("FrmAbout"))
    End Sub

    <Fact>
    Public Sub AsignarCertificado_AcuerdoAceptadoQuedaEnCertAceptados()
        Dim raiz = PriviTixProcesoTests.PrepararSesion()
        Dim pfx = Path.Combine(raiz, "prueba.pfx")
        ' The certificate is copied from the test data into the session folder, and that copy's
        ' path is what gets assigned and accepted.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestData", "LorroRa", "prueba.pfx"), pfx)
        M_Global.CntCrr = "prueba" ' as typed in FrmIntroPassword, which asks only when it does not open the file
        ' The time was checked against ROA in this session (hora.roa.es is named in the code: not reached here).
        If M_Global.mtxComprobadaSincronizacion Is Nothing Then M_Global.mtxComprobadaSincronizacion = New Threading.Mutex(True, "ComprobadaSincronizacion")
        ' The agreement form is modal, so accepting it is arranged before AsignarCertificado is
        ' called.
        PriviTixProcesoTests.Responder(Of FrmAcuerdo)(Sub(d) d.DialogResult = DialogResult.OK)
        Dim resultado = CUserFact.m_Configuracion.AsignarCertificado(pfx)
        ' On failure the message shows the result code and the collected error text.
        Assert.True(resultado = 0, resultado & ": " & CUserFact.MensajesError)
        Assert.Equal(pfx, CUserFact.m_Configuracion.Certificado)
        Assert.True(M_Global.EsCertificadoAceptado(pfx))

        ' Declining the agreement keeps the certificate assigned before.
        PriviTixProcesoTests.Responder(Of FrmAcuerdo)(Sub(d) d.DialogResult = DialogResult.Cancel)
        Assert.Equal(1, CUserFact.m_Configuracion.AsignarCertificado(Path.Combine(raiz, "otro.pfx")))
        Assert.Equal(pfx, CUserFact.m_Configuracion.Certificado)
    End Sub
    <Fact>
    Public Sub ProcesadasNoLocalizadas_NuevaRutaOSalir()
        ' This test rewrites the configuration file, so its text is kept here and written back in
        ' Finally.
        Dim archivo = M_Utilidades.ObtenerArchivoConfiguracion()
        Dim original = File.ReadAllText(archivo)
        Try
            Dim raiz = PriviTixProcesoTests.PrepararSesion()
            ' Saving first means a newly built CConfiguracion reads this session's Procesadas
            ' path.
            CUserFact.m_Configuracion.GuardarCambios()
            ' Directory.Delete without recursion needs the folder to be empty; removing it makes
            ' the next load find Procesadas unreachable.
            Directory.Delete(CUserFact.m_Configuracion.Procesadas)
            Dim nueva = Directory.CreateDirectory(Path.Combine(raiz, "Nueva")).FullName
            PriviTixProcesoTests.Responder(Of FrmProcesadasNoLocalizadas)(Sub(d)
                                                                             d.rbContinuarConDigiFactIn.Checked = True
                                                                             d.txtNuevaRuta.Text = nueva
                                                                             d.btnAceptar.PerformClick()
                                                                         End Sub)
            ' Building a CConfiguracion loads the saved settings, meets the missing folder and
            ' opens the answered form; reading back the new path shows the choice was saved.
            Assert.Equal(nueva, New CConfiguracion().Procesadas)
            Assert.False(M_Global.SalirDeDigiFactIn)

            ' Unreachable again: closing the program is chosen.
            Directory.Delete(nueva)
            PriviTixProcesoTests.Responder(Of FrmProcesadasNoLocalizadas)(Sub(d)
                                                                             d.rbCerrarDigiFactIn.Checked = True
                                                                             d.btnAceptar.PerformClick()
                                                                         End Sub)
            ' Constructing again raises the form a second time; the choice to close shows up in
            ' the static SalirDeDigiFactIn flag.
            Dim cerrada As New CConfiguracion()
            Assert.True(M_Global.SalirDeDigiFactIn)
        Finally
            File.WriteAllText(archivo, original)
            ' The static flag and configuration are reset so later tests do not start out set to
            ' close.
            M_Global.SalirDeDigiFactIn = False
            CUserFact.m_Configuracion = New CConfiguracion()
        End Try
    End Sub
    <Fact>
    Public Sub CambiarDirConfigAutoProveedores_SoloCarpetaExistenteYSiembraLosDiccionarios()
        Dim dicc = Path.Combine(PriviTixProcesoTests.PrepararSesion(), "AutoProveedores")
        ' A folder that does not exist yet gives 4 and leaves the setting unchanged; once created,
        ' the same call gives 0 and takes the path.
        Assert.Equal(4, CUserFact.m_Configuracion.CambiarDirConfigAutoProveedores(dicc))
        Assert.NotEqual(dicc, CUserFact.m_Configuracion.DirConfigAutoProveedores)
        Directory.CreateDirectory(dicc)
        Assert.Equal(0, CUserFact.m_Configuracion.CambiarDirConfigAutoProveedores(dicc))
        Assert.Equal(dicc, CUserFact.m_Configuracion.DirConfigAutoProveedores)
        Dim telefonos As New Xml.XmlDocument
        Assert.True(M_Utilidades.CargarDicTelefonos(telefonos))
    End Sub

    <Fact>
    Public Sub FrmTiposIVA_NuevoValorConPuntoDesdeHoySeGuardaComoDecimal()
        Dim raiz = PriviTixProcesoTests.PrepararSesion()
        Dim archivo = Path.Combine(raiz, "tiposiva.xml")
        ' The packaged VAT table is written to a file and made the configured one, then the rate
        ' collection is reloaded from it.
        File.WriteAllBytes(archivo, PriviTix.My.Resources.Resources.tiposiva)
        Assert.Equal(0, CUserFact.m_Configuracion.CambiarXMLConfigImpuestos(archivo))
        CUserFact.ColTiposIVA = M_Utilidades.ObtenerColTiposIVA()
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        ' Under es-ES the decimal separator is a comma, so typing 10.5 with a period tests how the
        ' editor reads it.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Dim pregunta As New Timer With {.Interval = 100}
        AddHandler pregunta.Tick, Sub()
                                      For Each m In FormulariosAbiertos().Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
                                          m.DialogResult = DialogResult.Yes
                                      Next
                                  End Sub
        Try
            Using f As New FrmTiposIVA()
                f.Show()
                Dim txt = f.pnTipoIvas.Controls.OfType(Of TextBox)().First(Function(t) TypeOf t.Tag Is CTipoIva)
                Dim tipo = DirectCast(txt.Tag, CTipoIva)
                ' A period of this rate already starts today; the user types 10.5 and answers Yes.
                tipo.ColAgrFechasIVA.Add(Today, Today.AddYears(1), 7)
                txt.Text = "10.5"
                pregunta.Start()
                ' OnLostFocus is protected, so it is invoked by reflection to run the editor's
                ' focus-loss handling without moving focus; the timer answers Yes to the question
                ' it raises.
                GetType(Control).GetMethod("OnLostFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(txt, {EventArgs.Empty})
                Assert.Equal(10.5, tipo.ValorActual())
                ' Exactly one period still starts today, so 10.5 was taken without a second period
                ' being added for the same day.
                Assert.Single(tipo.ColAgrFechasIVA.Where(Function(p) p.FechaInicio = Today))
            End Using
        Finally
            pregunta.Stop()
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
    End Sub

    <Fact>
    Public Sub FrmAgrFechaIVA_InicioPosteriorDejaElFinDelPeriodo()
        Dim tipo As New CTipoIva("Reducido", 10, New ColTiposIVA("PRU", "Prueba"))
        ' A new rate already has a first period; its end is kept to compare after the edit.
        Dim periodo = tipo.ColAgrFechasIVA.First()
        Dim fin = periodo.FechaFin
        Using f As New FrmAgrFechaIVA(tipo)
            Dim inicio = f.pnFechas.Controls.OfType(Of DateTimePicker)().First(Function(d) d.Tag Is periodo)
            inicio.Value = New Date(2020, 1, 1)
            ' Losing focus applies the picker's date to the period tagged on it.
            GetType(Control).GetMethod("OnLostFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(inicio, {EventArgs.Empty})
        End Using
        Assert.Equal(New Date(2020, 1, 1), periodo.FechaInicio)
        ' Only the start moves; the period keeps the end it had before.
        Assert.Equal(fin, periodo.FechaFin)
    End Sub
End Class
