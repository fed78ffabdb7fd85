' Changes settings through the options form and its dialogs, then builds a new CConfiguracion to
' check what was saved, as the next start would read it. The configuration file is read when each
' test instance is created and written back in Dispose, and CUserFact gets a fresh configuration,
' so every test leaves the file as it found it. Sesion makes sure a session exists first.
' ConOpciones shows FrmOpciones, applies changes, answers or closes modal dialogs from a timer and
' saves, and Clic fires buttons on tabs that are not shown. Other tests cover restoring an
' unreachable suppliers file from its backup, update checks against a local HTTP server, scanner
' choice, and document-type export and import.
Imports System.IO
Imports Xunit
Imports PriviTix
Imports PriviTix.DLLCOM

''' <summary>
''' 044's configuration (CConfiguracion over Configuracion.xml in the user's configuration folder), the options form
''' that saves it, and the restore of a configuration file that can no longer be reached from its backup.
''' </summary>
<Collection("PriviTix")>
Public Class PriviTixConfiguracionTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates one instance per test, so both fields are read before that test changes
    ''' anything, and Dispose restores exactly what it started with.
    ''' </summary>
    Private ReadOnly _archivo As String = M_Utilidades.ObtenerArchivoConfiguracion()
    Private ReadOnly _original As String = File.ReadAllText(_archivo)

    Public Sub New()
        EstadoLicencia.YaComprobado = True
        EstadoLicencia.PermisoEjecutar = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.WriteAllText(_archivo, _original)
        ' A new CConfiguracion replaces whatever a test installed, so later tests read the
        ' restored file.
        CUserFact.m_Configuracion = New CConfiguracion()
    End Sub

    <Fact>
    Public Sub Opciones_LoGuardadoSeCargaEnElSiguienteInicio()
        ' A new install: its document type is the configured default the program ships (none is chosen here).
        PriviTixTests.ComoUsuarioNuevo(Sub()
                                           Sesion()
                                           PriviTixComTests.CerrandoMensajes(Sub()
                                                                                 ' Show followed by DoEvents lets the form finish
                                                                                 ' loading before its checkboxes change. The save
                                                                                 ' button then writes them.
                                                                                 Using frm As New FrmOpciones()
                                                                                     frm.Show()
                                                                                     Application.DoEvents()
                                                                                     frm.chkEncriptacion.Checked = True
                                                                                     frm.chkPaginaSeparadora.Checked = True
                                                                                     frm.btnGuardarCambios.PerformClick()
                                                                                 End Using
                                                                             End Sub)
                                           ' The next start is a new process: its first configuration is built before CUserFact holds one.
                                           CUserFact.m_Configuracion = Nothing
                                           ' Encryption reads back as True and the separator page
                                           ' as 1 from the saved file alone.
                                           Dim siguiente As New CConfiguracion()
                                           Assert.True(siguiente.PdfEncriptar)
                                           Assert.Equal(1, siguiente.PaginaSeparadora)
                                       End Sub)
    End Sub

    <Fact>
    Public Sub Opciones_EscapeCierraElDialogoSinGuardarLoCambiado()
        Sesion()
        ' This is the value before the dialog opens. After Escape, the shared configuration must
        ' still hold it.
        Dim cognitivo = CUserFact.m_Configuracion.UtilizarOCRcognitivo
        ' The options on a thread of their own, as the panel runs them: a box is ticked, then Escape is pressed.
        Dim hilo As New Threading.Thread(Sub()
                                             Dim frm As New FrmOpciones()
                                             ' Acting in Shown ensures the form has finished
                                             ' loading. ProcessDialogKey is protected, so
                                             ' reflection calls it with Escape, as a real key
                                             ' press would.
                                             AddHandler frm.Shown, Sub()
                                                                       frm.ocrCognitivoCheckBox.Checked = Not cognitivo
                                                                       GetType(FrmOpciones).GetMethod("ProcessDialogKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {Keys.Escape})
                                                                   End Sub
                                             Application.Run(frm)
                                         End Sub)
        ' WinForms needs an STA thread. Joining with a 60-second limit fails the test instead of
        ' hanging if Escape does not close the form.
        hilo.SetApartmentState(Threading.ApartmentState.STA)
        hilo.Start()
        Assert.True(hilo.Join(60000))
        Assert.Equal(cognitivo, CUserFact.m_Configuracion.UtilizarOCRcognitivo)
    End Sub

    <Fact>
    Public Sub ArchivoInaccesible_SeRestauraDeLaCopiaDeSeguridad()
        Dim dir = Path.Combine(Path.GetTempPath(), "PriviTixCfg" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Dim proveedores = Path.Combine(dir, "proveedores.xml")
        File.WriteAllText(proveedores, "<PROVEEDORES/>")
        Dim cfg As New CConfiguracion()
        CUserFact.m_Configuracion = cfg
        ' The suppliers file in a temporary folder becomes the configured one and is saved, so
        ' every later load refers to that path.
        Assert.Equal(0, cfg.CambiarXMLConfigProveedores(proveedores))
        cfg.GuardarCambios()
        Dim copias As New ControlCopiasSeguridad()
        ' Any existing suppliers backup is deleted first, so the wait below can only end on the
        ' backup the next load creates.
        If copias.ExisteBackUp(ControlCopiasSeguridad.TipoCopiaSeguridad.PROVEEDORES) Then File.Delete(copias.RutaUltimaCopiaSeguridad(ControlCopiasSeguridad.TipoCopiaSeguridad.PROVEEDORES))
        Dim cargada As New CConfiguracion() ' loading it makes today's backup, on its own thread
        Dim espera = Date.Now.AddSeconds(10)
        ' Waits up to 10 seconds, polling every 100 ms, for the backup written on another thread.
        While Not copias.ExisteBackUp(ControlCopiasSeguridad.TipoCopiaSeguridad.PROVEEDORES) AndAlso Date.Now < espera
            Threading.Thread.Sleep(100)
        End While
        ' With the configured file gone, the next load shows FrmNoConfiguracion.
        File.Delete(proveedores)

        Dim vistos As New List(Of String)
        ' The radio button to tick is held in a variable, so the second half can switch choices
        ' while reusing the same timer handler.
        Dim eleccion As Func(Of FrmNoConfiguracion, RadioButton) = Function(f) f.rbContinuarRecuperar
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f In FormulariosAbiertos().OfType(Of FrmNoConfiguracion).Where(Function(x) x.Visible).ToList()
                                   vistos.Add(f.Name)
                                   eleccion(f).Checked = True
                                   f.btnAceptar.PerformClick()
                               Next
                           End Sub
        t.Start()
        ' The timer ticks on this thread, during the dialog's modal loop inside the constructor.
        ' On each tick it picks the chosen option and accepts.
        Dim restaurada As New CConfiguracion()
        t.Stop()

        Assert.Single(vistos)
        ' Recovering keeps the configured path and rewrites the file from the backup, so it again
        ' holds the empty PROVEEDORES element.
        Assert.Equal(proveedores, restaurada.XMLConfigProveedores)
        Assert.Equal("<PROVEEDORES />", Xml.Linq.XElement.Load(proveedores).ToString())

        ' Unreachable again, and going on without saving: this session works on the backup copy, and the next start
        ' asks again for the configured file.
        File.Delete(proveedores)
        eleccion = Function(f) f.rbContinuarNoGuardar
        t.Start()
        Dim sinGuardar As New CConfiguracion()
        Dim siguiente As New CConfiguracion()
        t.Stop()
        ' One dialog from the recovery plus two here. Going on without saving leaves the missing
        ' path configured, so the second load asks again.
        Assert.Equal(3, vistos.Count)
        ' That session works on the latest backup's path, and the configured file is not
        ' recreated.
        Assert.Equal(copias.RutaUltimaCopiaSeguridad(ControlCopiasSeguridad.TipoCopiaSeguridad.PROVEEDORES), sinGuardar.XMLConfigProveedores)
        Assert.False(File.Exists(proveedores))
    End Sub

    <Fact>
    Public Sub CopiaDeSeguridadVacia_DeCuentasEnLaCarpetaDeUnUsuarioNuevo()
        ' Going on without an unreachable accounts file, with no backup yet, starts from an empty accounts backup.
        PriviTixTests.ComoUsuarioNuevo(Sub()
                                           Dim copias As New ControlCopiasSeguridad()
                                           ' CrearBackUpVacio returns the path of a new, empty
                                           ' backup. That backup then counts as the latest, and
                                           ' its root element is CUENTASEXPLOTACION.
                                           Dim ruta = copias.CrearBackUpVacio(ControlCopiasSeguridad.TipoCopiaSeguridad.CUENTAS_EXPLOTACION)
                                           Assert.Equal(ruta, copias.RutaUltimaCopiaSeguridad(ControlCopiasSeguridad.TipoCopiaSeguridad.CUENTAS_EXPLOTACION))
                                           Assert.Equal("CUENTASEXPLOTACION", Xml.Linq.XElement.Load(ruta).Name.LocalName)
                                       End Sub)
    End Sub

    <Fact>
    Public Sub Actualizacion_SeCompruebaYSeDescargaDelServidor()
        Dim dir = Path.Combine(Path.GetTempPath(), "PriviTixAct" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "web"))
        File.WriteAllBytes(Path.Combine(dir, "web", "setup.exe"), {1, 2, 3, 4})
        ' Port 0 lets the server take a free port, which is read back from servidor.Port.
        Dim servidor = UpdateServer.UpdateServer.Start(Path.Combine(dir, "web"), 0)
        Dim url = "http://127.0.0.1:" & servidor.Port & "/"
        ' The version checked is the one of the PriviTix.dll installed beside the program, in the folder the installer
        ' records (here, the tests').
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\LorviVex\DigiFactIn 4", "PATH", AppContext.BaseDirectory)
        ' The versions file lists one update under the installed file version, built from its four
        ' parts, so the check finds the running version there.
        Dim instalada = FileVersionInfo.GetVersionInfo(GetType(CUserFact).Assembly.Location)
        File.WriteAllText(Path.Combine(dir, "web", "versiones.xml"), "<VERSIONES><VERSION id=""" & String.Join(".", instalada.FileMajorPart, instalada.FileMinorPart, instalada.FileBuildPart, instalada.FilePrivatePart) & """><ACTUALIZACION><VERSION>4.1</VERSION><FICHERO>" & url & "setup.exe</FICHERO>" &
                          "<HASH></HASH><FECHA>20240101</FECHA><DESCRIPCION>Nueva</DESCRIPCION><ESPERARTERMINAR>False</ESPERARTERMINAR></ACTUALIZACION></VERSION></VERSIONES>")
        Dim updater = M_Utilidades.ObtenerArchivoActualizacion()
        Dim original = File.ReadAllText(updater)
        Dim opciones = System.Xml.Linq.XElement.Parse(original)
        ' The updater options point at the local versions file and download folder. Setting
        ' RUTAACTUALIZADOR to /bin/true makes launching the updater do nothing. The original file
        ' is restored in Finally.
        opciones.Element("XMLCOMPROBACION").Value = url & "versiones.xml"
        opciones.Element("DIRECTORIODESCARGA").Value = dir
        opciones.Element("RUTAACTUALIZADOR").Value = "/bin/true"
        opciones.Save(updater)
        Try
            Dim cfg As New CConfiguracion()
            ' 0 means the check succeeded. ActualizarVersion may show message boxes, so it runs
            ' inside CerrandoMensajes.
            Assert.Equal(0, cfg.ComprobarVersion())
            Dim resultado As Integer = -1
            PriviTixComTests.CerrandoMensajes(Sub() resultado = cfg.ActualizarVersion())
            Assert.Equal(0, resultado)
            ' The downloaded setup.exe must hold the same four bytes the server offered.
            Assert.Equal({1, 2, 3, 4}, File.ReadAllBytes(Path.Combine(dir, "setup.exe")).Select(Function(b) CInt(b)))
        Finally
            File.WriteAllText(updater, original)
            servidor.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub SeleccionarEscaner_ElDispositivoTwainElegidoQuedaAsociado()
        PriviTixProcesoTests.PrepararSesion()
        QuabetraTests.Alimentador() ' the TWAIN stand-in's feeder
        ' ScanDoc asks the agent for its licence first (refused here; a window it opens is closed): the devices are listed
        ' after it; the first one is chosen.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               ' Only modal windows are handled. The device form picks its first
                               ' entry and ends with OK; any other window is closed, except
                               ' ProxyWnd, which is left alone.
                               For Each f In FormulariosAbiertos().Where(Function(x) x.Visible AndAlso x.Modal).ToList()
                                   ' cmbDispositivos is private, so it is reached by reflection.
                                   ' lista stays Nothing for any other form.
                                   Dim lista = If(TypeOf f Is FrmSelecDspUtilizar, CType(GetType(FrmSelecDspUtilizar).GetField("cmbDispositivos", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), ComboBox), Nothing)
                                   If lista IsNot Nothing AndAlso lista.Items.Count > 0 Then
                                       lista.SelectedIndex = 0
                                       f.DialogResult = DialogResult.OK
                                   ElseIf f.GetType().Name <> "ProxyWnd" Then
                                       f.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        Dim resultado = CUserFact.m_Configuracion.SeleccionarEscaner()
        t.Stop()

        ' The call returns 1, and the chosen device's name is stored as EscanerAsociado.
        Assert.Equal(1, resultado)
        Assert.Equal("TWAIN Folder Feeder", CUserFact.m_Configuracion.EscanerAsociado)
    End Sub

    ''' <summary>The session as the program leaves it after its start behind the licence (the plug-in manager the options read).</summary>
    Private Shared Sub Sesion()
        ' CUserFact is built only when no plug-in manager exists yet, because the options form
        ' reads one. Its Configuracion becomes the shared one.
        If CUserFact.oGestorPlugins Is Nothing Then PriviTixComTests.CerrandoMensajes(Sub() CUserFact.m_Configuracion = New CUserFact("DigiFactIn").Configuracion)
        PriviTixProcesoTests.PrepararSesion()
    End Sub

    ''' <summary>Runs accion with FrmOpciones shown; a timer answers each modal window with responder (True when answered), or closes it.</summary>
    Private Shared Sub ConOpciones(accion As Action(Of FrmOpciones), responder As Func(Of Form, Boolean))
        ' The timer ticks on this thread while the form's handlers run modal dialogs, so responder
        ' sees each dialog. Any dialog it declines is closed.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f In FormulariosAbiertos().Where(Function(x) x.Visible AndAlso x.Modal).ToList()
                                   If Not responder(f) Then f.Close()
                               Next
                           End Sub
        t.Start()
        Using frm As New FrmOpciones()
            frm.Show()
            Application.DoEvents() ' Shown: the form's handlers write to the configuration from then on
            Try
                accion(frm)
                ' Every save goes through with the first document type selected, whatever accion
                ' changed.
                frm.cmbTipoDocumento.SelectedIndex = 0
                frm.btnGuardarCambios.PerformClick()
            Finally
                t.Stop()
            End Try
        End Using
    End Sub

    ''' <summary>Clicks a button of a tab not shown (PerformClick only clicks what can be selected).</summary>
    Private Shared Sub Clic(boton As Control)
        ' OnClick is protected on Control, so reflection raises Click directly. This bypasses
        ' PerformClick's check that the button can be selected.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(boton, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub Opciones_OcrCarpetaBaseYSalidaCSV_SeCarganEnElSiguienteInicio()
        Sesion()
        Dim carpeta = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "PriviTixOpc" & Guid.NewGuid.ToString("N"))).FullName
        Dim csv = Directory.CreateDirectory(Path.Combine(carpeta, "csv")).FullName
        Dim preguntas As New List(Of String)
        ConOpciones(Sub(frm)
                        frm.ocrCognitivoCheckBox.Checked = Not CUserFact.m_Configuracion.UtilizarOCRcognitivo
                        frm.textBox_OcrExtremo.Text = "http://127.0.0.1:5000/ocr"
                        frm.textBox_OcrKey.Text = "clave-ocr"
                        frm.txtCarpetaBase.Text = carpeta
                        ' Setting Checked to the value it already has raises no CheckedChanged
                        ' event. Unchecking and then checking makes sure the handler runs whatever
                        ' the saved state was.
                        frm.chkFormatoCSV.Checked = False
                        frm.chkFormatoCSV.Checked = True
                        frm.txtRutaCSV.Text = csv
                    End Sub, Function(f)
                                 preguntas.Add(f.Text) ' the copy of the store to the new folder is declined
                                 Return False
                             End Function)

        ' A new configuration reads only the file, so each assert checks a value that was actually
        ' saved.
        Dim leida As New CConfiguracion()
        Assert.Equal("http://127.0.0.1:5000/ocr", leida.OcrCognitivoExtremo)
        Assert.Equal("clave-ocr", FenbeNia.M_Encriptar.Decriptar(leida.OcrCognitivoKey, "")) ' kept encrypted
        Assert.Equal(carpeta, leida.Procesadas)
        Assert.Equal(1, leida.ExportarCSV)
        Assert.Equal(csv, leida.RutaExportacionCSV)
        ' Changing the base folder raised a question about that change, which responder recorded
        ' and declined.
        Assert.Contains("Cambio de Carpeta Base de DigiFactIn", preguntas)
    End Sub

    <Fact>
    Public Sub Opciones_ClaveDocDigitizer_SeGuardaCifradaYSeLeeEnElSiguienteInicio()
        Sesion()
        ConOpciones(Sub(frm) frm.txtKeyDocDigitizer.Text = "clave-docdigitizer", Function(f) False)

        ' The plain key must not appear anywhere in the saved file, while a new configuration
        ' returns it decrypted.
        Assert.DoesNotContain("clave-docdigitizer", File.ReadAllText(M_Utilidades.ObtenerArchivoConfiguracion())) ' kept encrypted, as the OCR keys
        Assert.Equal("clave-docdigitizer", New CConfiguracion().DocDigitizerPass)
    End Sub

    <Fact>
    Public Sub Opciones_FuenteDeHora_SelladoDeTiempoYRoa()
        ' ROA (hora.roa.es in the code) is asked through 004's NTPClient, which the tests' App.config (ServidorNTP,
        ' PuertoNTP) points at the SNTP stand-in started here.
        Dim sntp As New SntpServer.Servidor(CInt(Configuration.ConfigurationManager.AppSettings("PuertoNTP")))
        sntp.Iniciar()
        Try
            Sesion()
            ' Starting from system time makes choosing time stamping a real change.
            CUserFact.m_Configuracion.SelladoTiempo = E_TipoSellado.HoraSistema
            ConOpciones(Sub(frm) frm.rdBTimeStamping.Checked = True,
                        Function(f)
                            ' Only the time-stamping dialog is answered: its private txtWeb box
                            ' gets the TSA URL and its accept button is clicked. Other windows are
                            ' declined and closed.
                            If Not TypeOf f Is FrmSelladoTiempo Then Return False
                            CType(GetType(FrmSelladoTiempo).GetField("txtWeb", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), TextBox).Text = "http://127.0.0.1:8080/tsa"
                            CType(f.AcceptButton, Button).PerformClick()
                            Return True
                        End Function)
            Dim leida As New CConfiguracion()
            Assert.Equal(CInt(E_TipoSellado.TimeStamping), leida.SelladoTiempo)
            Assert.Equal("http://127.0.0.1:8080/tsa", leida.WebSelladoTiempo)

            ' The loaded configuration becomes the shared one, so the second save starts from time
            ' stamping.
            CUserFact.m_Configuracion = leida
            ConOpciones(Sub(frm) frm.rdBSincronizacionROA.Checked = True, Function(f) False)
            ' SelladoTiempo is read back as an Integer, hence CInt on the enum value.
            Assert.Equal(CInt(E_TipoSellado.SincronizacionROA), New CConfiguracion().SelladoTiempo)
        Finally
            sntp.Detener()
        End Try
    End Sub

    <Fact>
    Public Sub Opciones_ExportarEImportarTiposDeDocumento()
        Sesion()
        Dim archivo = CUserFact.m_Configuracion.XMLConfigTiposDocumentos
        Dim original = File.ReadAllText(archivo)
        Dim dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "PriviTixXml" & Guid.NewGuid.ToString("N"))).FullName
        Dim exportado = Path.Combine(dir, "tipos.xml")
        Dim importado = Path.Combine(dir, "nuevos.xml")
        ' A copy of the first document type, given id 99, is written to a separate file for
        ' import. Copying the element leaves the parsed original untouched.
        Dim nuevo = New Xml.Linq.XElement(Xml.Linq.XElement.Parse(original).Elements("TIPODOCUMENTO").First())
        nuevo.SetAttributeValue("id", "99")
        Call New Xml.Linq.XElement("TIPOSDOCUMENTOS", nuevo).Save(importado)
        ' The file dialogs (Mono's own window): the path typed in its file name box, then Open/Save.
        Dim ruta As String = exportado
        Dim responder = Function(f As Form) As Boolean
                            ' In a file dialog, the first drop-down combo box found is taken as
                            ' the file-name box. Forms without one, or without an accept button,
                            ' are declined and closed.
                            Dim nombre = Descendientes(f).OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                            If nombre Is Nothing OrElse f.AcceptButton Is Nothing Then Return False
                            nombre.Text = ruta
                            CType(f.AcceptButton, Button).PerformClick()
                            Return True
                        End Function
        Try
            ConOpciones(Sub(frm)
                            Clic(frm.btnExportarTipoDocumentos)
                            ' ruta is read only when a dialog opens, so it is switched between the
                            ' two clicks: export writes tipos.xml, and import reads nuevos.xml.
                            ruta = importado
                            Clic(frm.btnImportarTipoDocumentos)
                        End Sub, responder)
            ' The export must equal the whole original file, and the import must have added the id
            ' 99 entry to the configured file.
            Assert.Equal(Xml.Linq.XElement.Parse(original).ToString(), Xml.Linq.XElement.Load(exportado).ToString())
            Assert.Contains(Xml.Linq.XElement.Load(archivo).Elements("TIPODOCUMENTO"), Function(e) CStr(e.Attribute("id")) = "99")
        Finally
            File.WriteAllText(archivo, original)
        End Try
    End Sub

    <Fact>
    Public Sub Opciones_CifradoDelPdfYNivelDeRegistro_SeGuardan()
        Sesion()
        Dim mantenimiento = M_Utilidades.ObtenerArchivoConfiguraciontMantenimiento()
        Dim original = File.ReadAllText(mantenimiento)
        Try
            ConOpciones(Sub(frm)
                            ' Setting 1 and then 2 makes ValueChanged fire for the final value
                            ' even if it was already 2.
                            frm.numdNivelRegistro.Value = 1
                            frm.numdNivelRegistro.Value = 2
                            Clic(frm.btnEncriptacion)
                        End Sub, Function(f)
                                     Dim cifrado = TryCast(f, FrmConfEncriptacion)
                                     If cifrado Is Nothing Then Return False
                                     cifrado.txtPasswordPropietario.Text = "propietaria"
                                     cifrado.txtConfirmacionPasswordPropietario.Text = "propietaria"
                                     cifrado.txtPasswordUsuario.Text = "lectora"
                                     cifrado.txtConfirmacionPasswordUsuario.Text = "lectora"
                                     cifrado.btnGuardar.PerformClick()
                                     Return True
                                 End Function)
            Dim leida As New CConfiguracion()
            ' Both PDF passwords are stored encrypted and decrypt with the program's Key and IV.
            Assert.Equal("propietaria", FenbeNia.M_Encriptar.Decriptar(leida.PdfEncriptarContrasenaPropetario, M_Global.Key, M_Global.IV))
            Assert.Equal("lectora", FenbeNia.M_Encriptar.Decriptar(leida.PdfEncriptarContrasenaUsuario, M_Global.Key, M_Global.IV))
            Assert.Equal(2, leida.NivelLogMantenimiento)
            ' The maintenance log (022) reads the level, plus one, from its own file.
            Assert.Equal("3", Xml.Linq.XElement.Load(mantenimiento).Element("OPCIONES").Attribute("nivelaregistrar").Value)
        Finally
            File.WriteAllText(mantenimiento, original)
        End Try
    End Sub

    <Fact>
    Public Sub Opciones_FirmaVisible_LlegaALaFirmaTrasElSiguienteInicio()
        Sesion()
        ConOpciones(Sub(frm) Clic(frm.abrirOpcionesFirmaVisibleButton),
                    Function(f)
                        Dim fv = TryCast(f, OpcionesFirmaVisibleForm)
                        If fv Is Nothing Then Return False
                        fv.chkTextoPersonalizadoEnFirmaVisible.Checked = True
                        fv.textoPersonalizadoTextBox.Text = "Recibido en almacén"
                        fv.rbPosicionRectanguloPersonalizada.Checked = True
                        ' The D suffix makes the literal Decimal, the type NumericUpDown.Value
                        ' takes.
                        fv.nudCoordHorizontal.Value = 3.5D
                        fv.Button1.PerformClick()
                        Return True
                    End Function)

        ' The signing options the hot-folder and signing calls hand to the signer, as a new start builds them.
        Dim cuf As CUserFact = Nothing
        PriviTixComTests.CerrandoMensajes(Sub() cuf = New CUserFact("DigiFactIn"))
        ' asignarParametrosFirma is private and its result is used late-bound, so its fields are
        ' checked by name. The new instance reflects only what was saved before it was built.
        Dim firma As Object = GetType(CUserFact).GetMethod("asignarParametrosFirma", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(cuf, Nothing)
        Assert.True(firma.textoPersonalizado, cuf.UltimaExcepcion)
        Assert.Equal("Recibido en almacén", firma.txt_textoPersonalizado)
        Assert.True(firma.posicionFirmaVisible)
        Assert.Equal(3.5, firma.coordHFV)
    End Sub

    <Fact>
    Public Sub Opciones_MetadatosENI_OrganoYTipoElegidosSeGuardan()
        Sesion()
        Dim organos = Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario(), "ENI_Organos.XML")
        Dim tipos = Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario(), "ENI_TipoDoc.XML")
        ' Each existing ENI file's text is kept, or Nothing when the file is absent, so Finally
        ' can restore or delete each one.
        Dim previos = {organos, tipos}.Select(Function(a) If(File.Exists(a), File.ReadAllText(a), Nothing)).ToArray()
        File.WriteAllText(organos, "<Organos><Organo Codigo=""L01280796"" Unidad=""Ayuntamiento A""/><Organo Codigo=""L02000028"" Unidad=""Diputación B""/></Organos>")
        File.WriteAllText(tipos, "<TiposDocumentales><TipoDocumental Codigo=""TD01"" TipoDocumental=""Resolución""/><TipoDocumental Codigo=""TD02"" TipoDocumental=""Factura""/></TiposDocumentales>")
        Try
            ConOpciones(Sub(frm) Clic(frm.bMetadatosENI),
                        Function(f)
                            Dim eni = TryCast(f, OpcionesFirmaEniForm)
                            If eni Is Nothing Then Return False
                            ' Index 1 picks the second entry of each file, Diputación B and
                            ' Factura. ENI_ObtenerCodigoOrgano then maps that unit name back to
                            ' L02000028.
                            eni.cbOrganos.SelectedIndex = 1
                            eni.cbTiposDoc.SelectedIndex = 1
                            eni.Button1.PerformClick()
                            Return True
                        End Function)
            Dim leida As New CConfiguracion()
            Assert.Equal("Diputación B", leida.ENI_Organo)
            Assert.Equal("Factura", leida.ENI_TipoDocumental)
            Assert.Equal("L02000028", CUserFact.ENI_ObtenerCodigoOrgano(leida.ENI_Organo))
        Finally
            For i = 0 To 1
                If previos(i) Is Nothing Then File.Delete({organos, tipos}(i)) Else File.WriteAllText({organos, tipos}(i), previos(i))
            Next
        End Try
    End Sub

    <Fact>
    Public Sub DigifactinUpdate_OfreceSoloUnaVersionPosterior()
        Dim web = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "PriviTixUpd" & Guid.NewGuid.ToString("N"))).FullName
        Dim servidor = UpdateServer.UpdateServer.Start(web, 0)
        Try
            Dim comprobador As New DigifactinUpdate With {.webUrl = "http://127.0.0.1:" & servidor.Port & "/digifactinupdates.xml"}
            Dim actual = comprobador.GetAssemblyFileVersion()
            File.WriteAllText(Path.Combine(web, "digifactinupdates.xml"), "<DigifactinUpdates><Update version=""" & actual & """ url=""http://127.0.0.1/igual.exe""/></DigifactinUpdates>")
            Assert.Null(comprobador.CheckUpdateAvailable())
            File.WriteAllText(Path.Combine(web, "digifactinupdates.xml"), "<DigifactinUpdates><Update version=""99.9.9.9"" url=""http://127.0.0.1/nueva.exe""/></DigifactinUpdates>")
            Dim nueva = comprobador.CheckUpdateAvailable()
            Assert.Equal("http://127.0.0.1/nueva.exe", nueva.Url)
            Assert.Equal(actual, nueva.OldVersion)
        Finally
            servidor.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub Opciones_Escaner_HojaSeparadoraOCodigoDeBarrasYCompresion()
        Sesion()
        ConOpciones(Sub(frm)
                        ' Each box is unchecked before being checked so its handler runs. CITT and
                        ' then LZW leaves LZW chosen, which reads back as TipoCompresionTif 0.
                        frm.chkPaginaSeparadora.Checked = False
                        frm.chkPaginaSeparadora.Checked = True
                        frm.rbCITT.Checked = True
                        frm.rbLZW.Checked = True
                    End Sub, Function(f) False)
        Dim leida As New CConfiguracion()
        Assert.Equal(1, leida.PaginaSeparadora)
        Assert.Equal(0, leida.SeparacionPorCodigoDeBarras)
        Assert.Equal(1, leida.NoMostrarForm) ' the separator sheet splits the batch: no question after scanning
        Assert.Equal(0, leida.TipoCompresionTif)

        ' Barcode splitting switches the separator sheet off.
        CUserFact.m_Configuracion = leida
        ' Checking barcode splitting alone is enough: the saved result has barcode splitting 1 and
        ' separator page 0.
        ConOpciones(Sub(frm) frm.chkCodigodebarras.Checked = True, Function(f) False)
        leida = New CConfiguracion()
        Assert.Equal(1, leida.SeparacionPorCodigoDeBarras)
        Assert.Equal(0, leida.PaginaSeparadora)
    End Sub

    <Fact>
    Public Sub Opciones_Plugins_CuandoEnviarYExtension()
        Sesion()
        ' The current choice is inverted, so the dialog always makes a change: 1 becomes
        ' close-time (0), and any other value becomes register-time (1).
        Dim alRegistrar = CUserFact.m_Configuracion.EjecutarPluginsAlRegistrar <> 1
        ConOpciones(Sub(frm)
                        frm.chkExtenPlugins.Checked = False
                        frm.chkExtenPlugins.Checked = True
                        Clic(frm.btnOpcionePlugin)
                    End Sub, Function(f)
                                 Dim plugins = TryCast(f, FrmOpcPlugin)
                                 If plugins Is Nothing Then Return False
                                 If alRegistrar Then plugins.rbAlRegistrar.Checked = True Else plugins.rbAlCerrar.Checked = True
                                 plugins.btnAceptar.PerformClick()
                                 Return True
                             End Function)
        Dim leida As New CConfiguracion()
        Assert.Equal(If(alRegistrar, 1, 0), leida.EjecutarPluginsAlRegistrar)
        Assert.Equal(1, leida.ExtenderPlugins)
    End Sub

    Private Shared Function Descendientes(c As Control) As IEnumerable(Of Control)
        ' Recursively yields every control under c, each before its own children, so controls
        ' nested in panels are found too.
        Return c.Controls.Cast(Of Control).SelectMany(Function(h) {h}.Concat(Descendientes(h)))
    End Function
End Class
