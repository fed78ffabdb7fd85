Imports System.IO
Imports PriviTix
Imports PriviTix.DLLCOM
Imports Xunit

''' <summary>
''' Search of 044 (CBuscador, as FrmBusquedaAvanzada runs it) over the indexed store of two accounts and periods.
''' </summary>
<Collection("PriviTix")>
Public Class PriviTixBusquedaTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        Restablecer()
    End Sub

    <Fact>
    Public Sub Buscar_FiltraPorCuentaProveedorYPeriodo()
        Dim dir = Preparar()
        Registrar(dir, Cuenta1, 1, "B11111111", "F-1", #3/5/2024#, 100)
        Registrar(dir, Cuenta1, 2, "B22222222", "F-2", #3/20/2024#, 250)
        Registrar(dir, Cuenta1, 3, "B11111111", "F-3", #4/2/2024#, 80)
        Registrar(dir, Cuenta2, 4, "B11111111", "F-4", #5/9/2024#, 40)

        Assert.Equal({"F-1", "F-2", "F-3"}, Buscar(Cuenta1.NIF, "", "", ""))
        Assert.Equal({"F-1", "F-3"}, Buscar(Cuenta1.NIF, "", "B11111111", ""))
        Assert.Equal({"F-3"}, Buscar(Cuenta1.NIF, "", "", "2024-04"))
        Assert.Equal({"F-4"}, Buscar(Cuenta2.NIF, "F-4", "", ""))
    End Sub

    <Fact>
    Public Sub Buscar_DocumentoSinCertificarPorSuTipo()
        Dim dir = Preparar()
        Dim carpeta = Directory.CreateDirectory(Path.Combine(New CPeriodoLiquidacion(Cuenta1, 3, 2024).Directorio, "B11111111", "Albaran")).FullName
        Using imagen As New Drawing.Bitmap(200, 100)
            imagen.Save(Path.Combine(carpeta, "A-1.tif"), Drawing.Imaging.ImageFormat.Tiff)
        End Using
        Dim resultados As ColResultados = Nothing
        Call New CBuscador().Buscar(Cuenta1.NIF, "", "", "Albaran", "", resultados)
        Dim r = resultados.Cast(Of CResultado).Single()
        Assert.Equal({"A-1", "B11111111", "2024-03", "Albaran"}, {r.NumeroDocumento, r.Proveedor, r.Periodo, r.TipoDocumento})
    End Sub

    <Fact>
    Public Sub Buscar_PorFechaDeUnSoloDia()
        Dim dir = Preparar()
        Registrar(dir, Cuenta1, 1, "B11111111", "F-1", #3/5/2024#, 100)
        Registrar(dir, Cuenta1, 2, "B22222222", "F-2", #3/20/2024#, 250)
        ' The index holds the dates as registration writes them.
        Dim indice = Path.Combine(New CPeriodoLiquidacion(Cuenta1, 3, 2024).Directorio, "indFacturas.xml")
        File.WriteAllText(indice, File.ReadAllText(indice).Replace("05/03/2024", "2024-03-05").Replace("20/03/2024", "2024-03-20"))
        Dim resultados As ColResultados = Nothing
        Call New CBuscador().Buscar(Cuenta1.NIF, "", "", "Factura Certificada", "", "", False, "", "", False, "", "", True, "20240305", "20240305", False, "", "", "", resultados, Nothing)
        Assert.Equal({"F-1"}, resultados.Cast(Of CResultado).Select(Function(r) r.NumeroDocumento))
    End Sub

    <Fact>
    Public Sub CResultado_CambiaSoloElPeriodoDeUnDocumentoSinCertificar()
        Preparar()
        Dim carpeta = Directory.CreateDirectory(Path.Combine(New CPeriodoLiquidacion(Cuenta1, 3, 2024).Directorio, "B11111111", "Albaran")).FullName
        Using imagen As New Drawing.Bitmap(200, 100)
            imagen.Save(Path.Combine(carpeta, "A-1.tif"), Drawing.Imaging.ImageFormat.Tiff)
        End Using
        Dim resultados As ColResultados = Nothing
        Call New CBuscador().Buscar(Cuenta1.NIF, "", "", "Albaran", "", resultados)
        Dim r = resultados.Cast(Of CResultado).Single()
        Dim datos As New ColDatosFactura
        datos.Add(CDatoFactura.ETipoDato.PeriodoLiquidacion, CDatoFactura.ETipoIntroduccion.Manual, "4,2024")
        Assert.Equal(0, r.ModificarDatos(Nothing, Nothing, Nothing, datos, ""))
        Assert.Equal("2024-04", r.Periodo)
        Assert.True(File.Exists(r.RutaArchivo), r.RutaArchivo)
    End Sub

    <Fact>
    Public Sub CResultado_CambiaRegistroIvaYProveedorYEliminaConCopia()
        Dim dir = Preparar()
        Registrar(dir, Cuenta1, 1, "B11111111", "F-1", #3/5/2024#, 100)
        Registrar(dir, Cuenta1, 2, "B22222222", "F-2", #3/20/2024#, 250)
        Dim r = Resultado(Cuenta1.NIF, "F-1")

        Assert.Equal(0, r.ModificarRegistroIva("R77"))
        Assert.Contains("<NUMERO_REGISTRO_IVA>R77<", File.ReadAllText(RutaFactura(Cuenta1, #3/5/2024#, "B11111111", "F-1")))
        Assert.True(0 = r.ModificarDatos(Nothing, M_Utilidades.ProveedorPorNif("B22222222"), Nothing, Nothing, ""), CUserFact.MensajesError)
        Assert.Equal({"F-1", "F-2"}, Buscar(Cuenta1.NIF, "", "B22222222", ""))

        r = Resultado(Cuenta1.NIF, "F-1")
        r.HacerCopiaSeguridad = True
        Assert.Equal(0, r.EliminarDocumento(False))
        Assert.Equal({"F-2"}, Buscar(Cuenta1.NIF, "", "", ""))
        Assert.True(File.Exists(Path.Combine(dir, "Procesadas", "backup", "indx", "1")))
        Dim indice2 = Path.Combine(dir, "Procesadas", "indx", "2")
        Assert.True(r.CopiaSeguridadDocumento(indice2, "copias"))
        Assert.False(r.CopiaSeguridadDocumento(indice2, "copias"))
    End Sub

    <Fact>
    Public Sub FrmBusquedaAvanzada_EnviaLasFacturasMarcadasALosConectoresPorElEnvioEnSegundoPlano()
        Dim factura = RegistrarF2YF1(Preparar())
        Dim temporales = Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp")

        Using f As New FrmBusquedaAvanzada()
            f.Show()
            ' The form's lines and frames (PowerPacks shapes) are drawn behind the results, not over them.
            Assert.Same(f.pnResultados, f.pnDisplay.GetChildAtPoint(f.pnResultados.Location + New Drawing.Size(5, 5), GetChildAtPointSkip.Invisible))
            f.cmbCuentasExplotacion.SelectedIndex = f.cmbCuentasExplotacion.FindStringExact("EMPRESA PRUEBA SL")
            BuscarMarcarF2YEnviar(f)
        End Using
        ' The order numbers of the ticked invoices go in a temporary file to NtnSendToPugBG.exe, started beside the program
        ' (ended here: it would wait at the licence check's message).
        Dim lista = Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp").Except(temporales).Single(Function(t) File.ReadAllText(t) = factura.NumOrden & " ")
        Dim argumentos = ArgumentosDelEnvioEnSegundoPlano(lista)
        Assert.Equal({"-todos", "0", "-archivo", lista}, argumentos)
        EnviarEnSegundoPlano(argumentos)
    End Sub

    ''' <summary>
    ''' Runs the background sender's Sub Main with argumentos here (the usage-code gate can only be passed in-process). Its
    ''' CUserFact reads the saved configuration, makes its own plug-in manager, which stops at 024's usage code, and meets
    ''' the licence check of a fresh start, which refuses here: at the refusal's message, the state past both (the store's
    ''' configuration and plug-in manager). F-2's PDF then reaches the folder connector and the list file is gone.
    ''' </summary>
    Private Sub EnviarEnSegundoPlano(argumentos As String())
        Dim lista = argumentos.Last()
        Dim configuracion = CUserFact.m_Configuracion
        Dim gestor = CUserFact.oGestorPlugins
        EstadoLicencia.YaComprobado = False
        EstadoLicencia.PermisoEjecutar = False
        Dim mensajes As Integer
        Dim reloj As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler reloj.Tick, Sub()
                                   For Each m In FormulariosAbiertos().Where(Function(x) x.Modal).ToList()
                                       mensajes += 1
                                       EstadoLicencia.YaComprobado = True
                                       EstadoLicencia.PermisoEjecutar = True
                                       CUserFact.m_Configuracion = configuracion
                                       CUserFact.oGestorPlugins = gestor
                                       m.Close()
                                   Next
                               End Sub
        Dim recibidos = CarpetaRecibidos()
        If File.Exists(Path.Combine(recibidos, "F-2.pdf")) Then File.Delete(Path.Combine(recibidos, "F-2.pdf")) ' left by the other send
        reloj.Start()
        NtnSendToPugBG.EnvioEnSegundoPlano.Main(argumentos)
        reloj.Stop()
        Assert.NotEqual(0, mensajes)
        Assert.False(File.Exists(lista))
        Dim recibido = Function() Directory.Exists(recibidos) AndAlso Directory.GetFiles(recibidos, "F-2.pdf").Any()
        Dim espera2 = Diagnostics.Stopwatch.StartNew()
        Do Until recibido() OrElse espera2.Elapsed.TotalSeconds > 30
            Threading.Thread.Sleep(100)
        Loop
        Assert.True(recibido())
        Dim envio = FormulariosAbiertos().OfType(Of FrmEnviaraPlugins)().Single()
        envio.EndInvoke(Publicar(envio, Sub() envio.Close()))
    End Sub

    <Fact>
    Public Sub FrmBusquedaAvanzada_ListaLosPeriodosYEnviaElNumeroDeOrdenDeCadaFacturaCerrada()
        Dim factura = RegistrarF2YF1(Preparar())
        Assert.Equal(0, New CPeriodoLiquidacion(factura.CuentaExplotacion, 3, 2024).Firmar(True)) ' both are closed invoices now
        Dim temporales = Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp")

        ' The form opens on the default account and lists its periods.
        CUserFact.m_Configuracion.CuentaPorDefecto = factura.CuentaExplotacion.NIF
        Using f As New FrmBusquedaAvanzada()
            f.Show()
            Assert.Equal({"2024-03"}, f.cmbPeriodoTributario.Items.Cast(Of String)())
            BuscarMarcarF2YEnviar(f)
        End Using
        ' The ticked closed invoice's own order number goes to the background sender, which sends it.
        Dim lista = Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp").Except(temporales).Single(Function(t) File.ReadAllText(t) = factura.NumOrden & " ")
        EnviarEnSegundoPlano(ArgumentosDelEnvioEnSegundoPlano(lista))
    End Sub

    ''' <summary>
    ''' F-2, a certified invoice registered as the processing screen registers it (under its order number), and F-1 in the
    ''' same account and period; the folder connector, with a user for the account, in the plug-in manager.
    ''' </summary>
    Private Function RegistrarF2YF1(dir As String) As CFactura
        CUserFact.m_TiposDatos = New ColTiposDatos
        Dim factura = PriviTixProcesoTests.FacturaDe("F-2", Path.Combine(dir, "doc.tif"), "Factura Certificada")
        Assert.True(factura.Registrar("", CrearPdf(Path.Combine(dir, "doc.pdf"), "F-2"), False), CUserFact.MensajesError)
        Registrar(dir, factura.CuentaExplotacion, 7, "B11111111", "F-1", #3/5/2024#, 100)
        CUserFact.oGestorPlugins = FenbeNiaTests.GestorCargado("Pruebas" & Guid.NewGuid.ToString("N"))
        Assert.Equal(0, CUserFact.oGestorPlugins.AddConector(FenbeNiaTests.CopiaConector()))
        Assert.Equal(0, CUserFact.oGestorPlugins.AddUsuarioConector(factura.CuentaExplotacion.NIF, "ana", "", "", ""))
        Return factura
    End Function

    ''' <summary>Searches in the open form, ticks F-2 of the two results and sends it to the plug-ins.</summary>
    Private Sub BuscarMarcarF2YEnviar(f As FrmBusquedaAvanzada)
            Clic(f.btnBuscar)
            Dim espera = Diagnostics.Stopwatch.StartNew()
            Do Until (f.dgvResultados.Rows.Count = 2 AndAlso f.btnBuscar.Text = "&Buscar") OrElse espera.Elapsed.TotalSeconds > 30
                Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
            Dim fila = f.dgvResultados.Rows.Cast(Of Windows.Forms.DataGridViewRow).Single(Function(r) r.Cells.Cast(Of Windows.Forms.DataGridViewCell).Any(Function(c) "F-2".Equals(c.Value)))
            fila.Cells(fila.Cells.Count - 1).Value = True
            Assert.Contains("FrmOpcEnviaraPlug: ", Aceptando(Sub() Clic(f.btnEnviarPlug)))
    End Sub

    Private Function Resultado(cuenta As String, numero As String) As CResultado
        Dim resultados As ColResultados = Nothing
        Call New CBuscador().Buscar(cuenta, numero, "", "Factura Certificada", "", resultados)
        Return resultados.Cast(Of CResultado).Single()
    End Function

    Private Function Buscar(cuenta As String, numero As String, proveedor As String, periodo As String) As String()
        Dim resultados As ColResultados = Nothing
        Call New CBuscador().Buscar(cuenta, numero, proveedor, "Factura Certificada", periodo, resultados)
        Return resultados.Cast(Of CResultado).Select(Function(r) r.NumeroDocumento).OrderBy(Function(n) n).ToArray()
    End Function
    <Fact>
    Public Sub FrmBusquedaAvanzada_ConCuentaDeSesionListaCadaDatoEnSuColumna()
        Dim dir = Preparar()
        Registrar(dir, Cuenta1, 1, "B11111111", "F-1", #3/5/2024#, 100)
        ' A session account drops the account column, as TipoGestion 0 does, also in an office that manages several.
        CUserFact.m_Configuracion.TipoGestion = 1
        CUserFact.CuentaSesion = Cuenta1
        Try
            Using f As New FrmBusquedaAvanzada()
                f.Show()
                Clic(f.btnBuscar)
                Dim espera = Diagnostics.Stopwatch.StartNew()
                Do Until (f.dgvResultados.Rows.Count = 1 AndAlso f.btnBuscar.Text = "&Buscar") OrElse espera.Elapsed.TotalSeconds > 30
                    Windows.Forms.Application.DoEvents()
                    Threading.Thread.Sleep(50)
                Loop
                Dim fila = f.dgvResultados.Rows(0)
                Assert.Equal({"2024-03", "F-1"}, {CStr(fila.Cells(0).Value), CStr(fila.Cells(4).Value)})
                Assert.Null(fila.Cells(fila.Cells.Count - 1).Value) ' the tick box stays unticked
            End Using
        Finally
            CUserFact.CuentaSesion = Nothing
        End Try
    End Sub
End Class
