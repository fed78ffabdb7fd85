' Fills the options dialog with the stored settings in CUserFact.m_Configuracion, then sets which
' controls are enabled or visible, and where they sit, from the license level, the license state
' and the feature flags. Data mostly flows from the configuration into the controls. A few
' branches also write configuration values: the update-permission check, the empty database path
' and the plugin connector scan. Only the connector scan saves them with GuardarCambios. Order
' matters because later assignments override enabled and checked states set earlier. bInicializado
' is set only after every control has been filled.
Imports System.IO
Imports System.Reflection
Imports DigifactinCrypt
Imports Microsoft.Win32
Imports ValneRo
Imports PririLia
Imports PriviTix.DatosAInterpretar
Imports PriviTix.DLLCOM
Imports ObmezaDocDigitizer
Imports PrisaRo
Imports RalraNix.clsConversionANFP_ALFC
Imports PrileZo
Imports PrileZo.PrileZo
Imports ObmezaTWAIN
Imports LorroRa.SharedVariables
Imports pririLia.PririLia
Imports System.Security.Cryptography.X509Certificates
Imports garlaVik
Imports PriviTix.M_Imagenes
Imports DalteRix
Partial Friend Class FrmOpciones
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' The configuration is assumed to be loaded already, because the constructor reads
    ''' CUserFact.m_Configuracion, EstadoLicencia and NivelLicencia directly without null checks.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' This gets one help-loaded flag per tab, indexed 0 to TabCount-1. It must run after
        ' InitializeComponent so the tabs exist, and before any tab is removed further down, so
        ' the array keeps one slot for every tab in the designer.
        ReDim bAyudaCargada(0 To TbControl.TabCount - 1)
        System.Windows.Forms.Application.EnableVisualStyles()


        ' The stored TipoGestion is used as a raw combo index, so it must fall inside the item
        ' range, or setting SelectedIndex throws.
        cmbTipoGestion.SelectedIndex = CUserFact.m_Configuracion.TipoGestion
        txtCarpetaNoProcesadas.Text = CUserFact.m_Configuracion.NoProcesadas
        txtCarpetaBase.Text = CUserFact.m_Configuracion.Procesadas
        txtProveedores.Text = CUserFact.m_Configuracion.XMLConfigProveedores
        txtCuentaExplotacion.Text = CUserFact.m_Configuracion.XMLConfigCuentasExplotacion
        txtImpuestos.Text = CUserFact.m_Configuracion.XMLConfigImpuestos
        txtTipoDocumentos.Text = CUserFact.m_Configuracion.XMLConfigTiposDocumentos
        TxtTiposDatos.Text = CUserFact.m_Configuracion.XMLConfigTiposDatos
        ' The single configuration folder is shown only when all five XML paths are non-empty and
        ' the neighbouring pairs share a directory. For example, five files all under C:\cfg show
        ' C:\cfg. If one file sits under D:\x, the text shows the "several folders" text instead.
        If String.IsNullOrEmpty(txtTipoDocumentos.Text) = False AndAlso String.IsNullOrEmpty(txtCuentaExplotacion.Text) = False AndAlso String.IsNullOrEmpty(txtProveedores.Text) = False AndAlso String.IsNullOrEmpty(txtImpuestos.Text) = False AndAlso String.IsNullOrEmpty(TxtTiposDatos.Text) = False _
            AndAlso Path.GetDirectoryName(txtTipoDocumentos.Text) = Path.GetDirectoryName(txtCuentaExplotacion.Text) AndAlso Path.GetDirectoryName(txtCuentaExplotacion.Text) = Path.GetDirectoryName(txtProveedores.Text) _
            AndAlso Path.GetDirectoryName(txtProveedores.Text) = Path.GetDirectoryName(txtImpuestos.Text) AndAlso Path.GetDirectoryName(txtImpuestos.Text) = Path.GetDirectoryName(TxtTiposDatos.Text) Then
            txtCarpetaConfiguracion.Text = Path.GetDirectoryName(txtProveedores.Text)
        Else
            txtCarpetaConfiguracion.Text = "Varias carpetas asignadas"
        End If
        If CUserFact.m_Configuracion.utilizarADF = 1 Then
            numDApartirDe.Value = CUserFact.m_Configuracion.APartirDE
        Else
            numDApartirDe.Enabled = False
        End If

        ' The flag is inverted: NoMostrarForm = 0 means the question form is shown, so the box is
        ' checked.
        ChkPreguntar.Checked = CUserFact.m_Configuracion.NoMostrarForm = 0
        ' An empty or null scanner name is shown as the default device label instead of a blank
        ' box.
        If String.IsNullOrEmpty(CUserFact.m_Configuracion.EscanerAsociado) = True Then
            txtEscanerAsociado.Text = "Dispositivo por defecto"
        Else
            txtEscanerAsociado.Text = CUserFact.m_Configuracion.EscanerAsociado
        End If

        ' The integer flags are read in two ways. Some need exactly 1, others accept any non-zero
        ' value, so a stored 2 checks chkOmitirTIFF but not chkMostrarInfo.
        chkBBDD.Checked = CUserFact.m_Configuracion.Basededatos = 1
        chkCodigodebarras.Checked = CUserFact.m_Configuracion.SeparacionPorCodigoDeBarras = 1
        chkFormatoCSV.Checked = CUserFact.m_Configuracion.ExportarCSV = 1
        chkFormatoFacturaE.Checked = CUserFact.m_Configuracion.ExportarFacturaE = 1

        chkMostrarInfo.Checked = CUserFact.m_Configuracion.MostrarInfo = 1
        chkShowUI.Checked = CUserFact.m_Configuracion.MostrarDriverTwain = 1
        chkOmitirTIFF.Checked = CUserFact.m_Configuracion.OmitirTIFF <> 0
        chkUSarTwain32.Checked = CUserFact.m_Configuracion.USarTwain32 <> 0
        chkContadorSeparador.Checked = CUserFact.m_Configuracion.ContadorSeparador <> 0
        ChkPreguntar.Checked = CUserFact.m_Configuracion.NoMostrarForm = 0
        chkAutoCorregir.Checked = CUserFact.m_Configuracion.AutoCorregir = EAutocorregir.SoloCorreccionDeUsuario
        txtCertificado.Text = CUserFact.m_Configuracion.Certificado
        chkIntegracionSap.Checked = CUserFact.m_Configuracion.IntegracionSap = EIntegracionSap.Sap
        chkAutoProveedores.Checked = CUserFact.m_Configuracion.AutoDetectarProveedores = 1
        chkExtenPlugins.Checked = CUserFact.m_Configuracion.ExtenderPlugins = 1
        btnConfigADP.Enabled = CUserFact.m_Configuracion.AutoDetectarProveedores = 1
        chkLeerImportes.Checked = CUserFact.m_Configuracion.LeerImporte = EImportesAutomaticosOCR.Permite_la_lectura

        chkGestionPeriodosCerrados.Checked = CUserFact.m_Configuracion.GestionPeriodosCerrados <> 0
        txtMascara.Text = CUserFact.m_Configuracion.MascaraBusquedaCodeBar
        chkLeerImportes.Enabled = CUserFact.m_Configuracion.AutoDetectarProveedores = 1
        chkMostrarAdvertenciasOCR.Checked = CUserFact.m_Configuracion.AdvertenciasOCR = 1
        chkPaginaSeparadora.Checked = CUserFact.m_Configuracion.PaginaSeparadora = 1
        ' This overrides the enabled state set in the ADF branch above. The control is enabled
        ' only with no separator page and utilizarADF set to 1.
        numDApartirDe.Enabled = CUserFact.m_Configuracion.PaginaSeparadora = 0 AndAlso CUserFact.m_Configuracion.utilizarADF = 1
        ' Establecer valores DocDigitizer
        cbDocDigitizer.Checked = CUserFact.m_Configuracion.DocDigitizer <> 0
        txtExtremoDocDigitizer.Text = CUserFact.m_Configuracion.DocDigitizerUrl
        txtKeyDocDigitizer.Text = CUserFact.m_Configuracion.DocDigitizerPass
        ' CBool turns the stored value into the checked state. For a numeric value, any non-zero
        ' counts as True.
        cbDocDigitizerConceptos.Checked = CBool(CUserFact.m_Configuracion.DocDigitizerConceptos)


        ocrCognitivoCheckBox.Checked = CUserFact.m_Configuracion.UtilizarOCRcognitivo
        textBox_OcrExtremo.Text = CUserFact.m_Configuracion.OcrCognitivoExtremo
        ' ajustar la page de configuracion al estado de los check
        OCRFormRecognizerCheckBox.Checked = CUserFact.m_Configuracion.UtilizarOCRFormRecognizer

        ' The ask-before checkbox can only be changed when no separator page is in use.
        ChkPreguntar.Enabled = CUserFact.m_Configuracion.PaginaSeparadora = 0
        ' Each optional recognition service keeps its settings panel hidden while its checkbox is
        ' off.
        If cbDocDigitizer.Checked = False Then
            pDocDigitizer.Hide()
        End If
        If ocrCognitivoCheckBox.Checked = False Then
            pKeyCV.Hide()
        End If
        If OCRFormRecognizerCheckBox.Checked = False Then
            PanelFormRecognizer.Hide()
        End If

        ' A TIFF compression of 0 selects LZW. Any other stored value selects CITT.
        If CUserFact.m_Configuracion.TipoCompresionTif = 0 Then
            rbLZW.Checked = True
        Else
            rbCITT.Checked = True
        End If
        chkSeleccionarCertificadoAlEscanear.Checked = CUserFact.m_Configuracion.SeleccionarCertificadoAlEscanear = 1
        mostrarModalidad()
        ' A permission of 10 or 11 turns automatic updating off in memory, without saving, and
        ' locks every update control. Any other value shows the stored choice and a wait period
        ' clamped to at least 1. For example, a PeriodoEspera of 0 shows 1, and 7 shows 7.
        Select Case CUserFact.m_Configuracion.PermisoLicenciaActualizar
            Case 10, 11
                CUserFact.m_Configuracion.ActualizacionAutomatica = 0
                ChkActualizarAutomaticamente.Checked = False
                ChkActualizarAutomaticamente.Enabled = False
                ndUltimaComprobacion.Enabled = False
                btnActualizarVersion.Enabled = False
                btnAbrirPaginaActualizacion.Enabled = False
            Case Else
                ChkActualizarAutomaticamente.Checked = CUserFact.m_Configuracion.ActualizacionAutomatica = 1
                ' IIf evaluates both branches and returns Object, which is converted implicitly
                ' when assigned to Value.
                ndUltimaComprobacion.Value = IIf(CUserFact.m_Configuracion.Actualizador.PeriodoEspera < 1, 1, CUserFact.m_Configuracion.Actualizador.PeriodoEspera)
        End Select
        If NivelLicencia = ENivelLicencia.Buscador Then
            btnCombinarbaseDeDatos.Enabled = False
        End If

        ' Days left are the service start date plus MaxNumeroDias, minus now, truncated toward
        ' zero. With a start 20 days ago and 30 allowed days, 9.6 gives 9. An expired service
        ' gives a negative value, for example -2.5 gives -2.
        Dim nDias = Math.Truncate((EstadoLicencia.FechaAltaServicio.AddDays(EstadoLicencia.MaxNumeroDias).Subtract(DateTime.Now).TotalDays))

        ' The label shows that day count and the date reached by adding it to today.
        lMaxNumDays.Text = $"{nDias} ({DateTime.Now.AddDays(CDbl(nDias)).ToString("dd/MM/yyyy")})"
        lDocsRegistrados.Text = $"{EstadoLicencia.DocsRegistrados}"
        ' Usage counts the larger of registered and digitized documents. For example, 40
        ' registered, 55 digitized and a maximum of 200 give "55 de 200 (27.5%)".
        lDocTotales.Text = $"{Math.Max(EstadoLicencia.DocsRegistrados, EstadoLicencia.DocsDigitalizados)} de {EstadoLicencia.MaxDocumentos} ({Math.Round((100 * Math.Max(EstadoLicencia.DocsRegistrados, EstadoLicencia.DocsDigitalizados)) / EstadoLicencia.MaxDocumentos, 2)}%)"

        ' On a Lite license, amount reading is enabled and database merging is disabled, whatever
        ' the flags set earlier.
        If NivelLicencia = ENivelLicencia.Lite Then
            Dim Modif As Boolean = False
            chkLeerImportes.Enabled = True
            btnCombinarbaseDeDatos.Enabled = False

            If Modif Then
                CUserFact.m_Configuracion.GuardarCambios()
            End If
        End If

        ' The plugin manager loads its configuration for this application identifier before the
        ' connectors are listed.
        CUserFact.oGestorPlugins.CargarConfiguracion("{8BB9A32C-B347-4db8-8235-D7601122E6FE}", "PriviTix")
        QuararelLog.LogServidor("He cargado el gestor de plugins")
        ' The connector scan runs only with plugin extension on. If FacturaE export is already on,
        ' its checkbox is simply locked.
        If (CUserFact.m_Configuracion.ExtenderPlugins = 1) Then


            If CUserFact.m_Configuracion.ExportarFacturaE = 1 Then
                chkFormatoFacturaE.Enabled = False
            Else
                Dim col As New ColItem
                Dim cit As New CItem
                ' ConectoresAsociados fills col, and each item's Valor.Ruta holds a DLL path.
                CUserFact.oGestorPlugins.ConectoresAsociados(col)
                Dim bExiteConector = False
                For Each cit In col

                    Dim rutaDll = cit.Valor.Ruta.ToString
                    ' GetAssemblyName throws if the path is missing or is not a .NET assembly.
                    ' The error is logged and that connector is skipped.
                    Dim name As System.Reflection.AssemblyName = Nothing
                    Try
                        name = System.Reflection.AssemblyName.GetAssemblyName(rutaDll)
                    Catch ex As Exception
                        Log(ex)
                    End Try
                    ' Connectors are matched by the assembly's simple name, not by file name. The
                    ' first match ends the loop.
                    If name IsNot Nothing AndAlso name.Name = "ObmezaConectEurobits" Then
                        bExiteConector = True
                        Exit For
                    End If
                Next
                ' A matching connector forces FacturaE export on, locks the checkbox and saves the
                ' configuration straight away.
                If bExiteConector Then
                    CUserFact.m_Configuracion.ExportarFacturaE = 1
                    chkFormatoFacturaE.Checked = True
                    chkFormatoFacturaE.Enabled = False
                    CUserFact.m_Configuracion.GuardarCambios()
                End If
            End If
        End If
        ' The log-level counter takes the stored level only while logging is on. If the stored
        ' level is outside the counter's range, setting Value throws. The error is logged and the
        ' counter keeps its designer value.
        chkRegEventos.Checked = CUserFact.m_Configuracion.LogMantenimiento = 1
        Try
            If CUserFact.m_Configuracion.LogMantenimiento = 1 Then
                numdNivelRegistro.Value = CUserFact.m_Configuracion.NivelLogMantenimiento
            Else
                numdNivelRegistro.Enabled = False
            End If
        Catch ex As Exception
            Log(ex)
        End Try
        ' The year list holds eleven years, oldest first, from the current year minus 10 up to the
        ' current year, followed by "Actual" and "OCR".
        For i = 10 To 0 Step -1
            cmbAnyoCurso.Items.Add(Now.Year - i)
        Next
        cmbAnyoCurso.Items.Add("Actual")
        cmbAnyoCurso.Items.Add("OCR")
        ' AnyoCurso uses 0 for "OCR", -1 for "Actual" and any other value for a literal year, set
        ' through Text.
        If CUserFact.m_Configuracion.AnyoCurso = 0 Then
            cmbAnyoCurso.SelectedItem = "OCR"
        ElseIf CUserFact.m_Configuracion.AnyoCurso = -1 Then
            cmbAnyoCurso.SelectedItem = "Actual"
        Else
            cmbAnyoCurso.Text = CUserFact.m_Configuracion.AnyoCurso.ToString
        End If
        ' Stored months are shifted by one. A stored -1 maps to index 0 and a stored 0 maps to
        ' index 1.
        cmbMesCurso.SelectedIndex = CUserFact.m_Configuracion.MesCurso + 1
        ' The tax type whose Seleccion matches the stored one is selected. If several match, the
        ' last one wins. With no collection, the combo stays empty.
        If Not CUserFact.ColTiposIVA Is Nothing Then
            For Each c In CUserFact.ColTiposIVA
                cmbTipoImpuestos.Items.Add(c)
                If c.Seleccion = CUserFact.m_Configuracion.TiposIVA.Seleccion Then
                    cmbTipoImpuestos.SelectedItem = c
                End If
            Next
        End If


        QuararelLog.LogServidor("linea 288 contructor formulario opciones")
        ' Only TimeStamping enables its configuration button. An unknown value leaves every radio
        ' button as designed.
        Select Case CUserFact.m_Configuracion.SelladoTiempo
            Case E_TipoSellado.HoraSistema
                rdBHoraSistema.Checked = True
            Case E_TipoSellado.SincronizacionROA
                rdBSincronizacionROA.Checked = True
            Case E_TipoSellado.TimeStamping
                rdBTimeStamping.Checked = True
                btnConfSelladoTiempo.Enabled = True
        End Select
        ' Each export path is copied only when non-empty. Otherwise the text box keeps its
        ' designer text.
        If String.IsNullOrEmpty(CUserFact.m_Configuracion.RutaExportacionFacturaE) = False Then
            txtRutaFacturae.Text = CUserFact.m_Configuracion.RutaExportacionFacturaE
        End If
        If String.IsNullOrEmpty(CUserFact.m_Configuracion.RutaExportacionCSV) = False Then
            txtRutaCSV.Text = CUserFact.m_Configuracion.RutaExportacionCSV
        End If
        Dim permitido As Boolean = False
        QuararelLog.LogServidor("linea 339 contructor formulario opciones")

        ' Licenses at or below Buscador lose the tab at index 2. If the removal throws, it is
        ' logged and the form carries on.
        If NivelLicencia <= ENivelLicencia.Buscador Then
            Try
                TbControl.TabPages.RemoveAt(2)
            Catch ex As Exception
                Log(ex)
            End Try

        End If
        ' Any non-Lite license enables amount reading, overriding the AutoDetectarProveedores
        ' state set earlier.
        If NivelLicencia <> ENivelLicencia.Lite Then
            chkLeerImportes.Enabled = True
        End If

        ' The delivery-note version relabels the supplier fields as models, hides the tax and
        ' document-type rows and the automatic options, forces CSV export on, and removes the tab
        ' then at index 2.
        If EstadoLicencia.VersionNotasDeDespacho Then
            btnEdDatosProveedores.Text = "Datos Modelos"
            chkAutoProveedores.Text = "AutoDetectar Modelos"
            chkAutoCorregir.Visible = False
            chkLeerImportes.Visible = False
            lbCuentaExplotacion.Text = "Empresa"
            lbProveedores.Text = "Modelos"
            lbImpuestos.Visible = False
            txtImpuestos.Visible = False
            btnSeleccImpuestos.Visible = False
            btnExportarImpuestos.Visible = False
            btnImportarImpuestos.Visible = False
            lbTiposDocumentos.Visible = False
            txtTipoDocumentos.Visible = False
            btnSeleccTipoDocumentos.Visible = False
            btnExportarTipoDocumentos.Visible = False
            btnImportarTipoDocumentos.Visible = False
            chkFormatoCSV.Checked = True
            GroupBox3.Visible = False
            TbControl.TabPages.RemoveAt(2)
            chkAutoProveedores.Checked = False
            chkAutoProveedores.Visible = False
            btnConfigADP.Visible = False
            Dim separacion As Integer = 20
            ' separacion is 20, so chkMostrarInfo moves 30 pixels above the hidden auto-detect
            ' box. The plugin controls move up 40 and grpVarios shrinks by 20.
            chkMostrarInfo.Location = New Point(chkAutoProveedores.Location.X, CInt(chkAutoProveedores.Location.Y - separacion - separacion / 2))
            chkExtenPlugins.Location = New Point(chkExtenPlugins.Location.X, chkExtenPlugins.Location.Y - separacion * 2)
            btnOpcionePlugin.Location = New Point(btnOpcionePlugin.Location.X, btnOpcionePlugin.Location.Y - separacion * 2)
            btnConfigExtenPlugins.Location = New Point(btnConfigExtenPlugins.Location.X, btnConfigExtenPlugins.Location.Y - separacion * 2)
            Dim tamanyoVarios As Size = New Size(grpVarios.Size.Width, grpVarios.Size.Height - separacion)
            grpVarios.Size = tamanyoVarios
            ' The data-types row moves up 135 pixels into the space left by the hidden rows, and
            ' the files group shrinks by 130.
            lbTiposDatos.Location = New Point(lbTiposDatos.Location.X, lbTiposDatos.Location.Y - 135)
            TxtTiposDatos.Location = New Point(TxtTiposDatos.Location.X, TxtTiposDatos.Location.Y - 135)
            btnSeleccTipoDatos.Location = New Point(btnSeleccTipoDatos.Location.X, btnSeleccTipoDatos.Location.Y - 135)
            Dim tamanyoArchivos As Size = New Size(grpArchivosConfiguracion.Size.Width, grpArchivosConfiguracion.Size.Height - 130)
            grpArchivosConfiguracion.Size = tamanyoArchivos
            ' With desplazamiento at 95, the update group moves up 120, the update buttons and
            ' text move up 95, the events group moves up 70 and the modality group moves up 45.
            Dim desplazamiento As Integer = 95
            gpActualizacionAutmatica.Location = New Point(gpActualizacionAutmatica.Location.X, gpActualizacionAutmatica.Location.Y - desplazamiento - 25)
            btncomprobarVersion.Location = New Point(btncomprobarVersion.Location.X, btncomprobarVersion.Location.Y - desplazamiento)
            btnActualizarVersion.Location = New Point(btnActualizarVersion.Location.X, btnActualizarVersion.Location.Y - desplazamiento)
            btnAbrirPaginaActualizacion.Location = New Point(btnAbrirPaginaActualizacion.Location.X, btnAbrirPaginaActualizacion.Location.Y - desplazamiento)
            txtActualizaciones.Location = New Point(txtActualizaciones.Location.X, txtActualizaciones.Location.Y - desplazamiento)
            gpEventos.Location = New Point(gpEventos.Location.X, gpEventos.Location.Y - desplazamiento + 25)
            gpModalidad.Location = New Point(gpModalidad.Location.X, gpModalidad.Location.Y - desplazamiento + 50)
            btnEdTipoDocs.Enabled = False
        End If


        ' The handler is detached while the stored value is applied, so loading does not run it.
        ' The options button's enabled state then mirrors the checkbox by hand.
        RemoveHandler hacerFirmaVisibleCheckBox.CheckedChanged, AddressOf Me.hacerFirmaVisibleCheckBox_CheckedChanged
        hacerFirmaVisibleCheckBox.Checked = CUserFact.m_Configuracion.HacerfirmaVisible
        abrirOpcionesFirmaVisibleButton.Enabled = hacerFirmaVisibleCheckBox.Checked
        AddHandler hacerFirmaVisibleCheckBox.CheckedChanged, AddressOf Me.hacerFirmaVisibleCheckBox_CheckedChanged

        QuararelLog.LogServidor("linea 446 contructor formulario opciones")

        chkEncriptacion.Checked = CUserFact.m_Configuracion.PdfEncriptar
        chkMetadatosArchivo.Checked = CUserFact.m_Configuracion.PdfAddMetadatos
        cbMetadatosENI.Checked = CUserFact.m_Configuracion.ENI
        chkConvertirPDF_A_PDFA.Checked = CUserFact.m_Configuracion.ConvertirPdftoPdfA
        ' IndexOf returns -1 for a stored SHA name that is not in the list, which leaves the combo
        ' with no selection.
        shaComboBox.SelectedIndex = shaComboBox.Items.IndexOf(CUserFact.m_Configuracion.PdfSha)

        ' The separator-page and database boxes are set again, this time accepting any non-zero
        ' value. These assignments replace the exact-1 results from earlier.
        chkPaginaSeparadora.Checked = CUserFact.m_Configuracion.PaginaSeparadora <> 0
        chkBBDD.Checked = CUserFact.m_Configuracion.Basededatos <> 0
        ' An empty database path falls back to a file under the common application data folder and
        ' C_RutaConfiguracion. The fallback is stored in the configuration in memory only.
        If String.IsNullOrEmpty(CUserFact.m_Configuracion.BBDDConfig) Then
            txtBaseDatos.Text = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), C_RutaConfiguracion, "bbddDigifactin.db")
            CUserFact.m_Configuracion.BBDDConfig = txtBaseDatos.Text
        Else
            txtBaseDatos.Text = CUserFact.m_Configuracion.BBDDConfig
        End If
        chkCodigodebarras.Checked = CUserFact.m_Configuracion.SeparacionPorCodigoDeBarras <> 0
        ' Barcode format and position use the same IndexOf lookup, so a value missing from the
        ' list leaves no selection.
        cbFormatoCodigoBarras.SelectedIndex = cbFormatoCodigoBarras.Items.IndexOf(CUserFact.m_Configuracion.TipoEsperadoCodigoBarras)
        cbPosicionCodigoBarras.SelectedIndex = cbPosicionCodigoBarras.Items.IndexOf(CUserFact.m_Configuracion.PosicioncodigoBarras)

        QuararelLog.LogServidor("linea 476 contructor formulario opciones")
        Try
            ' If the decrypted key equals the demo key, the demo box is checked and the key and
            ' endpoint boxes are locked. A decryption error goes to both logs and leaves the boxes
            ' as they were.
            textBox_OcrKey.Text = M_Encriptar.Decriptar(CUserFact.m_Configuracion.OcrCognitivoKey, "")
            If textBox_OcrKey.Text.Equals(zalvaLin.Demo.Key) Then
                cbCVDemo.Checked = True
                textBox_OcrKey.Enabled = False
                textBox_OcrExtremo.Enabled = False
            End If
        Catch ex As Exception
            QuararelLog.LogServidor(ex.ToString)
            Log(ex)
        End Try

        ' The Form Recognizer checkbox is set a second time from the same setting, followed by its
        ' endpoint and decrypted key. A key error is logged the same way as above.
        OCRFormRecognizerCheckBox.Checked = CUserFact.m_Configuracion.UtilizarOCRFormRecognizer
        TextBoxOCRFormRecognizer.Text = CUserFact.m_Configuracion.OCRFormRecognizerExtremo
        Try
            TextBoxFormRecognizerKEy.Text = M_Encriptar.Decriptar(CUserFact.m_Configuracion.OCRFormRecognizerKey, "")
        Catch ex As Exception
            QuararelLog.LogServidor(ex.ToString)
            Log(ex)
        End Try
        GetConceptosFormRecognitionCheckBox.Checked = CUserFact.m_Configuracion.GetConceptosOCRFormRecognizer


        ' The document-type combo lists the types returned by ObtenerTiposDocumentos and selects
        ' the one whose Tipo matches the stored type.
        Dim coltipodoc = M_Utilidades.ObtenerTiposDocumentos(False)
        For Each c In coltipodoc


            cmbTipoDocumento.Items.Add(c)
            If c.Tipo = CUserFact.m_Configuracion.TipoDocumento Then
                cmbTipoDocumento.SelectedItem = c
            End If
        Next
        QuararelLog.LogServidor("linea 499 contructor formulario opciones")
        DeshabilitarZoomCheckBox.Checked = CUserFact.m_Configuracion.MostrarCuadroZoomDatos
        ' bInicializado is set only after every control holds its loaded value, and before the
        ' help is loaded.
        bInicializado = True
        cargarAyuda("")
        QuararelLog.LogServidor("linea 506 contructor formulario opciones")
        ' When MostrarInfo is 0, the displacement button's handler is called directly with a
        ' synthetic left click at 0,0, just as a user click would run it.
        If CUserFact.m_Configuracion.MostrarInfo = 0 Then
            btnDesplazamiento_MouseClick(Me, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
        End If
        QuararelLog.LogServidor("linea 512 contructor formulario opciones")

    End Sub


    ''' <summary>
    ''' The mode label is set from the three known Modalidad strings. Any other value leaves the
    ''' label's text unchanged.
    ''' </summary>
    Private Sub mostrarModalidad()
        Select Case M_Global.Modalidad
            Case "DigiFact"
                lbModalidad.Text = "Buscador"
            Case "DigiFact-"
                lbModalidad.Text = "Lite"
            Case "DigiFact-In"
                lbModalidad.Text = "Completa"
        End Select

    End Sub

End Class
