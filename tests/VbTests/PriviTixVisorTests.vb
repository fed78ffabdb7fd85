' Each test drives FrmVisorPDF through CResultado.VisorDocumento, which opens the viewer on its
' own window thread while the test waits on that call. AlMostrarse is therefore armed first: a
' background thread polls the open forms until the viewer is shown, then runs the test's clicks on
' the viewer's thread. Assertions that fail there cannot reach xUnit directly, so the exception is
' copied into a local and checked only after VisorDocumento returns. Each test builds its store
' with Preparar and registers or loads an invoice before searching or opening it.
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports PriviTix
Imports PriviTix.DLLCOM
Imports Xunit

''' <summary>
''' A search result opened as the search form opens it (CResultado.VisorDocumento), in the certified-invoice viewer
''' FrmVisorPDF on its own window thread, over the indexed store of AlmacenPriviTix.
''' </summary>
<Collection("PriviTix")>
Public Class PriviTixVisorTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit disposes the class instance after every test, so Restablecer runs whether the test
    ''' passed or failed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Restablecer()
    End Sub

    ''' <summary>Runs en on the window thread of the first T that is shown; its failure is kept for the test.</summary>
    Private Shared Sub AlMostrarse(Of T As Form)(en As Action(Of T), fallo As Action(Of Exception))
        Dim hilo As New Thread(Sub()
                                   Dim f As T = Nothing
                                   ' Posting work to a form's thread needs its handle, so the loop
                                   ' waits until the form has one and is also visible. The loop
                                   ' has no time limit, but the thread is a background thread and
                                   ' does not keep the process alive.
                                   Do Until f IsNot Nothing AndAlso f.IsHandleCreated AndAlso f.Visible
                                       Thread.Sleep(100)
                                       ' Only the first open T is taken, so if two viewers are
                                       ' open at once, only that one is driven.
                                       f = FormulariosAbiertos().OfType(Of T)().FirstOrDefault()
                                   Loop
                                   Publicar(f, Sub()
                                                     Try
                                                         en(f)
                                                     Catch ex As Exception
                                                         ' The failure is handed to the test, and then the
                                                         ' window is dismissed, through btnCancelar if it has
                                                         ' one. Without that, the call that opened it would
                                                         ' not return and the test would never reach its
                                                         ' assertions.
                                                         fallo(ex)
                                                         Dim cancelar = f.Controls.Find("btnCancelar", True)
                                                         If cancelar.Length > 0 Then Clic(cancelar(0)) Else f.Close()
                                                     End Try
                                                 End Sub)
                               End Sub) With {.IsBackground = True}
        hilo.Start()
    End Sub

    <Fact>
    Public Sub VisorDocumento_MetadatosEnviosYCambioDeProveedorGuardado()
        Dim dir = Preparar()
        Registrar(dir, Cuenta1, 1, "B11111111", "F-1", #3/5/2024#, 100)
        Dim resultados As ColResultados = Nothing
        Call New CBuscador().Buscar(Cuenta1.NIF, "F-1", "", "Factura Certificada", "", resultados)
        ' Single fails the test unless the search by account NIF and number finds exactly one
        ' result.
        Dim r = resultados.Cast(Of CResultado).Single()
        Dim falloVisor As Exception = Nothing

        ' Sent once through the plug-in manager to the folder connector, as registration sends it.
        Dim conector = FenbeNiaTests.CopiaConector()
        ' A GUID in the name gives each test its own plug-in manager.
        CUserFact.oGestorPlugins = FenbeNiaTests.GestorCargado("Pruebas" & Guid.NewGuid.ToString("N"))
        Assert.Equal(0, CUserFact.oGestorPlugins.AddConector(conector))
        Assert.Equal(0, CUserFact.oGestorPlugins.AddUsuarioConector(Cuenta1.NIF, "ana", "dom", "secreto", ""))
        ' The file that appears in the received folder shows that the connector actually took the
        ' send.
        Assert.True(M_Global.EnviarDocumentoPorPlugins(New CFactura(RutaFactura(Cuenta1, #3/5/2024#, "B11111111", "F-1")), Nothing))
        Assert.True(File.Exists(Path.Combine(CarpetaRecibidos(), "F-1.pdf")))

        AlMostrarse(Of FrmVisorPDF)(Sub(v)
                                        Clic(v.btnMetadatos)
                                        Clic(v.btnRegistroPlugins)
                                        v.ponerProveedor(M_Utilidades.ProveedorPorNif("B22222222"))
                                        Clic(v.btnAceptar)
                                    End Sub, Sub(ex) falloVisor = ex)
        ' The Yes answer goes to the confirmation box that follows btnAceptar. The second search,
        ' by B22222222, shows that answering Yes saves the supplier change.
        Dim dialogos = Aceptando(Sub() Assert.Equal(0, r.VisorDocumento()), DialogResult.Yes)

        Assert.Null(falloVisor)
        ' Dialogs whose titles start with frmClient are left out. Each entry is cut to 18
        ' characters, so only "Se" of the message box's text is compared, and the three dialogs
        ' must come in the order of the clicks.
        Assert.Equal({"FrmMetadatos: ", "FrmDocEnviado: ", "MessageBoxForm: Se"}, dialogos.Where(Function(d) Not d.StartsWith("frmClient")).Select(Function(d) Left(d, 18)).ToArray())
        resultados = Nothing
        ' Finding the invoice under the new supplier's NIF shows that the change was saved.
        Call New CBuscador().Buscar(Cuenta1.NIF, "F-1", "B22222222", "Factura Certificada", "", resultados)
        Assert.Single(resultados.Cast(Of CResultado))
    End Sub

    <Fact>
    Public Sub VisorDocumento_AbreLaFacturaCerradaCargadaConSusDatos()
        Dim dir = Preparar()
        ' A certified invoice registered as the processing screen registers it, in a period closed then.
        CUserFact.m_TiposDatos = New ColTiposDatos
        Dim factura = PriviTixProcesoTests.FacturaDe("F-2", Path.Combine(dir, "doc.tif"), "Factura Certificada")
        Assert.True(factura.Registrar("", CrearPdf(Path.Combine(dir, "doc.pdf"), "F-2"), False), CUserFact.MensajesError)
        CUserFact.m_Proveedores.Add(factura.Proveedor) ' its supplier, as the processing screen keeps it
        ' Signing period 3/2024 of the invoice's account closes it after registration. That is why
        ' the loaded result reports FacturaCerrada as True.
        Assert.Equal(0, New CPeriodoLiquidacion(factura.CuentaExplotacion, 3, 2024).Firmar(True))
        ' Loaded by its order number, from the period closure its index line now names.
        Dim r As New CResultado
        Assert.True(0 = r.Cargar(CInt(factura.NumOrden)), r.UltimaExcepcion)
        Assert.Equal({"F-2", PriviTixProcesoTests.NifProveedor, "B11111119", "2024-03", "True", "True"}, {r.NumeroDocumento, r.Proveedor, r.CuentaExplotacion, r.Periodo, CStr(r.FacturaCerrada), CStr(r.Factura_Certificada.Verificada)})
        Assert.True(File.Exists(r.RutaArchivo))

        Dim falloVisor As Exception = Nothing
        Dim todos As Func(Of Control, IEnumerable(Of Control)) = Nothing
        ' This flattens the control tree depth-first: each child comes before its own descendants.
        ' An "F-2" nested at any depth in pnZonas is found this way.
        todos = Function(c) c.Controls.Cast(Of Control).SelectMany(Function(h) {h}.Concat(todos(h)))
        AlMostrarse(Of FrmVisorPDF)(Sub(v)
                                        Assert.Equal({"SUMINISTROS NORTE SL", "EMPRESA PRUEBA SL"}, {v.ComboProveedor.Text, v.cmbCuentasExplotacion.Text})
                                        Assert.Contains(todos(v.pnZonas), Function(c) c.Text = "F-2")
                                        Clic(v.btnAceptar)
                                    End Sub, Sub(ex) falloVisor = ex)
        Aceptando(Sub() Assert.Equal(0, r.VisorDocumento()))
        Assert.Null(falloVisor)
    End Sub

    <Fact>
    Public Sub UCEnviadosPlugin_VuelveAEnviarAlConectorQueFallo()
        Dim dir = Preparar()
        Registrar(dir, Cuenta1, 1, "B11111111", "F-1", #3/5/2024#, 100)
        Dim factura As New CFactura(RutaFactura(Cuenta1, #3/5/2024#, "B11111111", "F-1"))
        CUserFact.oGestorPlugins = FenbeNiaTests.GestorCargado("Pruebas" & Guid.NewGuid.ToString("N"))
        Assert.Equal(0, CUserFact.oGestorPlugins.AddConector(FenbeNiaTests.CopiaConector()))
        ' Sent before the account had a user on the connector: the history keeps the failure.
        M_Global.EnviarDocumentoPorPlugins(factura, Nothing)
        ' An exito value of "0" on the first CONECTOR node records the failed send, and the row
        ' built from it shows "No Enviado".
        Dim nodo = CUserFact.oGestorPlugins.ResultadoUltimoDocEnviado().SelectSingleNode("CONECTORES/CONECTOR")
        Assert.Equal("0", nodo.Attributes("exito").Value)
        Assert.Equal(0, CUserFact.oGestorPlugins.AddUsuarioConector(Cuenta1.NIF, "ana", "dom", "secreto", ""))
        ' Removing the first copy means the final File.Exists can only pass if the resend wrote
        ' the file again.
        File.Delete(Path.Combine(CarpetaRecibidos(), "F-1.pdf"))
        Using u As New UCEnviadosPlugin(nodo, factura, True)
            Assert.Equal("No Enviado - ConectorCarpeta", u.lbPlugin.Text)
            ' After the user is added, the resend succeeds, and the same row's label changes to
            ' success.
            Clic(u.btnVolverEnviar)
            Assert.Equal("Enviado con éxito - ConectorCarpeta", u.lbPlugin.Text)
        End Using
        Assert.True(File.Exists(Path.Combine(CarpetaRecibidos(), "F-1.pdf")))
    End Sub
End Class
