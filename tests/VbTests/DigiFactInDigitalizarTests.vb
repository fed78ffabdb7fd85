Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices
Imports PriviTix
Imports PriviTix.DLLCOM
Imports Xunit

''' <summary>
''' 037's token mode (a file and a token on the command line) run through its start routine, behind the licence
''' check of its signer (the flag the check would set is set; the licence stand-in refuses).
''' </summary>
<Collection("PriviTix")>
Public Class DigiFactInDigitalizarTests
    Implements IDisposable

    Private ReadOnly _archivo As String = M_Utilidades.ObtenerArchivoConfiguracion()
    Private ReadOnly _original As String = File.ReadAllText(_archivo)

    Public Sub Dispose() Implements IDisposable.Dispose
        File.WriteAllText(_archivo, _original)
        AlmacenPriviTix.Restablecer()
    End Sub

    ' The program's start event with its command line.
    Private Shared Function Iniciar(ParamArray argumentos() As String) As StartupEventArgs
        Dim e As New StartupEventArgs(New ReadOnlyCollection(Of String)(argumentos))
        Dim tipo As Type = GetType(Global.DigiFactIn.Digitalizar.ntnUsePdfSing).Assembly.GetType("DigiFactIn.Digitalizar.My.MyApplication")
        Dim app As Object = Activator.CreateInstance(tipo, True)
        PriviTixComTests.CerrandoMensajes(Sub() tipo.GetMethod("MyApplication_Startup", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(app, {app, e}))
        Return e
    End Function

    <Fact>
    Public Sub PrimerInicio_EstableceLasOpcionesDeFirma()
        ' A user's first start: no Configuracion.xml yet (a new user folder). General's constructor sets the signing
        ' options so.
        Dim usuario As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "DigitalizarTests_" & Guid.NewGuid.ToString("N"))).FullName)
        Try
            Dim cf As New Global.DigiFactIn.Digitalizar.EstablecerConfiguracionFirma
            cf.Establecer()
            Assert.Equal("", cf.OFV.password_selladoTiempo)
            Assert.Equal("256", cf.OFV.sha)
        Finally
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", usuario)
        End Try
    End Sub

    <Fact>
    Public Sub ModoToken_FirmaElPdfEnSuCarpetaDeNoProcesadas()
        Dim raiz As String = PriviTixProcesoTests.PrepararSesion()
        ' The certificate chosen and accepted in the options, as PriviTixOpcionesTests does (the time was checked).
        M_Global.CntCrr = "" ' the certificate's password (none), as typed in FrmIntroPassword
        If M_Global.mtxComprobadaSincronizacion Is Nothing Then M_Global.mtxComprobadaSincronizacion = New Threading.Mutex(True, "ComprobadaSincronizacion")
        PriviTixProcesoTests.Responder(Of FrmAcuerdo)(Sub(d) d.DialogResult = DialogResult.OK)
        Assert.Equal(0, CUserFact.m_Configuracion.AsignarCertificado(PruebasPdf.CrearPfx(Path.Combine(raiz, "c.pfx"), "")))
        CUserFact.m_Configuracion.SelladoTiempo = 0
        CUserFact.m_Configuracion.GuardarCambios()
        ' The signer asks the licence agent, whose window is closed (refused); General is touched only inside the
        ' lambda, so that its signer is made there.
        PriviTixComTests.CerrandoMensajes(Sub()
                                              Global.DigiFactIn.Digitalizar.General.UsePdfSing = New Global.DigiFactIn.Digitalizar.ntnUsePdfSing
                                              PruebasPdf.Validado(GetType(Global.DigiFactIn.Digitalizar.ntnUsePdfSing).GetField("_ntnPdfSing", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Global.DigiFactIn.Digitalizar.General.UsePdfSing))
                                          End Sub)
        Dim pdf As String = PruebasPdf.CrearPdf(Path.Combine(raiz, "factura.pdf"))

        ' The code takes a path with backslashes (MONO_IOMAP=all maps them).
        Assert.True(Iniciar(pdf.Replace("/", "\"), "/token-tornero.digitalizar.TokenPdf").Cancel)
        Dim firmado As String = Path.Combine(raiz, "NoProcesadas", "Factura Certificada", "factura.pdf")
        Assert.Equal(1, PruebasPdf.FirmasValidas(firmado))
        Assert.False(File.Exists(pdf))

        ' A token from another program is refused and the file is left as it was.
        pdf = PruebasPdf.CrearPdf(Path.Combine(raiz, "otra.pdf"))
        Assert.True(Iniciar(pdf.Replace("/", "\"), "/token-otro.digitalizar.TokenPdf").Cancel)
        Assert.True(File.Exists(pdf))
    End Sub

    <Fact>
    Public Sub ModoToken_UnaOpcionConSuValorNoSeTomaPorArchivo()
        Dim raiz As String = PriviTixProcesoTests.PrepararSesion()
        M_Global.CntCrr = ""
        If M_Global.mtxComprobadaSincronizacion Is Nothing Then M_Global.mtxComprobadaSincronizacion = New Threading.Mutex(True, "ComprobadaSincronizacion")
        PriviTixProcesoTests.Responder(Of FrmAcuerdo)(Sub(d) d.DialogResult = DialogResult.OK)
        Assert.Equal(0, CUserFact.m_Configuracion.AsignarCertificado(PruebasPdf.CrearPfx(Path.Combine(raiz, "c.pfx"), "")))
        CUserFact.m_Configuracion.SelladoTiempo = 0
        CUserFact.m_Configuracion.GuardarCambios()
        PriviTixComTests.CerrandoMensajes(Sub()
                                              Global.DigiFactIn.Digitalizar.General.UsePdfSing = New Global.DigiFactIn.Digitalizar.ntnUsePdfSing
                                              PruebasPdf.Validado(GetType(Global.DigiFactIn.Digitalizar.ntnUsePdfSing).GetField("_ntnPdfSing", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Global.DigiFactIn.Digitalizar.General.UsePdfSing))
                                          End Sub)
        Dim pdf As String = PruebasPdf.CrearPdf(Path.Combine(raiz, "factura.pdf"))

        ' The option and its value come before the file, as a caller passes them.
        Assert.True(Iniciar("/tipoDocumento", "Factura", pdf.Replace("/", "\"), "/token-tornero.digitalizar.TokenPdf").Cancel)
        Assert.Equal(1, PruebasPdf.FirmasValidas(Path.Combine(raiz, "NoProcesadas", "Factura Certificada", "factura.pdf")))
    End Sub

    <Fact>
    Public Sub EsperaPlain_SeCierraAunqueSeTermineNadaMasComenzar()
        Dim anterior = Global.DigiFactIn.Digitalizar.EsperaPlain.i
        Global.DigiFactIn.Digitalizar.EsperaPlain.ComenzarEsperaPlain("Comprobando usuario y contraseña")
        Global.DigiFactIn.Digitalizar.EsperaPlain.terminarEsperaPlain()
        Dim limite = Date.Now.AddSeconds(5)
        While Not (Global.DigiFactIn.Digitalizar.EsperaPlain.i IsNot anterior AndAlso Global.DigiFactIn.Digitalizar.EsperaPlain.i.IsDisposed) AndAlso Date.Now < limite
            Threading.Thread.Sleep(100)
        End While
        Assert.NotSame(anterior, Global.DigiFactIn.Digitalizar.EsperaPlain.i)
        Assert.True(Global.DigiFactIn.Digitalizar.EsperaPlain.i.IsDisposed)
    End Sub

    <Fact>
    Public Sub EdTiposDocumentos_ElTipoEliminadoSaleDeLaColeccionDevuelta()
        Dim tipos As New ColTiposDocumentos
        tipos.Add(New CTipoDocumento("Albarán"))
        tipos.Add(New CTipoDocumento("Pedido"))
        Using frm As New Global.DigiFactIn.Digitalizar.FrmEdTiposDocumentos(tipos)
            frm.lstBTiposDocumentos.SelectedItem = tipos.item("Pedido")
            ' The user deletes the selected type and answers OK to the confirmation; the form returns its collection on OK.
            PriviTixProcesoTests.Responder(Of Form)(Sub(d) d.DialogResult = DialogResult.OK)
            GetType(Global.DigiFactIn.Digitalizar.FrmEdTiposDocumentos).GetMethod("btnEliminar_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {frm, EventArgs.Empty})
            Assert.Equal(1, frm.lstBTiposDocumentos.Items.Count)
            Assert.Equal(New String() {"Albarán"}, CType(frm.TiposDocumentos, ColTiposDocumentos).Select(Function(x) x.Tipo).ToArray())
        End Using
    End Sub
End Class
