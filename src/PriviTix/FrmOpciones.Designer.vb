Partial Class FrmOpciones
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOpciones))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.btnGuardarCambios = New System.Windows.Forms.Button()
        Me.RectangleShape1 = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.PctAyuda = New System.Windows.Forms.PictureBox()
        Me.tpEscaner = New System.Windows.Forms.TabPage()
        Me.txtEscanerAsociado = New System.Windows.Forms.TextBox()
        Me.grpEscaner = New System.Windows.Forms.GroupBox()
        Me.chkUSarTwain32 = New System.Windows.Forms.CheckBox()
        Me.chkOmitirTIFF = New System.Windows.Forms.CheckBox()
        Me.chkResultadoOCR = New System.Windows.Forms.CheckBox()
        Me.btnModificarDT = New System.Windows.Forms.Button()
        Me.ChkPreguntar = New System.Windows.Forms.CheckBox()
        Me.grpAdf = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtMascara = New System.Windows.Forms.TextBox()
        Me.chkCodigodebarras = New System.Windows.Forms.CheckBox()
        Me.cbFormatoCodigoBarras = New System.Windows.Forms.ComboBox()
        Me.cbPosicionCodigoBarras = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lbTitulo = New System.Windows.Forms.Label()
        Me.numDApartirDe = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.chkContadorSeparador = New System.Windows.Forms.CheckBox()
        Me.btnImprimirPaginaSeparadora = New System.Windows.Forms.Button()
        Me.chkPaginaSeparadora = New System.Windows.Forms.CheckBox()
        Me.ChkDuplex = New System.Windows.Forms.CheckBox()
        Me.chkShowUI = New System.Windows.Forms.CheckBox()
        Me.btnSelecEscanerAsociado = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.rbCITT = New System.Windows.Forms.RadioButton()
        Me.rbLZW = New System.Windows.Forms.RadioButton()
        Me.tpOpAvanzadas = New System.Windows.Forms.TabPage()
        Me.btnObtenerLicencia = New System.Windows.Forms.Button()
        Me.gpModalidad = New System.Windows.Forms.GroupBox()
        Me.lDocTotales = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.lDocsRegistrados = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.lMaxNumDays = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.btnCambiarModalidad = New System.Windows.Forms.Button()
        Me.lbModalidad = New System.Windows.Forms.Label()
        Me.btnActualizar = New System.Windows.Forms.Button()
        Me.gpActualizacionAutmatica = New System.Windows.Forms.GroupBox()
        Me.btnActualizarVersion = New System.Windows.Forms.Button()
        Me.btnAbrirPaginaActualizacion = New System.Windows.Forms.Button()
        Me.btncomprobarVersion = New System.Windows.Forms.Button()
        Me.txtActualizaciones = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ndUltimaComprobacion = New System.Windows.Forms.NumericUpDown()
        Me.ChkActualizarAutomaticamente = New System.Windows.Forms.CheckBox()
        Me.gpEventos = New System.Windows.Forms.GroupBox()
        Me.btnEnviarLogs = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.numdNivelRegistro = New System.Windows.Forms.NumericUpDown()
        Me.chkRegEventos = New System.Windows.Forms.CheckBox()
        Me.tPOpGenerales = New System.Windows.Forms.TabPage()
        Me.grpBDatosEmpresa = New System.Windows.Forms.GroupBox()
        Me.btnDirPlantillas = New System.Windows.Forms.Button()
        Me.btnEdTipoDocs = New System.Windows.Forms.Button()
        Me.btnEdDatosEmpresa = New System.Windows.Forms.Button()
        Me.cmbTipoGestion = New System.Windows.Forms.ComboBox()
        Me.lbSelecTipoGestion = New System.Windows.Forms.Label()
        Me.btnEdDatosProveedores = New System.Windows.Forms.Button()
        Me.grpVarios = New System.Windows.Forms.GroupBox()
        Me.pDocDigitizer = New System.Windows.Forms.Panel()
        Me.cbDocDigitizerConceptos = New System.Windows.Forms.CheckBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtExtremoDocDigitizer = New System.Windows.Forms.TextBox()
        Me.txtKeyDocDigitizer = New System.Windows.Forms.TextBox()
        Me.cbDocDigitizer = New System.Windows.Forms.CheckBox()
        Me.grpImpuestos = New System.Windows.Forms.GroupBox()
        Me.btnTipoImpuestos = New System.Windows.Forms.Button()
        Me.lbTipoImpuestos = New System.Windows.Forms.Label()
        Me.cmbTipoImpuestos = New System.Windows.Forms.ComboBox()
        Me.PanelFormRecognizer = New System.Windows.Forms.Panel()
        Me.GetConceptosFormRecognitionCheckBox = New System.Windows.Forms.CheckBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TextBoxOCRFormRecognizer = New System.Windows.Forms.TextBox()
        Me.TextBoxFormRecognizerKEy = New System.Windows.Forms.TextBox()
        Me.OCRFormRecognizerCheckBox = New System.Windows.Forms.CheckBox()
        Me.cmbTipoDocumento = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.pKeyCV = New System.Windows.Forms.Panel()
        Me.cbCVDemo = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.LabelKeyOcr = New System.Windows.Forms.Label()
        Me.textBox_OcrExtremo = New System.Windows.Forms.TextBox()
        Me.textBox_OcrKey = New System.Windows.Forms.TextBox()
        Me.ocrCognitivoCheckBox = New System.Windows.Forms.CheckBox()
        Me.DeshabilitarZoomCheckBox = New System.Windows.Forms.CheckBox()
        Me.chkMostrarAdvertenciasOCR = New System.Windows.Forms.CheckBox()
        Me.btnOpcionePlugin = New System.Windows.Forms.Button()
        Me.btnConfigExtenPlugins = New System.Windows.Forms.Button()
        Me.chkExtenPlugins = New System.Windows.Forms.CheckBox()
        Me.cmbAnyoCurso = New System.Windows.Forms.ComboBox()
        Me.btnConfigADP = New System.Windows.Forms.Button()
        Me.chkLeerImportes = New System.Windows.Forms.CheckBox()
        Me.chkAutoProveedores = New System.Windows.Forms.CheckBox()
        Me.btnArchDemo = New System.Windows.Forms.Button()
        Me.lbFecha = New System.Windows.Forms.Label()
        Me.cmbMesCurso = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lbAnyoEnCurso = New System.Windows.Forms.Label()
        Me.chkAutoCorregir = New System.Windows.Forms.CheckBox()
        Me.chkMostrarInfo = New System.Windows.Forms.CheckBox()
        Me.chkIntegracionSap = New System.Windows.Forms.CheckBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.CmdSelCarpetaSinProcesar = New System.Windows.Forms.Button()
        Me.txtCarpetaNoProcesadas = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TbControl = New System.Windows.Forms.TabControl()
        Me.tpArchivos = New System.Windows.Forms.TabPage()
        Me.grpArchivosConfiguracion = New System.Windows.Forms.GroupBox()
        Me.TxtTiposDatos = New System.Windows.Forms.TextBox()
        Me.btnSeleccTipoDatos = New System.Windows.Forms.Button()
        Me.lbTiposDatos = New System.Windows.Forms.Label()
        Me.btnImportarTipoDocumentos = New System.Windows.Forms.Button()
        Me.btnExportarTipoDocumentos = New System.Windows.Forms.Button()
        Me.txtTipoDocumentos = New System.Windows.Forms.TextBox()
        Me.btnSeleccTipoDocumentos = New System.Windows.Forms.Button()
        Me.lbTiposDocumentos = New System.Windows.Forms.Label()
        Me.btnImportarImpuestos = New System.Windows.Forms.Button()
        Me.btnExportarImpuestos = New System.Windows.Forms.Button()
        Me.txtImpuestos = New System.Windows.Forms.TextBox()
        Me.btnSeleccImpuestos = New System.Windows.Forms.Button()
        Me.lbImpuestos = New System.Windows.Forms.Label()
        Me.btnImportarProveedores = New System.Windows.Forms.Button()
        Me.btnExportarProveedores = New System.Windows.Forms.Button()
        Me.txtProveedores = New System.Windows.Forms.TextBox()
        Me.btnSeleccProveedores = New System.Windows.Forms.Button()
        Me.lbProveedores = New System.Windows.Forms.Label()
        Me.btnImportarCuentaExplotacion = New System.Windows.Forms.Button()
        Me.btnExportarCuentaExplotacion = New System.Windows.Forms.Button()
        Me.txtCuentaExplotacion = New System.Windows.Forms.TextBox()
        Me.btnSeleccCuentaExplotacion = New System.Windows.Forms.Button()
        Me.lbCuentaExplotacion = New System.Windows.Forms.Label()
        Me.gpCarpetaConfiguracion = New System.Windows.Forms.GroupBox()
        Me.txtCarpetaConfiguracion = New System.Windows.Forms.TextBox()
        Me.btnSeleccCarpetaConfiguracion = New System.Windows.Forms.Button()
        Me.tpActualizaciones = New System.Windows.Forms.TabPage()
        Me.gbBSQLITE = New System.Windows.Forms.GroupBox()
        Me.txtBaseDatos = New System.Windows.Forms.TextBox()
        Me.bCambiarBaseDatos = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkBBDD = New System.Windows.Forms.CheckBox()
        Me.bCopiarCExpABd = New System.Windows.Forms.Button()
        Me.copiarBd = New System.Windows.Forms.Button()
        Me.grpExportarDatos = New System.Windows.Forms.GroupBox()
        Me.btnRutaCSV = New System.Windows.Forms.Button()
        Me.txtRutaCSV = New System.Windows.Forms.TextBox()
        Me.btnRutaFacturaE = New System.Windows.Forms.Button()
        Me.txtRutaFacturae = New System.Windows.Forms.TextBox()
        Me.chkFormatoCSV = New System.Windows.Forms.CheckBox()
        Me.chkFormatoFacturaE = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chkGestionPeriodosCerrados = New System.Windows.Forms.CheckBox()
        Me.btnCombinarbaseDeDatos = New System.Windows.Forms.Button()
        Me.btnCambiarCarpeta = New System.Windows.Forms.Button()
        Me.txtCarpetaBase = New System.Windows.Forms.TextBox()
        Me.lbCarpetaBase = New System.Windows.Forms.Label()
        Me.tpCertificacion = New System.Windows.Forms.TabPage()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.bMetadatosENI = New System.Windows.Forms.Button()
        Me.cbMetadatosENI = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.shaComboBox = New System.Windows.Forms.ComboBox()
        Me.chkConvertirPDF_A_PDFA = New System.Windows.Forms.CheckBox()
        Me.btnEncriptacion = New System.Windows.Forms.Button()
        Me.chkEncriptacion = New System.Windows.Forms.CheckBox()
        Me.btnAbrirMetadatos = New System.Windows.Forms.Button()
        Me.chkMetadatosArchivo = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.hacerFirmaVisibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.abrirOpcionesFirmaVisibleButton = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnConfSelladoTiempo = New System.Windows.Forms.Button()
        Me.rdBTimeStamping = New System.Windows.Forms.RadioButton()
        Me.rdBSincronizacionROA = New System.Windows.Forms.RadioButton()
        Me.rdBHoraSistema = New System.Windows.Forms.RadioButton()
        Me.grpDigitalizacionCertificada = New System.Windows.Forms.GroupBox()
        Me.chkSeleccionarCertificadoAlEscanear = New System.Windows.Forms.CheckBox()
        Me.btnSelecCert = New System.Windows.Forms.Button()
        Me.btnExportCert = New System.Windows.Forms.Button()
        Me.btnBuscarCertificado = New System.Windows.Forms.Button()
        Me.txtCertificado = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnDesplazamiento = New System.Windows.Forms.Button()
        Me.pnDisplay = New System.Windows.Forms.Panel()
        Me.rtBInfo = New System.Windows.Forms.RichTextBox()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpEscaner.SuspendLayout()
        Me.grpEscaner.SuspendLayout()
        Me.grpAdf.SuspendLayout()
        CType(Me.numDApartirDe, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.tpOpAvanzadas.SuspendLayout()
        Me.gpModalidad.SuspendLayout()
        Me.gpActualizacionAutmatica.SuspendLayout()
        CType(Me.ndUltimaComprobacion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gpEventos.SuspendLayout()
        CType(Me.numdNivelRegistro, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tPOpGenerales.SuspendLayout()
        Me.grpBDatosEmpresa.SuspendLayout()
        Me.grpVarios.SuspendLayout()
        Me.pDocDigitizer.SuspendLayout()
        Me.grpImpuestos.SuspendLayout()
        Me.PanelFormRecognizer.SuspendLayout()
        Me.pKeyCV.SuspendLayout()
        Me.TbControl.SuspendLayout()
        Me.tpArchivos.SuspendLayout()
        Me.grpArchivosConfiguracion.SuspendLayout()
        Me.gpCarpetaConfiguracion.SuspendLayout()
        Me.tpActualizaciones.SuspendLayout()
        Me.gbBSQLITE.SuspendLayout()
        Me.grpExportarDatos.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.tpCertificacion.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.grpDigitalizacionCertificada.SuspendLayout()
        Me.pnDisplay.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.Color.Transparent
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.Location = New System.Drawing.Point(666, 693)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(88, 23)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "&Cancelar"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'btnGuardarCambios
        '
        Me.btnGuardarCambios.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGuardarCambios.BackColor = System.Drawing.Color.Transparent
        Me.btnGuardarCambios.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnGuardarCambios.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGuardarCambios.Image = CType(resources.GetObject("btnGuardarCambios.Image"), System.Drawing.Image)
        Me.btnGuardarCambios.Location = New System.Drawing.Point(565, 693)
        Me.btnGuardarCambios.Name = "btnGuardarCambios"
        Me.btnGuardarCambios.Size = New System.Drawing.Size(89, 23)
        Me.btnGuardarCambios.TabIndex = 1
        Me.btnGuardarCambios.Text = "&Guardar"
        Me.btnGuardarCambios.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnGuardarCambios.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnGuardarCambios.UseVisualStyleBackColor = False
        '
        'RectangleShape1
        '
        Me.RectangleShape1.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Me.RectangleShape1.BorderStyle = System.Drawing.Drawing2D.DashStyle.DashDot
        Me.RectangleShape1.Location = New System.Drawing.Point(5, 5)
        Me.RectangleShape1.Name = "RectangleShape1"
        Me.RectangleShape1.Size = New System.Drawing.Size(165, 481)
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.RectangleShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(766, 726)
        Me.ShapeContainer1.TabIndex = 20
        Me.ShapeContainer1.TabStop = False
        '
        'PctAyuda
        '
        Me.PctAyuda.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PctAyuda.BackColor = System.Drawing.Color.Transparent
        Me.PctAyuda.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PctAyuda.Location = New System.Drawing.Point(741, 2)
        Me.PctAyuda.Margin = New System.Windows.Forms.Padding(0)
        Me.PctAyuda.Name = "PctAyuda"
        Me.PctAyuda.Size = New System.Drawing.Size(25, 24)
        Me.PctAyuda.TabIndex = 99
        Me.PctAyuda.TabStop = False
        '
        'tpEscaner
        '
        Me.tpEscaner.BackColor = System.Drawing.Color.Transparent
        Me.tpEscaner.Controls.Add(Me.txtEscanerAsociado)
        Me.tpEscaner.Controls.Add(Me.grpEscaner)
        Me.tpEscaner.Controls.Add(Me.btnSelecEscanerAsociado)
        Me.tpEscaner.Location = New System.Drawing.Point(4, 22)
        Me.tpEscaner.Name = "tpEscaner"
        Me.tpEscaner.Padding = New System.Windows.Forms.Padding(3)
        Me.tpEscaner.Size = New System.Drawing.Size(594, 802)
        Me.tpEscaner.TabIndex = 1
        Me.tpEscaner.Text = "Escáner"
        Me.tpEscaner.UseVisualStyleBackColor = True
        '
        'txtEscanerAsociado
        '
        Me.txtEscanerAsociado.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEscanerAsociado.Location = New System.Drawing.Point(16, 31)
        Me.txtEscanerAsociado.Name = "txtEscanerAsociado"
        Me.txtEscanerAsociado.ReadOnly = True
        Me.txtEscanerAsociado.Size = New System.Drawing.Size(430, 21)
        Me.txtEscanerAsociado.TabIndex = 1
        '
        'grpEscaner
        '
        Me.grpEscaner.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpEscaner.Controls.Add(Me.chkUSarTwain32)
        Me.grpEscaner.Controls.Add(Me.chkOmitirTIFF)
        Me.grpEscaner.Controls.Add(Me.chkResultadoOCR)
        Me.grpEscaner.Controls.Add(Me.btnModificarDT)
        Me.grpEscaner.Controls.Add(Me.ChkPreguntar)
        Me.grpEscaner.Controls.Add(Me.grpAdf)
        Me.grpEscaner.Controls.Add(Me.chkShowUI)
        Me.grpEscaner.Location = New System.Drawing.Point(11, 64)
        Me.grpEscaner.Name = "grpEscaner"
        Me.grpEscaner.Size = New System.Drawing.Size(573, 453)
        Me.grpEscaner.TabIndex = 2
        Me.grpEscaner.TabStop = False
        Me.grpEscaner.Text = "Opciones del Escáner a utilizar"
        '
        'chkUSarTwain32
        '
        Me.chkUSarTwain32.AutoSize = True
        Me.chkUSarTwain32.Location = New System.Drawing.Point(171, 20)
        Me.chkUSarTwain32.Name = "chkUSarTwain32"
        Me.chkUSarTwain32.Size = New System.Drawing.Size(169, 17)
        Me.chkUSarTwain32.TabIndex = 32
        Me.chkUSarTwain32.Text = "Compatibilidad Twain 1.9"
        Me.ToolTip1.SetToolTip(Me.chkUSarTwain32, "Fijar esta opción solo si su escáner no tiene Driver de 64 bit")
        Me.chkUSarTwain32.UseVisualStyleBackColor = True
        '
        'chkOmitirTIFF
        '
        Me.chkOmitirTIFF.AutoSize = True
        Me.chkOmitirTIFF.Location = New System.Drawing.Point(17, 38)
        Me.chkOmitirTIFF.Name = "chkOmitirTIFF"
        Me.chkOmitirTIFF.Size = New System.Drawing.Size(348, 17)
        Me.chkOmitirTIFF.TabIndex = 30
        Me.chkOmitirTIFF.Text = "Omitir la creación del TIFF en la digitalización certificada"
        Me.ToolTip1.SetToolTip(Me.chkOmitirTIFF, "Omite la creación de un TIFF en el proceso de digitalización certificada ajena al" &
        " panel de control de DigiFactIn")
        Me.chkOmitirTIFF.UseVisualStyleBackColor = True
        '
        'chkResultadoOCR
        '
        Me.chkResultadoOCR.AutoSize = True
        Me.chkResultadoOCR.Location = New System.Drawing.Point(17, 80)
        Me.chkResultadoOCR.Name = "chkResultadoOCR"
        Me.chkResultadoOCR.Size = New System.Drawing.Size(206, 17)
        Me.chkResultadoOCR.TabIndex = 29
        Me.chkResultadoOCR.Text = "Mostrar Archivo Resultado OCR"
        Me.chkResultadoOCR.UseVisualStyleBackColor = True
        Me.chkResultadoOCR.Visible = False
        '
        'btnModificarDT
        '
        Me.btnModificarDT.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnModificarDT.Location = New System.Drawing.Point(11, 419)
        Me.btnModificarDT.Name = "btnModificarDT"
        Me.btnModificarDT.Size = New System.Drawing.Size(556, 24)
        Me.btnModificarDT.TabIndex = 4
        Me.btnModificarDT.Text = "Configurar Driver Twain de Escáner a utilizar"
        Me.btnModificarDT.UseVisualStyleBackColor = True
        '
        'ChkPreguntar
        '
        Me.ChkPreguntar.AutoSize = True
        Me.ChkPreguntar.Location = New System.Drawing.Point(17, 396)
        Me.ChkPreguntar.Name = "ChkPreguntar"
        Me.ChkPreguntar.Size = New System.Drawing.Size(292, 17)
        Me.ChkPreguntar.TabIndex = 2
        Me.ChkPreguntar.Text = "Preguntar antes de proceder a la digitalización"
        Me.ChkPreguntar.UseVisualStyleBackColor = True
        '
        'grpAdf
        '
        Me.grpAdf.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpAdf.Controls.Add(Me.Label12)
        Me.grpAdf.Controls.Add(Me.txtMascara)
        Me.grpAdf.Controls.Add(Me.chkCodigodebarras)
        Me.grpAdf.Controls.Add(Me.cbFormatoCodigoBarras)
        Me.grpAdf.Controls.Add(Me.cbPosicionCodigoBarras)
        Me.grpAdf.Controls.Add(Me.Label10)
        Me.grpAdf.Controls.Add(Me.Label8)
        Me.grpAdf.Controls.Add(Me.lbTitulo)
        Me.grpAdf.Controls.Add(Me.numDApartirDe)
        Me.grpAdf.Controls.Add(Me.Label6)
        Me.grpAdf.Controls.Add(Me.GroupBox6)
        Me.grpAdf.Location = New System.Drawing.Point(17, 94)
        Me.grpAdf.Name = "grpAdf"
        Me.grpAdf.Size = New System.Drawing.Size(556, 259)
        Me.grpAdf.TabIndex = 1
        Me.grpAdf.TabStop = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(14, 178)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(131, 13)
        Me.Label12.TabIndex = 45
        Me.Label12.Text = "Máscara de búsqueda"
        '
        'txtMascara
        '
        Me.txtMascara.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMascara.Location = New System.Drawing.Point(196, 178)
        Me.txtMascara.Name = "txtMascara"
        Me.txtMascara.Size = New System.Drawing.Size(354, 21)
        Me.txtMascara.TabIndex = 3
        '
        'chkCodigodebarras
        '
        Me.chkCodigodebarras.AutoSize = True
        Me.chkCodigodebarras.Location = New System.Drawing.Point(6, C_Tamaño_Info)
        Me.chkCodigodebarras.Name = "chkCodigodebarras"
        Me.chkCodigodebarras.Size = New System.Drawing.Size(213, 17)
        Me.chkCodigodebarras.TabIndex = 44
        Me.chkCodigodebarras.Text = "Separación por código de barras"
        Me.chkCodigodebarras.UseVisualStyleBackColor = True
        '
        'cbFormatoCodigoBarras
        '
        Me.cbFormatoCodigoBarras.FormattingEnabled = True
        Me.cbFormatoCodigoBarras.Items.AddRange(New Object() {"Code 128", "Code 39", "Code 93", "UPC-A", "UPC-E", "EAN-8", "EAN-13", "ITF", "Codabar", "MSI", "RSS-14", "QR Code", "Data Matrix ", "Aztec", "PDF-417"})
        Me.cbFormatoCodigoBarras.Location = New System.Drawing.Point(196, 232)
        Me.cbFormatoCodigoBarras.Name = "cbFormatoCodigoBarras"
        Me.cbFormatoCodigoBarras.Size = New System.Drawing.Size(216, 21)
        Me.cbFormatoCodigoBarras.TabIndex = 43
        '
        'cbPosicionCodigoBarras
        '
        Me.cbPosicionCodigoBarras.FormattingEnabled = True
        Me.cbPosicionCodigoBarras.Items.AddRange(New Object() {"Toda la página", "Cuadrante superior izquierdo", "Cuadrante superior derecho", "Cuadrante inferiror izquierdo", "Cuadrante inferior derecho"})
        Me.cbPosicionCodigoBarras.Location = New System.Drawing.Point(195, 205)
        Me.cbPosicionCodigoBarras.Name = "cbPosicionCodigoBarras"
        Me.cbPosicionCodigoBarras.Size = New System.Drawing.Size(216, 21)
        Me.cbPosicionCodigoBarras.TabIndex = 42
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(16, 232)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 13)
        Me.Label10.TabIndex = 40
        Me.Label10.Text = "Formato esperado código"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(16, 205)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(136, 13)
        Me.Label8.TabIndex = 39
        Me.Label8.Text = "Posición código página"
        '
        'lbTitulo
        '
        Me.lbTitulo.BackColor = System.Drawing.Color.Transparent
        Me.lbTitulo.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbTitulo.Location = New System.Drawing.Point(7, 17)
        Me.lbTitulo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbTitulo.Name = "lbTitulo"
        Me.lbTitulo.Size = New System.Drawing.Size(336, 37)
        Me.lbTitulo.TabIndex = 2
        Me.lbTitulo.Text = "Por favor indique de cuántas páginas consta cada factura a digitalizar"
        '
        'numDApartirDe
        '
        Me.numDApartirDe.Location = New System.Drawing.Point(86, 57)
        Me.numDApartirDe.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        Me.numDApartirDe.Name = "numDApartirDe"
        Me.numDApartirDe.Size = New System.Drawing.Size(39, 21)
        Me.numDApartirDe.TabIndex = 1
        Me.numDApartirDe.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(131, 54)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(233, 33)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Número de páginas por documento  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(-1 para único documento)"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.chkContadorSeparador)
        Me.GroupBox6.Controls.Add(Me.btnImprimirPaginaSeparadora)
        Me.GroupBox6.Controls.Add(Me.chkPaginaSeparadora)
        Me.GroupBox6.Controls.Add(Me.ChkDuplex)
        Me.GroupBox6.Location = New System.Drawing.Point(0, 90)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(411, 62)
        Me.GroupBox6.TabIndex = 46
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Lote por Página Separadora"
        '
        'chkContadorSeparador
        '
        Me.chkContadorSeparador.AutoSize = True
        Me.chkContadorSeparador.Location = New System.Drawing.Point(10, 42)
        Me.chkContadorSeparador.Name = "chkContadorSeparador"
        Me.chkContadorSeparador.Size = New System.Drawing.Size(287, 17)
        Me.chkContadorSeparador.TabIndex = 33
        Me.chkContadorSeparador.Text = "Utilizar contador como nombre de documento"
        Me.ToolTip1.SetToolTip(Me.chkContadorSeparador, "Nombra cada documento separado según un contador secuencial, que se solicita al in" &
        "iciar la digitalización del Lote")
        Me.chkContadorSeparador.UseVisualStyleBackColor = True
        '
        'btnImprimirPaginaSeparadora
        '
        Me.btnImprimirPaginaSeparadora.Location = New System.Drawing.Point(220, 12)
        Me.btnImprimirPaginaSeparadora.Name = "btnImprimirPaginaSeparadora"
        Me.btnImprimirPaginaSeparadora.Size = New System.Drawing.Size(185, 24)
        Me.btnImprimirPaginaSeparadora.TabIndex = 32
        Me.btnImprimirPaginaSeparadora.Text = "Abrir Página Separadora"
        Me.ToolTip1.SetToolTip(Me.btnImprimirPaginaSeparadora, "La página separadora también debe ser la primera página del lote")
        Me.btnImprimirPaginaSeparadora.UseVisualStyleBackColor = True
        '
        'chkPaginaSeparadora
        '
        Me.chkPaginaSeparadora.AutoSize = True
        Me.chkPaginaSeparadora.Location = New System.Drawing.Point(10, 19)
        Me.chkPaginaSeparadora.Name = "chkPaginaSeparadora"
        Me.chkPaginaSeparadora.Size = New System.Drawing.Size(178, 17)
        Me.chkPaginaSeparadora.TabIndex = 31
        Me.chkPaginaSeparadora.Text = "Utilizar Página Separadora"
        Me.ToolTip1.SetToolTip(Me.chkPaginaSeparadora, "La página separadora también debe ser la primera página del lote")
        Me.chkPaginaSeparadora.UseVisualStyleBackColor = True
        '
        'ChkDuplex
        '
        Me.ChkDuplex.AutoSize = True
        Me.ChkDuplex.Location = New System.Drawing.Point(10, 30)
        Me.ChkDuplex.Name = "ChkDuplex"
        Me.ChkDuplex.Size = New System.Drawing.Size(194, 17)
        Me.ChkDuplex.TabIndex = 1
        Me.ChkDuplex.Text = "Eliminar Una Cara Separador"
        Me.ChkDuplex.UseVisualStyleBackColor = True
        Me.ChkDuplex.Visible = False
        '
        'chkShowUI
        '
        Me.chkShowUI.AutoSize = True
        Me.chkShowUI.Location = New System.Drawing.Point(17, 20)
        Me.chkShowUI.Name = "chkShowUI"
        Me.chkShowUI.Size = New System.Drawing.Size(145, 17)
        Me.chkShowUI.TabIndex = 0
        Me.chkShowUI.Text = "Mostrar Driver Twain"
        Me.ToolTip1.SetToolTip(Me.chkShowUI, "Muestra la configuración del escáner antes de Digitalizar")
        Me.chkShowUI.UseVisualStyleBackColor = True
        '
        'btnSelecEscanerAsociado
        '
        Me.btnSelecEscanerAsociado.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelecEscanerAsociado.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnSelecEscanerAsociado.Location = New System.Drawing.Point(16, 6)
        Me.btnSelecEscanerAsociado.Name = "btnSelecEscanerAsociado"
        Me.btnSelecEscanerAsociado.Size = New System.Drawing.Size(568, 24)
        Me.btnSelecEscanerAsociado.TabIndex = 0
        Me.btnSelecEscanerAsociado.Text = "Seleccionar Escáner a utilizar"
        Me.btnSelecEscanerAsociado.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.rbCITT)
        Me.GroupBox4.Controls.Add(Me.rbLZW)
        Me.GroupBox4.Location = New System.Drawing.Point(3, 556)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(261, 41)
        Me.GroupBox4.TabIndex = 31
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Compresion del TIFF"
        Me.GroupBox4.Visible = False
        '
        'rbCITT
        '
        Me.rbCITT.AutoSize = True
        Me.rbCITT.Location = New System.Drawing.Point(152, 18)
        Me.rbCITT.Name = "rbCITT"
        Me.rbCITT.Size = New System.Drawing.Size(85, 17)
        Me.rbCITT.TabIndex = 1
        Me.rbCITT.Text = "CITT FAX4"
        Me.rbCITT.UseVisualStyleBackColor = True
        Me.rbCITT.Visible = False
        '
        'rbLZW
        '
        Me.rbLZW.AutoSize = True
        Me.rbLZW.Checked = True
        Me.rbLZW.Location = New System.Drawing.Point(10, 18)
        Me.rbLZW.Name = "rbLZW"
        Me.rbLZW.Size = New System.Drawing.Size(50, 17)
        Me.rbLZW.TabIndex = 0
        Me.rbLZW.TabStop = True
        Me.rbLZW.Text = "LZW"
        Me.rbLZW.UseVisualStyleBackColor = True
        Me.rbLZW.Visible = False
        '
        'tpOpAvanzadas
        '
        Me.tpOpAvanzadas.BackColor = System.Drawing.Color.Transparent
        Me.tpOpAvanzadas.Controls.Add(Me.btnObtenerLicencia)
        Me.tpOpAvanzadas.Controls.Add(Me.gpModalidad)
        Me.tpOpAvanzadas.Controls.Add(Me.btnActualizar)
        Me.tpOpAvanzadas.Controls.Add(Me.gpActualizacionAutmatica)
        Me.tpOpAvanzadas.Controls.Add(Me.gpEventos)
        Me.tpOpAvanzadas.Location = New System.Drawing.Point(4, 22)
        Me.tpOpAvanzadas.Name = "tpOpAvanzadas"
        Me.tpOpAvanzadas.Padding = New System.Windows.Forms.Padding(3)
        Me.tpOpAvanzadas.Size = New System.Drawing.Size(594, 802)
        Me.tpOpAvanzadas.TabIndex = 2
        Me.tpOpAvanzadas.Text = "Soporte"
        Me.tpOpAvanzadas.UseVisualStyleBackColor = True
        '
        'btnObtenerLicencia
        '
        Me.btnObtenerLicencia.Location = New System.Drawing.Point(12, 214)
        Me.btnObtenerLicencia.Name = "btnObtenerLicencia"
        Me.btnObtenerLicencia.Size = New System.Drawing.Size(163, 25)
        Me.btnObtenerLicencia.TabIndex = 23
        Me.btnObtenerLicencia.Text = "Obtener Licencia"
        Me.btnObtenerLicencia.UseVisualStyleBackColor = True
        '
        'gpModalidad
        '
        Me.gpModalidad.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpModalidad.Controls.Add(Me.lDocTotales)
        Me.gpModalidad.Controls.Add(Me.Label17)
        Me.gpModalidad.Controls.Add(Me.lDocsRegistrados)
        Me.gpModalidad.Controls.Add(Me.Label15)
        Me.gpModalidad.Controls.Add(Me.lMaxNumDays)
        Me.gpModalidad.Controls.Add(Me.Label14)
        Me.gpModalidad.Controls.Add(Me.btnCambiarModalidad)
        Me.gpModalidad.Controls.Add(Me.lbModalidad)
        Me.gpModalidad.Location = New System.Drawing.Point(6, 99)
        Me.gpModalidad.Name = "gpModalidad"
        Me.gpModalidad.Size = New System.Drawing.Size(444, 109)
        Me.gpModalidad.TabIndex = 22
        Me.gpModalidad.TabStop = False
        Me.gpModalidad.Text = "Modalidad"
        '
        'lDocTotales
        '
        Me.lDocTotales.AutoSize = True
        Me.lDocTotales.Location = New System.Drawing.Point(215, 89)
        Me.lDocTotales.Name = "lDocTotales"
        Me.lDocTotales.Size = New System.Drawing.Size(67, 13)
        Me.lDocTotales.TabIndex = 10
        Me.lDocTotales.Text = "Sin Definir"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(115, 89)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(57, 13)
        Me.Label17.TabIndex = 9
        Me.Label17.Text = "Uso total"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lDocsRegistrados
        '
        Me.lDocsRegistrados.AutoSize = True
        Me.lDocsRegistrados.Location = New System.Drawing.Point(215, 76)
        Me.lDocsRegistrados.Name = "lDocsRegistrados"
        Me.lDocsRegistrados.Size = New System.Drawing.Size(67, 13)
        Me.lDocsRegistrados.TabIndex = 8
        Me.lDocsRegistrados.Text = "Sin Definir"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(26, 76)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(146, 13)
        Me.Label15.TabIndex = 7
        Me.Label15.Text = "Documentos registrados"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lMaxNumDays
        '
        Me.lMaxNumDays.AutoSize = True
        Me.lMaxNumDays.Location = New System.Drawing.Point(215, 63)
        Me.lMaxNumDays.Name = "lMaxNumDays"
        Me.lMaxNumDays.Size = New System.Drawing.Size(67, 13)
        Me.lMaxNumDays.TabIndex = 6
        Me.lMaxNumDays.Text = "Sin Definir"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(83, 63)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(89, 13)
        Me.Label14.TabIndex = 5
        Me.Label14.Text = "Días restantes"
        '
        'btnCambiarModalidad
        '
        Me.btnCambiarModalidad.Location = New System.Drawing.Point(218, 17)
        Me.btnCambiarModalidad.Name = "btnCambiarModalidad"
        Me.btnCambiarModalidad.Size = New System.Drawing.Size(150, 23)
        Me.btnCambiarModalidad.TabIndex = 3
        Me.btnCambiarModalidad.Text = "Cambiar Modalidad"
        Me.btnCambiarModalidad.UseVisualStyleBackColor = True
        '
        'lbModalidad
        '
        Me.lbModalidad.AutoSize = True
        Me.lbModalidad.Location = New System.Drawing.Point(83, 22)
        Me.lbModalidad.Name = "lbModalidad"
        Me.lbModalidad.Size = New System.Drawing.Size(67, 13)
        Me.lbModalidad.TabIndex = 4
        Me.lbModalidad.Text = "Sin Definir"
        '
        'btnActualizar
        '
        Me.btnActualizar.Location = New System.Drawing.Point(283, 214)
        Me.btnActualizar.Name = "btnActualizar"
        Me.btnActualizar.Size = New System.Drawing.Size(163, 25)
        Me.btnActualizar.TabIndex = 21
        Me.btnActualizar.Text = "Actualizar DigiFactIn"
        Me.btnActualizar.UseVisualStyleBackColor = True
        Me.btnActualizar.Visible = False
        '
        'gpActualizacionAutmatica
        '
        Me.gpActualizacionAutmatica.Controls.Add(Me.btnActualizarVersion)
        Me.gpActualizacionAutmatica.Controls.Add(Me.btnAbrirPaginaActualizacion)
        Me.gpActualizacionAutmatica.Controls.Add(Me.btncomprobarVersion)
        Me.gpActualizacionAutmatica.Controls.Add(Me.txtActualizaciones)
        Me.gpActualizacionAutmatica.Controls.Add(Me.Label7)
        Me.gpActualizacionAutmatica.Controls.Add(Me.Label5)
        Me.gpActualizacionAutmatica.Controls.Add(Me.ndUltimaComprobacion)
        Me.gpActualizacionAutmatica.Controls.Add(Me.ChkActualizarAutomaticamente)
        Me.gpActualizacionAutmatica.Location = New System.Drawing.Point(6, 245)
        Me.gpActualizacionAutmatica.Name = "gpActualizacionAutmatica"
        Me.gpActualizacionAutmatica.Size = New System.Drawing.Size(430, 183)
        Me.gpActualizacionAutmatica.TabIndex = 7
        Me.gpActualizacionAutmatica.TabStop = False
        Me.gpActualizacionAutmatica.Text = "Actualización Automática"
        Me.gpActualizacionAutmatica.Visible = False
        '
        'btnActualizarVersion
        '
        Me.btnActualizarVersion.Location = New System.Drawing.Point(6, 111)
        Me.btnActualizarVersion.Name = "btnActualizarVersion"
        Me.btnActualizarVersion.Size = New System.Drawing.Size(163, 25)
        Me.btnActualizarVersion.TabIndex = 19
        Me.btnActualizarVersion.Text = "Actualizar Versión"
        Me.btnActualizarVersion.UseVisualStyleBackColor = True
        '
        'btnAbrirPaginaActualizacion
        '
        Me.btnAbrirPaginaActualizacion.Location = New System.Drawing.Point(6, 142)
        Me.btnAbrirPaginaActualizacion.Name = "btnAbrirPaginaActualizacion"
        Me.btnAbrirPaginaActualizacion.Size = New System.Drawing.Size(163, 25)
        Me.btnAbrirPaginaActualizacion.TabIndex = 20
        Me.btnAbrirPaginaActualizacion.Text = "Página de Actualización"
        Me.btnAbrirPaginaActualizacion.UseVisualStyleBackColor = True
        '
        'btncomprobarVersion
        '
        Me.btncomprobarVersion.Location = New System.Drawing.Point(6, 80)
        Me.btncomprobarVersion.Name = "btncomprobarVersion"
        Me.btncomprobarVersion.Size = New System.Drawing.Size(163, 25)
        Me.btncomprobarVersion.TabIndex = 18
        Me.btncomprobarVersion.Text = "Comprobar Versión"
        Me.btncomprobarVersion.UseVisualStyleBackColor = True
        '
        'txtActualizaciones
        '
        Me.txtActualizaciones.Location = New System.Drawing.Point(175, 80)
        Me.txtActualizaciones.Multiline = True
        Me.txtActualizaciones.Name = "txtActualizaciones"
        Me.txtActualizaciones.Size = New System.Drawing.Size(238, 87)
        Me.txtActualizaciones.TabIndex = 17
        Me.txtActualizaciones.Text = "Haga Click en Comprobar Versión"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(256, 43)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(30, 13)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "días"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(102, 43)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(103, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Comprobar cada"
        '
        'ndUltimaComprobacion
        '
        Me.ndUltimaComprobacion.Location = New System.Drawing.Point(209, 41)
        Me.ndUltimaComprobacion.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        Me.ndUltimaComprobacion.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ndUltimaComprobacion.Name = "ndUltimaComprobacion"
        Me.ndUltimaComprobacion.Size = New System.Drawing.Size(43, 21)
        Me.ndUltimaComprobacion.TabIndex = 1
        Me.ndUltimaComprobacion.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'ChkActualizarAutomaticamente
        '
        Me.ChkActualizarAutomaticamente.AutoSize = True
        Me.ChkActualizarAutomaticamente.Location = New System.Drawing.Point(29, 18)
        Me.ChkActualizarAutomaticamente.Name = "ChkActualizarAutomaticamente"
        Me.ChkActualizarAutomaticamente.Size = New System.Drawing.Size(186, 17)
        Me.ChkActualizarAutomaticamente.TabIndex = 0
        Me.ChkActualizarAutomaticamente.Text = "Actualizar Automáticamente"
        Me.ChkActualizarAutomaticamente.UseVisualStyleBackColor = True
        '
        'gpEventos
        '
        Me.gpEventos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpEventos.Controls.Add(Me.btnEnviarLogs)
        Me.gpEventos.Controls.Add(Me.Label9)
        Me.gpEventos.Controls.Add(Me.numdNivelRegistro)
        Me.gpEventos.Controls.Add(Me.chkRegEventos)
        Me.gpEventos.Location = New System.Drawing.Point(6, 6)
        Me.gpEventos.Name = "gpEventos"
        Me.gpEventos.Size = New System.Drawing.Size(444, 87)
        Me.gpEventos.TabIndex = 6
        Me.gpEventos.TabStop = False
        Me.gpEventos.Text = "Registrar Eventos del Programa"
        '
        'btnEnviarLogs
        '
        Me.btnEnviarLogs.Location = New System.Drawing.Point(250, 43)
        Me.btnEnviarLogs.Name = "btnEnviarLogs"
        Me.btnEnviarLogs.Size = New System.Drawing.Size(150, 23)
        Me.btnEnviarLogs.TabIndex = 2
        Me.btnEnviarLogs.Text = "Enviar Logs a Lorvivex"
        Me.btnEnviarLogs.UseVisualStyleBackColor = True
        Me.btnEnviarLogs.Visible = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(92, 48)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(104, 13)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "Nivel de Registro"
        '
        'numdNivelRegistro
        '
        Me.numdNivelRegistro.Location = New System.Drawing.Point(201, 46)
        Me.numdNivelRegistro.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        Me.numdNivelRegistro.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numdNivelRegistro.Name = "numdNivelRegistro"
        Me.numdNivelRegistro.Size = New System.Drawing.Size(33, 21)
        Me.numdNivelRegistro.TabIndex = 1
        Me.numdNivelRegistro.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkRegEventos
        '
        Me.chkRegEventos.AutoSize = True
        Me.chkRegEventos.Location = New System.Drawing.Point(26, 20)
        Me.chkRegEventos.Name = "chkRegEventos"
        Me.chkRegEventos.Size = New System.Drawing.Size(305, 17)
        Me.chkRegEventos.TabIndex = 0
        Me.chkRegEventos.Text = "Registra en un archivo los eventos del programa"
        Me.chkRegEventos.UseVisualStyleBackColor = True
        '
        'tPOpGenerales
        '
        Me.tPOpGenerales.BackColor = System.Drawing.Color.Transparent
        Me.tPOpGenerales.Controls.Add(Me.grpBDatosEmpresa)
        Me.tPOpGenerales.Controls.Add(Me.grpVarios)
        Me.tPOpGenerales.Location = New System.Drawing.Point(4, 22)
        Me.tPOpGenerales.Name = "tPOpGenerales"
        Me.tPOpGenerales.Padding = New System.Windows.Forms.Padding(3)
        Me.tPOpGenerales.Size = New System.Drawing.Size(594, 802)
        Me.tPOpGenerales.TabIndex = 0
        Me.tPOpGenerales.Text = "General"
        Me.tPOpGenerales.UseVisualStyleBackColor = True
        '
        'grpBDatosEmpresa
        '
        Me.grpBDatosEmpresa.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpBDatosEmpresa.Controls.Add(Me.btnDirPlantillas)
        Me.grpBDatosEmpresa.Controls.Add(Me.btnEdTipoDocs)
        Me.grpBDatosEmpresa.Controls.Add(Me.btnEdDatosEmpresa)
        Me.grpBDatosEmpresa.Controls.Add(Me.cmbTipoGestion)
        Me.grpBDatosEmpresa.Controls.Add(Me.lbSelecTipoGestion)
        Me.grpBDatosEmpresa.Controls.Add(Me.btnEdDatosProveedores)
        Me.grpBDatosEmpresa.Location = New System.Drawing.Point(8, 6)
        Me.grpBDatosEmpresa.Name = "grpBDatosEmpresa"
        Me.grpBDatosEmpresa.Size = New System.Drawing.Size(576, 112)
        Me.grpBDatosEmpresa.TabIndex = 0
        Me.grpBDatosEmpresa.TabStop = False
        Me.grpBDatosEmpresa.Text = "Datos"
        '
        'btnDirPlantillas
        '
        Me.btnDirPlantillas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDirPlantillas.Location = New System.Drawing.Point(288, 80)
        Me.btnDirPlantillas.Name = "btnDirPlantillas"
        Me.btnDirPlantillas.Size = New System.Drawing.Size(277, 20)
        Me.btnDirPlantillas.TabIndex = 4
        Me.btnDirPlantillas.Text = "Directorios de Plantillas"
        Me.btnDirPlantillas.UseVisualStyleBackColor = True
        '
        'btnEdTipoDocs
        '
        Me.btnEdTipoDocs.Location = New System.Drawing.Point(11, 80)
        Me.btnEdTipoDocs.Name = "btnEdTipoDocs"
        Me.btnEdTipoDocs.Size = New System.Drawing.Size(271, 20)
        Me.btnEdTipoDocs.TabIndex = 2
        Me.btnEdTipoDocs.Text = "Tipos de Documentos"
        Me.btnEdTipoDocs.UseVisualStyleBackColor = True
        '
        'btnEdDatosEmpresa
        '
        Me.btnEdDatosEmpresa.Location = New System.Drawing.Point(11, 60)
        Me.btnEdDatosEmpresa.Name = "btnEdDatosEmpresa"
        Me.btnEdDatosEmpresa.Size = New System.Drawing.Size(272, 20)
        Me.btnEdDatosEmpresa.TabIndex = 1
        Me.btnEdDatosEmpresa.Text = "Datos de Empresa"
        Me.btnEdDatosEmpresa.UseVisualStyleBackColor = True
        '
        'cmbTipoGestion
        '
        Me.cmbTipoGestion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTipoGestion.FormattingEnabled = True
        Me.cmbTipoGestion.Items.AddRange(New Object() {"Unica Empresa", "MultiEmpresa"})
        Me.cmbTipoGestion.Location = New System.Drawing.Point(12, 33)
        Me.cmbTipoGestion.Name = "cmbTipoGestion"
        Me.cmbTipoGestion.Size = New System.Drawing.Size(553, 21)
        Me.cmbTipoGestion.TabIndex = 0
        '
        'lbSelecTipoGestion
        '
        Me.lbSelecTipoGestion.AutoSize = True
        Me.lbSelecTipoGestion.Location = New System.Drawing.Point(9, 17)
        Me.lbSelecTipoGestion.Name = "lbSelecTipoGestion"
        Me.lbSelecTipoGestion.Size = New System.Drawing.Size(C_Tamaño_BordeInfo, 13)
        Me.lbSelecTipoGestion.TabIndex = 13
        Me.lbSelecTipoGestion.Text = "Seleccione Tipo de Gestión"
        '
        'btnEdDatosProveedores
        '
        Me.btnEdDatosProveedores.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdDatosProveedores.Location = New System.Drawing.Point(288, 60)
        Me.btnEdDatosProveedores.Name = "btnEdDatosProveedores"
        Me.btnEdDatosProveedores.Size = New System.Drawing.Size(277, 20)
        Me.btnEdDatosProveedores.TabIndex = 3
        Me.btnEdDatosProveedores.Text = "Datos Proveedores"
        Me.btnEdDatosProveedores.UseVisualStyleBackColor = True
        '
        'grpVarios
        '
        Me.grpVarios.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpVarios.AutoSize = True
        Me.grpVarios.Controls.Add(Me.pDocDigitizer)
        Me.grpVarios.Controls.Add(Me.cbDocDigitizer)
        Me.grpVarios.Controls.Add(Me.grpImpuestos)
        Me.grpVarios.Controls.Add(Me.PanelFormRecognizer)
        Me.grpVarios.Controls.Add(Me.OCRFormRecognizerCheckBox)
        Me.grpVarios.Controls.Add(Me.cmbTipoDocumento)
        Me.grpVarios.Controls.Add(Me.Label11)
        Me.grpVarios.Controls.Add(Me.pKeyCV)
        Me.grpVarios.Controls.Add(Me.ocrCognitivoCheckBox)
        Me.grpVarios.Controls.Add(Me.DeshabilitarZoomCheckBox)
        Me.grpVarios.Controls.Add(Me.chkMostrarAdvertenciasOCR)
        Me.grpVarios.Controls.Add(Me.btnOpcionePlugin)
        Me.grpVarios.Controls.Add(Me.btnConfigExtenPlugins)
        Me.grpVarios.Controls.Add(Me.chkExtenPlugins)
        Me.grpVarios.Controls.Add(Me.cmbAnyoCurso)
        Me.grpVarios.Controls.Add(Me.btnConfigADP)
        Me.grpVarios.Controls.Add(Me.chkLeerImportes)
        Me.grpVarios.Controls.Add(Me.chkAutoProveedores)
        Me.grpVarios.Controls.Add(Me.btnArchDemo)
        Me.grpVarios.Controls.Add(Me.lbFecha)
        Me.grpVarios.Controls.Add(Me.cmbMesCurso)
        Me.grpVarios.Controls.Add(Me.Label4)
        Me.grpVarios.Controls.Add(Me.lbAnyoEnCurso)
        Me.grpVarios.Controls.Add(Me.chkAutoCorregir)
        Me.grpVarios.Controls.Add(Me.chkMostrarInfo)
        Me.grpVarios.Controls.Add(Me.chkIntegracionSap)
        Me.grpVarios.Location = New System.Drawing.Point(6, 124)
        Me.grpVarios.Name = "grpVarios"
        Me.grpVarios.Size = New System.Drawing.Size(590, 736)
        Me.grpVarios.TabIndex = 1
        Me.grpVarios.TabStop = False
        Me.grpVarios.Text = "Varios"
        '
        'pDocDigitizer
        '
        Me.pDocDigitizer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pDocDigitizer.AutoSize = True
        Me.pDocDigitizer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pDocDigitizer.Controls.Add(Me.cbDocDigitizerConceptos)
        Me.pDocDigitizer.Controls.Add(Me.Label21)
        Me.pDocDigitizer.Controls.Add(Me.Label22)
        Me.pDocDigitizer.Controls.Add(Me.txtExtremoDocDigitizer)
        Me.pDocDigitizer.Controls.Add(Me.txtKeyDocDigitizer)
        Me.pDocDigitizer.Location = New System.Drawing.Point(5, 659)
        Me.pDocDigitizer.Name = "pDocDigitizer"
        Me.pDocDigitizer.Size = New System.Drawing.Size(542, 57)
        Me.pDocDigitizer.TabIndex = 35
        Me.pDocDigitizer.Visible = False
        '
        'cbDocDigitizerConceptos
        '
        Me.cbDocDigitizerConceptos.AutoSize = True
        Me.cbDocDigitizerConceptos.Dock = System.Windows.Forms.DockStyle.Right
        Me.cbDocDigitizerConceptos.Location = New System.Drawing.Point(425, 0)
        Me.cbDocDigitizerConceptos.Name = "cbDocDigitizerConceptos"
        Me.cbDocDigitizerConceptos.Size = New System.Drawing.Size(115, 55)
        Me.cbDocDigitizerConceptos.TabIndex = 30
        Me.cbDocDigitizerConceptos.Text = "Líneas detalle"
        Me.cbDocDigitizerConceptos.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.cbDocDigitizerConceptos, "Extarer Líneas de detalle sin estructurar")
        Me.cbDocDigitizerConceptos.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(3, 6)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(55, 13)
        Me.Label21.TabIndex = 28
        Me.Label21.Text = "Extremo"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(3, 33)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(29, 13)
        Me.Label22.TabIndex = 13
        Me.Label22.Text = "Key"
        '
        'txtExtremoDocDigitizer
        '
        Me.txtExtremoDocDigitizer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtExtremoDocDigitizer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtExtremoDocDigitizer.Location = New System.Drawing.Point(64, 6)
        Me.txtExtremoDocDigitizer.Name = "txtExtremoDocDigitizer"
        Me.txtExtremoDocDigitizer.Size = New System.Drawing.Size(351, 21)
        Me.txtExtremoDocDigitizer.TabIndex = 29
        '
        'txtKeyDocDigitizer
        '
        Me.txtKeyDocDigitizer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtKeyDocDigitizer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKeyDocDigitizer.Location = New System.Drawing.Point(64, 30)
        Me.txtKeyDocDigitizer.Name = "txtKeyDocDigitizer"
        Me.txtKeyDocDigitizer.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtKeyDocDigitizer.Size = New System.Drawing.Size(351, 21)
        Me.txtKeyDocDigitizer.TabIndex = 14
        '
        'cbDocDigitizer
        '
        Me.cbDocDigitizer.Location = New System.Drawing.Point(-11, 629)
        Me.cbDocDigitizer.Name = "cbDocDigitizer"
        Me.cbDocDigitizer.Size = New System.Drawing.Size(145, 24)
        Me.cbDocDigitizer.TabIndex = 1
        Me.cbDocDigitizer.Text = "Utilizar DocDigitizer"
        Me.cbDocDigitizer.Visible = False
        '
        'grpImpuestos
        '
        Me.grpImpuestos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpImpuestos.Controls.Add(Me.btnTipoImpuestos)
        Me.grpImpuestos.Controls.Add(Me.lbTipoImpuestos)
        Me.grpImpuestos.Controls.Add(Me.cmbTipoImpuestos)
        Me.grpImpuestos.Location = New System.Drawing.Point(2, 452)
        Me.grpImpuestos.Name = "grpImpuestos"
        Me.grpImpuestos.Size = New System.Drawing.Size(577, 82)
        Me.grpImpuestos.TabIndex = 4
        Me.grpImpuestos.TabStop = False
        Me.grpImpuestos.Text = "Impuestos de Valor Añadido"
        '
        'btnTipoImpuestos
        '
        Me.btnTipoImpuestos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnTipoImpuestos.Location = New System.Drawing.Point(372, 47)
        Me.btnTipoImpuestos.Name = "btnTipoImpuestos"
        Me.btnTipoImpuestos.Size = New System.Drawing.Size(196, 24)
        Me.btnTipoImpuestos.TabIndex = 1
        Me.btnTipoImpuestos.Text = "Editar Tipos de Impuestos"
        Me.btnTipoImpuestos.UseVisualStyleBackColor = True
        '
        'lbTipoImpuestos
        '
        Me.lbTipoImpuestos.AutoSize = True
        Me.lbTipoImpuestos.Location = New System.Drawing.Point(6, 23)
        Me.lbTipoImpuestos.Name = "lbTipoImpuestos"
        Me.lbTipoImpuestos.Size = New System.Drawing.Size(113, 13)
        Me.lbTipoImpuestos.TabIndex = 2
        Me.lbTipoImpuestos.Text = "Tipo de Impuestos"
        '
        'cmbTipoImpuestos
        '
        Me.cmbTipoImpuestos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTipoImpuestos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoImpuestos.FormattingEnabled = True
        Me.cmbTipoImpuestos.Location = New System.Drawing.Point(125, 20)
        Me.cmbTipoImpuestos.Name = "cmbTipoImpuestos"
        Me.cmbTipoImpuestos.Size = New System.Drawing.Size(443, 21)
        Me.cmbTipoImpuestos.TabIndex = 0
        '
        'PanelFormRecognizer
        '
        Me.PanelFormRecognizer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelFormRecognizer.AutoSize = True
        Me.PanelFormRecognizer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelFormRecognizer.Controls.Add(Me.GetConceptosFormRecognitionCheckBox)
        Me.PanelFormRecognizer.Controls.Add(Me.Label16)
        Me.PanelFormRecognizer.Controls.Add(Me.Label18)
        Me.PanelFormRecognizer.Controls.Add(Me.TextBoxOCRFormRecognizer)
        Me.PanelFormRecognizer.Controls.Add(Me.TextBoxFormRecognizerKEy)
        Me.PanelFormRecognizer.Location = New System.Drawing.Point(22, 342)
        Me.PanelFormRecognizer.Name = "PanelFormRecognizer"
        Me.PanelFormRecognizer.Size = New System.Drawing.Size(541, 57)
        Me.PanelFormRecognizer.TabIndex = 34
        '
        'GetConceptosFormRecognitionCheckBox
        '
        Me.GetConceptosFormRecognitionCheckBox.AutoSize = True
        Me.GetConceptosFormRecognitionCheckBox.Dock = System.Windows.Forms.DockStyle.Right
        Me.GetConceptosFormRecognitionCheckBox.Location = New System.Drawing.Point(413, 0)
        Me.GetConceptosFormRecognitionCheckBox.Name = "GetConceptosFormRecognitionCheckBox"
        Me.GetConceptosFormRecognitionCheckBox.Size = New System.Drawing.Size(126, 55)
        Me.GetConceptosFormRecognitionCheckBox.TabIndex = 30
        Me.GetConceptosFormRecognitionCheckBox.Text = "Líneas detalle"
        Me.GetConceptosFormRecognitionCheckBox.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.GetConceptosFormRecognitionCheckBox, "Extarer datos Líneas de detalle.")
        Me.GetConceptosFormRecognitionCheckBox.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(3, 6)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(55, 13)
        Me.Label16.TabIndex = 28
        Me.Label16.Text = "Extremo"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(3, 33)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(29, 13)
        Me.Label18.TabIndex = 13
        Me.Label18.Text = "Key"
        '
        'TextBoxOCRFormRecognizer
        '
        Me.TextBoxOCRFormRecognizer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxOCRFormRecognizer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxOCRFormRecognizer.Location = New System.Drawing.Point(64, 6)
        Me.TextBoxOCRFormRecognizer.Name = "TextBoxOCRFormRecognizer"
        Me.TextBoxOCRFormRecognizer.Size = New System.Drawing.Size(350, 21)
        Me.TextBoxOCRFormRecognizer.TabIndex = 29
        '
        'TextBoxFormRecognizerKEy
        '
        Me.TextBoxFormRecognizerKEy.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxFormRecognizerKEy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxFormRecognizerKEy.Location = New System.Drawing.Point(64, 30)
        Me.TextBoxFormRecognizerKEy.Name = "TextBoxFormRecognizerKEy"
        Me.TextBoxFormRecognizerKEy.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxFormRecognizerKEy.Size = New System.Drawing.Size(350, 21)
        Me.TextBoxFormRecognizerKEy.TabIndex = 14
        '
        'OCRFormRecognizerCheckBox
        '
        Me.OCRFormRecognizerCheckBox.AutoSize = True
        Me.OCRFormRecognizerCheckBox.Location = New System.Drawing.Point(6, 319)
        Me.OCRFormRecognizerCheckBox.Name = "OCRFormRecognizerCheckBox"
        Me.OCRFormRecognizerCheckBox.Size = New System.Drawing.Size(314, 17)
        Me.OCRFormRecognizerCheckBox.TabIndex = 33
        Me.OCRFormRecognizerCheckBox.Text = "Utilizar servicio OCR Inteligencia Artificial Facturas"
        Me.OCRFormRecognizerCheckBox.UseVisualStyleBackColor = True
        '
        'cmbTipoDocumento
        '
        Me.cmbTipoDocumento.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTipoDocumento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoDocumento.FormattingEnabled = True
        Me.cmbTipoDocumento.Location = New System.Drawing.Point(128, 405)
        Me.cmbTipoDocumento.Name = "cmbTipoDocumento"
        Me.cmbTipoDocumento.Size = New System.Drawing.Size(434, 21)
        Me.cmbTipoDocumento.TabIndex = 31
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(4, 408)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(118, 13)
        Me.Label11.TabIndex = 32
        Me.Label11.Text = "Tipo de Documento"
        '
        'pKeyCV
        '
        Me.pKeyCV.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pKeyCV.AutoSize = True
        Me.pKeyCV.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pKeyCV.Controls.Add(Me.cbCVDemo)
        Me.pKeyCV.Controls.Add(Me.Label13)
        Me.pKeyCV.Controls.Add(Me.LabelKeyOcr)
        Me.pKeyCV.Controls.Add(Me.textBox_OcrExtremo)
        Me.pKeyCV.Controls.Add(Me.textBox_OcrKey)
        Me.pKeyCV.Location = New System.Drawing.Point(22, 252)
        Me.pKeyCV.Name = "pKeyCV"
        Me.pKeyCV.Size = New System.Drawing.Size(542, 57)
        Me.pKeyCV.TabIndex = 30
        '
        'cbCVDemo
        '
        Me.cbCVDemo.AutoSize = True
        Me.cbCVDemo.Dock = System.Windows.Forms.DockStyle.Right
        Me.cbCVDemo.Location = New System.Drawing.Point(418, 0)
        Me.cbCVDemo.Name = "cbCVDemo"
        Me.cbCVDemo.Size = New System.Drawing.Size(122, 55)
        Me.cbCVDemo.TabIndex = 27
        Me.cbCVDemo.Text = "Usar clave demo"
        Me.cbCVDemo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbCVDemo.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(3, 6)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(55, 13)
        Me.Label13.TabIndex = 28
        Me.Label13.Text = "Extremo"
        '
        'LabelKeyOcr
        '
        Me.LabelKeyOcr.AutoSize = True
        Me.LabelKeyOcr.Location = New System.Drawing.Point(3, 33)
        Me.LabelKeyOcr.Name = "LabelKeyOcr"
        Me.LabelKeyOcr.Size = New System.Drawing.Size(29, 13)
        Me.LabelKeyOcr.TabIndex = 13
        Me.LabelKeyOcr.Text = "Key"
        '
        'textBox_OcrExtremo
        '
        Me.textBox_OcrExtremo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textBox_OcrExtremo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.textBox_OcrExtremo.Location = New System.Drawing.Point(64, 3)
        Me.textBox_OcrExtremo.Name = "textBox_OcrExtremo"
        Me.textBox_OcrExtremo.Size = New System.Drawing.Size(347, 21)
        Me.textBox_OcrExtremo.TabIndex = 29
        '
        'textBox_OcrKey
        '
        Me.textBox_OcrKey.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textBox_OcrKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.textBox_OcrKey.Location = New System.Drawing.Point(64, 30)
        Me.textBox_OcrKey.Name = "textBox_OcrKey"
        Me.textBox_OcrKey.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.textBox_OcrKey.Size = New System.Drawing.Size(347, 21)
        Me.textBox_OcrKey.TabIndex = 14
        '
        'ocrCognitivoCheckBox
        '
        Me.ocrCognitivoCheckBox.AutoSize = True
        Me.ocrCognitivoCheckBox.Location = New System.Drawing.Point(6, 229)
        Me.ocrCognitivoCheckBox.Name = "ocrCognitivoCheckBox"
        Me.ocrCognitivoCheckBox.Size = New System.Drawing.Size(205, 17)
        Me.ocrCognitivoCheckBox.TabIndex = 29
        Me.ocrCognitivoCheckBox.Text = "Utilizar  servicio OCR Cognitivo"
        Me.ocrCognitivoCheckBox.UseVisualStyleBackColor = True
        '
        'DeshabilitarZoomCheckBox
        '
        Me.DeshabilitarZoomCheckBox.AutoSize = True
        Me.DeshabilitarZoomCheckBox.Location = New System.Drawing.Point(6, 206)
        Me.DeshabilitarZoomCheckBox.Name = "DeshabilitarZoomCheckBox"
        Me.DeshabilitarZoomCheckBox.Size = New System.Drawing.Size(215, 17)
        Me.DeshabilitarZoomCheckBox.TabIndex = 25
        Me.DeshabilitarZoomCheckBox.Text = "Habilitar  zoom sobre Zona OCR."
        Me.DeshabilitarZoomCheckBox.UseVisualStyleBackColor = True
        '
        'chkMostrarAdvertenciasOCR
        '
        Me.chkMostrarAdvertenciasOCR.AutoSize = True
        Me.chkMostrarAdvertenciasOCR.Location = New System.Drawing.Point(6, 164)
        Me.chkMostrarAdvertenciasOCR.Name = "chkMostrarAdvertenciasOCR"
        Me.chkMostrarAdvertenciasOCR.Size = New System.Drawing.Size(295, 17)
        Me.chkMostrarAdvertenciasOCR.TabIndex = 11
        Me.chkMostrarAdvertenciasOCR.Text = "Mostrar Advertencias al realizar la lectura OCR"
        Me.chkMostrarAdvertenciasOCR.UseVisualStyleBackColor = True
        '
        'btnOpcionePlugin
        '
        Me.btnOpcionePlugin.Location = New System.Drawing.Point(201, 136)
        Me.btnOpcionePlugin.Name = "btnOpcionePlugin"
        Me.btnOpcionePlugin.Size = New System.Drawing.Size(83, 22)
        Me.btnOpcionePlugin.TabIndex = 10
        Me.btnOpcionePlugin.Text = "Opciones"
        Me.btnOpcionePlugin.UseVisualStyleBackColor = True
        '
        'btnConfigExtenPlugins
        '
        Me.btnConfigExtenPlugins.Location = New System.Drawing.Point(290, 136)
        Me.btnConfigExtenPlugins.Name = "btnConfigExtenPlugins"
        Me.btnConfigExtenPlugins.Size = New System.Drawing.Size(126, 22)
        Me.btnConfigExtenPlugins.TabIndex = 9
        Me.btnConfigExtenPlugins.Text = "Configuración..."
        Me.btnConfigExtenPlugins.UseVisualStyleBackColor = True
        '
        'chkExtenPlugins
        '
        Me.chkExtenPlugins.AutoSize = True
        Me.chkExtenPlugins.Location = New System.Drawing.Point(6, 140)
        Me.chkExtenPlugins.Name = "chkExtenPlugins"
        Me.chkExtenPlugins.Size = New System.Drawing.Size(176, 17)
        Me.chkExtenPlugins.TabIndex = 8
        Me.chkExtenPlugins.Text = "Extender Mediante Plugins"
        Me.chkExtenPlugins.UseVisualStyleBackColor = True
        '
        'cmbAnyoCurso
        '
        Me.cmbAnyoCurso.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbAnyoCurso.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbAnyoCurso.FormattingEnabled = True
        Me.cmbAnyoCurso.Location = New System.Drawing.Point(162, 18)
        Me.cmbAnyoCurso.Name = "cmbAnyoCurso"
        Me.cmbAnyoCurso.Size = New System.Drawing.Size(91, 21)
        Me.cmbAnyoCurso.TabIndex = 0
        '
        'btnConfigADP
        '
        Me.btnConfigADP.Enabled = False
        Me.btnConfigADP.Location = New System.Drawing.Point(201, 91)
        Me.btnConfigADP.Name = "btnConfigADP"
        Me.btnConfigADP.Size = New System.Drawing.Size(117, 22)
        Me.btnConfigADP.TabIndex = 6
        Me.btnConfigADP.Text = "Configuración..."
        Me.btnConfigADP.UseVisualStyleBackColor = True
        '
        'chkLeerImportes
        '
        Me.chkLeerImportes.AutoSize = True
        Me.chkLeerImportes.Location = New System.Drawing.Point(6, 118)
        Me.chkLeerImportes.Name = "chkLeerImportes"
        Me.chkLeerImportes.Size = New System.Drawing.Size(107, 17)
        Me.chkLeerImportes.TabIndex = 7
        Me.chkLeerImportes.Text = "Leer Importes"
        Me.chkLeerImportes.UseVisualStyleBackColor = True
        '
        'chkAutoProveedores
        '
        Me.chkAutoProveedores.AutoSize = True
        Me.chkAutoProveedores.Location = New System.Drawing.Point(6, 95)
        Me.chkAutoProveedores.Name = "chkAutoProveedores"
        Me.chkAutoProveedores.Size = New System.Drawing.Size(177, 17)
        Me.chkAutoProveedores.TabIndex = 5
        Me.chkAutoProveedores.Text = "AutoDetectar Proveedores"
        Me.chkAutoProveedores.UseVisualStyleBackColor = True
        '
        'btnArchDemo
        '
        Me.btnArchDemo.Enabled = False
        Me.btnArchDemo.Location = New System.Drawing.Point(201, 67)
        Me.btnArchDemo.Name = "btnArchDemo"
        Me.btnArchDemo.Size = New System.Drawing.Size(215, 22)
        Me.btnArchDemo.TabIndex = 5
        Me.btnArchDemo.Text = "Instalar Archivos de Demostración"
        Me.btnArchDemo.UseVisualStyleBackColor = True
        Me.btnArchDemo.Visible = False
        '
        'lbFecha
        '
        Me.lbFecha.AutoSize = True
        Me.lbFecha.Location = New System.Drawing.Point(6, 21)
        Me.lbFecha.Name = "lbFecha"
        Me.lbFecha.Size = New System.Drawing.Size(111, 13)
        Me.lbFecha.TabIndex = 6
        Me.lbFecha.Text = "Fecha por Defecto"
        '
        'cmbMesCurso
        '
        Me.cmbMesCurso.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbMesCurso.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbMesCurso.FormattingEnabled = True
        Me.cmbMesCurso.Items.AddRange(New Object() {"Actual", "OCR", "Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.cmbMesCurso.Location = New System.Drawing.Point(290, 18)
        Me.cmbMesCurso.Name = "cmbMesCurso"
        Me.cmbMesCurso.Size = New System.Drawing.Size(110, 21)
        Me.cmbMesCurso.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(259, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(29, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Mes"
        '
        'lbAnyoEnCurso
        '
        Me.lbAnyoEnCurso.AutoSize = True
        Me.lbAnyoEnCurso.Location = New System.Drawing.Point(127, 21)
        Me.lbAnyoEnCurso.Name = "lbAnyoEnCurso"
        Me.lbAnyoEnCurso.Size = New System.Drawing.Size(29, 13)
        Me.lbAnyoEnCurso.TabIndex = 2
        Me.lbAnyoEnCurso.Text = "Año"
        '
        'chkAutoCorregir
        '
        Me.chkAutoCorregir.AutoSize = True
        Me.chkAutoCorregir.Location = New System.Drawing.Point(6, 71)
        Me.chkAutoCorregir.Name = "chkAutoCorregir"
        Me.chkAutoCorregir.Size = New System.Drawing.Size(145, 17)
        Me.chkAutoCorregir.TabIndex = 3
        Me.chkAutoCorregir.Text = "AutoCorregir Factura"
        Me.chkAutoCorregir.UseVisualStyleBackColor = True
        '
        'chkMostrarInfo
        '
        Me.chkMostrarInfo.AutoSize = True
        Me.chkMostrarInfo.Location = New System.Drawing.Point(6, 44)
        Me.chkMostrarInfo.Name = "chkMostrarInfo"
        Me.chkMostrarInfo.Size = New System.Drawing.Size(278, 17)
        Me.chkMostrarInfo.TabIndex = 2
        Me.chkMostrarInfo.Text = "Mostrar Panel de Información a la Izquierda"
        Me.chkMostrarInfo.UseVisualStyleBackColor = True
        '
        'chkIntegracionSap
        '
        Me.chkIntegracionSap.AutoSize = True
        Me.chkIntegracionSap.Location = New System.Drawing.Point(6, 184)
        Me.chkIntegracionSap.Name = "chkIntegracionSap"
        Me.chkIntegracionSap.Size = New System.Drawing.Size(124, 17)
        Me.chkIntegracionSap.TabIndex = 4
        Me.chkIntegracionSap.Text = "Integrar con SAP"
        Me.chkIntegracionSap.UseVisualStyleBackColor = True
        Me.chkIntegracionSap.Visible = False
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(0, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(100, 23)
        Me.Label19.TabIndex = 0
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(0, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(100, 23)
        Me.Label20.TabIndex = 0
        '
        'CmdSelCarpetaSinProcesar
        '
        Me.CmdSelCarpetaSinProcesar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdSelCarpetaSinProcesar.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CmdSelCarpetaSinProcesar.Location = New System.Drawing.Point(516, 125)
        Me.CmdSelCarpetaSinProcesar.Name = "CmdSelCarpetaSinProcesar"
        Me.CmdSelCarpetaSinProcesar.Size = New System.Drawing.Size(32, 20)
        Me.CmdSelCarpetaSinProcesar.TabIndex = 5
        Me.CmdSelCarpetaSinProcesar.Text = "..."
        Me.CmdSelCarpetaSinProcesar.UseVisualStyleBackColor = True
        '
        'txtCarpetaNoProcesadas
        '
        Me.txtCarpetaNoProcesadas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCarpetaNoProcesadas.Location = New System.Drawing.Point(98, 124)
        Me.txtCarpetaNoProcesadas.Name = "txtCarpetaNoProcesadas"
        Me.txtCarpetaNoProcesadas.Size = New System.Drawing.Size(408, 21)
        Me.txtCarpetaNoProcesadas.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 127)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(91, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "No Procesadas"
        '
        'TbControl
        '
        Me.TbControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TbControl.Controls.Add(Me.tPOpGenerales)
        Me.TbControl.Controls.Add(Me.tpArchivos)
        Me.TbControl.Controls.Add(Me.tpEscaner)
        Me.TbControl.Controls.Add(Me.tpActualizaciones)
        Me.TbControl.Controls.Add(Me.tpCertificacion)
        Me.TbControl.Controls.Add(Me.tpOpAvanzadas)
        Me.TbControl.Location = New System.Drawing.Point(3, 5)
        Me.TbControl.Name = "TbControl"
        Me.TbControl.SelectedIndex = 0
        Me.TbControl.Size = New System.Drawing.Size(602, 828)
        Me.TbControl.TabIndex = 22
        '
        'tpArchivos
        '
        Me.tpArchivos.Controls.Add(Me.grpArchivosConfiguracion)
        Me.tpArchivos.Controls.Add(Me.gpCarpetaConfiguracion)
        Me.tpArchivos.Location = New System.Drawing.Point(4, 22)
        Me.tpArchivos.Name = "tpArchivos"
        Me.tpArchivos.Padding = New System.Windows.Forms.Padding(3)
        Me.tpArchivos.Size = New System.Drawing.Size(594, 802)
        Me.tpArchivos.TabIndex = 4
        Me.tpArchivos.Text = "Archivos"
        Me.tpArchivos.UseVisualStyleBackColor = True
        '
        'grpArchivosConfiguracion
        '
        Me.grpArchivosConfiguracion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpArchivosConfiguracion.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpArchivosConfiguracion.Controls.Add(Me.TxtTiposDatos)
        Me.grpArchivosConfiguracion.Controls.Add(Me.btnSeleccTipoDatos)
        Me.grpArchivosConfiguracion.Controls.Add(Me.lbTiposDatos)
        Me.grpArchivosConfiguracion.Controls.Add(Me.btnImportarTipoDocumentos)
        Me.grpArchivosConfiguracion.Controls.Add(Me.btnExportarTipoDocumentos)
        Me.grpArchivosConfiguracion.Controls.Add(Me.txtTipoDocumentos)
        Me.grpArchivosConfiguracion.Controls.Add(Me.btnSeleccTipoDocumentos)
        Me.grpArchivosConfiguracion.Controls.Add(Me.lbTiposDocumentos)
        Me.grpArchivosConfiguracion.Controls.Add(Me.btnImportarImpuestos)
        Me.grpArchivosConfiguracion.Controls.Add(Me.btnExportarImpuestos)
        Me.grpArchivosConfiguracion.Controls.Add(Me.txtImpuestos)
        Me.grpArchivosConfiguracion.Controls.Add(Me.btnSeleccImpuestos)
        Me.grpArchivosConfiguracion.Controls.Add(Me.lbImpuestos)
        Me.grpArchivosConfiguracion.Controls.Add(Me.btnImportarProveedores)
        Me.grpArchivosConfiguracion.Controls.Add(Me.btnExportarProveedores)
        Me.grpArchivosConfiguracion.Controls.Add(Me.txtProveedores)
        Me.grpArchivosConfiguracion.Controls.Add(Me.btnSeleccProveedores)
        Me.grpArchivosConfiguracion.Controls.Add(Me.lbProveedores)
        Me.grpArchivosConfiguracion.Controls.Add(Me.btnImportarCuentaExplotacion)
        Me.grpArchivosConfiguracion.Controls.Add(Me.btnExportarCuentaExplotacion)
        Me.grpArchivosConfiguracion.Controls.Add(Me.txtCuentaExplotacion)
        Me.grpArchivosConfiguracion.Controls.Add(Me.btnSeleccCuentaExplotacion)
        Me.grpArchivosConfiguracion.Controls.Add(Me.lbCuentaExplotacion)
        Me.grpArchivosConfiguracion.Location = New System.Drawing.Point(6, 79)
        Me.grpArchivosConfiguracion.Name = "grpArchivosConfiguracion"
        Me.grpArchivosConfiguracion.Size = New System.Drawing.Size(440, 349)
        Me.grpArchivosConfiguracion.TabIndex = 1
        Me.grpArchivosConfiguracion.TabStop = False
        Me.grpArchivosConfiguracion.Text = "Archivos de Configuración"
        '
        'TxtTiposDatos
        '
        Me.TxtTiposDatos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtTiposDatos.Location = New System.Drawing.Point(106, 301)
        Me.TxtTiposDatos.Name = "TxtTiposDatos"
        Me.TxtTiposDatos.Size = New System.Drawing.Size(293, 21)
        Me.TxtTiposDatos.TabIndex = 22
        Me.TxtTiposDatos.Tag = "Tipos de Documentos"
        '
        'btnSeleccTipoDatos
        '
        Me.btnSeleccTipoDatos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSeleccTipoDatos.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccTipoDatos.Location = New System.Drawing.Point(402, 302)
        Me.btnSeleccTipoDatos.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSeleccTipoDatos.Name = "btnSeleccTipoDatos"
        Me.btnSeleccTipoDatos.Size = New System.Drawing.Size(32, 20)
        Me.btnSeleccTipoDatos.TabIndex = 18
        Me.btnSeleccTipoDatos.Tag = "Tipos de Datos"
        Me.btnSeleccTipoDatos.Text = "..."
        Me.btnSeleccTipoDatos.UseVisualStyleBackColor = True
        '
        'lbTiposDatos
        '
        Me.lbTiposDatos.AutoSize = True
        Me.lbTiposDatos.Location = New System.Drawing.Point(6, 306)
        Me.lbTiposDatos.Name = "lbTiposDatos"
        Me.lbTiposDatos.Size = New System.Drawing.Size(53, 13)
        Me.lbTiposDatos.TabIndex = 21
        Me.lbTiposDatos.Text = "T. Datos"
        '
        'btnImportarTipoDocumentos
        '
        Me.btnImportarTipoDocumentos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImportarTipoDocumentos.Location = New System.Drawing.Point(338, 260)
        Me.btnImportarTipoDocumentos.Name = "btnImportarTipoDocumentos"
        Me.btnImportarTipoDocumentos.Size = New System.Drawing.Size(95, 21)
        Me.btnImportarTipoDocumentos.TabIndex = 11
        Me.btnImportarTipoDocumentos.Text = "Importar"
        Me.btnImportarTipoDocumentos.UseVisualStyleBackColor = True
        '
        'btnExportarTipoDocumentos
        '
        Me.btnExportarTipoDocumentos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExportarTipoDocumentos.Location = New System.Drawing.Point(237, 260)
        Me.btnExportarTipoDocumentos.Name = "btnExportarTipoDocumentos"
        Me.btnExportarTipoDocumentos.Size = New System.Drawing.Size(95, 21)
        Me.btnExportarTipoDocumentos.TabIndex = 10
        Me.btnExportarTipoDocumentos.Text = "Exportar"
        Me.btnExportarTipoDocumentos.UseVisualStyleBackColor = True
        '
        'txtTipoDocumentos
        '
        Me.txtTipoDocumentos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTipoDocumentos.Location = New System.Drawing.Point(106, 233)
        Me.txtTipoDocumentos.Name = "txtTipoDocumentos"
        Me.txtTipoDocumentos.Size = New System.Drawing.Size(293, 21)
        Me.txtTipoDocumentos.TabIndex = 17
        Me.txtTipoDocumentos.Tag = "Tipos de Documentos"
        '
        'btnSeleccTipoDocumentos
        '
        Me.btnSeleccTipoDocumentos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSeleccTipoDocumentos.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccTipoDocumentos.Location = New System.Drawing.Point(402, 234)
        Me.btnSeleccTipoDocumentos.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSeleccTipoDocumentos.Name = "btnSeleccTipoDocumentos"
        Me.btnSeleccTipoDocumentos.Size = New System.Drawing.Size(32, 20)
        Me.btnSeleccTipoDocumentos.TabIndex = 9
        Me.btnSeleccTipoDocumentos.Tag = "Tipos de Documentos"
        Me.btnSeleccTipoDocumentos.Text = "..."
        Me.btnSeleccTipoDocumentos.UseVisualStyleBackColor = True
        '
        'lbTiposDocumentos
        '
        Me.lbTiposDocumentos.AutoSize = True
        Me.lbTiposDocumentos.Location = New System.Drawing.Point(6, 238)
        Me.lbTiposDocumentos.Name = "lbTiposDocumentos"
        Me.lbTiposDocumentos.Size = New System.Drawing.Size(91, 13)
        Me.lbTiposDocumentos.TabIndex = 16
        Me.lbTiposDocumentos.Text = "T. Documentos"
        '
        'btnImportarImpuestos
        '
        Me.btnImportarImpuestos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImportarImpuestos.Location = New System.Drawing.Point(338, 191)
        Me.btnImportarImpuestos.Name = "btnImportarImpuestos"
        Me.btnImportarImpuestos.Size = New System.Drawing.Size(95, 21)
        Me.btnImportarImpuestos.TabIndex = 8
        Me.btnImportarImpuestos.Text = "Importar"
        Me.btnImportarImpuestos.UseVisualStyleBackColor = True
        '
        'btnExportarImpuestos
        '
        Me.btnExportarImpuestos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExportarImpuestos.Location = New System.Drawing.Point(237, 191)
        Me.btnExportarImpuestos.Name = "btnExportarImpuestos"
        Me.btnExportarImpuestos.Size = New System.Drawing.Size(95, 21)
        Me.btnExportarImpuestos.TabIndex = 7
        Me.btnExportarImpuestos.Text = "Exportar"
        Me.btnExportarImpuestos.UseVisualStyleBackColor = True
        '
        'txtImpuestos
        '
        Me.txtImpuestos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtImpuestos.Location = New System.Drawing.Point(106, 164)
        Me.txtImpuestos.Name = "txtImpuestos"
        Me.txtImpuestos.Size = New System.Drawing.Size(293, 21)
        Me.txtImpuestos.TabIndex = 12
        Me.txtImpuestos.Tag = "Impuestos"
        '
        'btnSeleccImpuestos
        '
        Me.btnSeleccImpuestos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSeleccImpuestos.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccImpuestos.Location = New System.Drawing.Point(402, 165)
        Me.btnSeleccImpuestos.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSeleccImpuestos.Name = "btnSeleccImpuestos"
        Me.btnSeleccImpuestos.Size = New System.Drawing.Size(32, 20)
        Me.btnSeleccImpuestos.TabIndex = 6
        Me.btnSeleccImpuestos.Tag = "Impuestos"
        Me.btnSeleccImpuestos.Text = "..."
        Me.btnSeleccImpuestos.UseVisualStyleBackColor = True
        '
        'lbImpuestos
        '
        Me.lbImpuestos.AutoSize = True
        Me.lbImpuestos.Location = New System.Drawing.Point(6, 167)
        Me.lbImpuestos.Name = "lbImpuestos"
        Me.lbImpuestos.Size = New System.Drawing.Size(67, 13)
        Me.lbImpuestos.TabIndex = 11
        Me.lbImpuestos.Text = "Impuestos"
        '
        'btnImportarProveedores
        '
        Me.btnImportarProveedores.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImportarProveedores.Location = New System.Drawing.Point(338, 121)
        Me.btnImportarProveedores.Name = "btnImportarProveedores"
        Me.btnImportarProveedores.Size = New System.Drawing.Size(95, 21)
        Me.btnImportarProveedores.TabIndex = 5
        Me.btnImportarProveedores.Text = "Importar"
        Me.btnImportarProveedores.UseVisualStyleBackColor = True
        '
        'btnExportarProveedores
        '
        Me.btnExportarProveedores.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExportarProveedores.Location = New System.Drawing.Point(237, 121)
        Me.btnExportarProveedores.Name = "btnExportarProveedores"
        Me.btnExportarProveedores.Size = New System.Drawing.Size(95, 21)
        Me.btnExportarProveedores.TabIndex = 4
        Me.btnExportarProveedores.Text = "Exportar"
        Me.btnExportarProveedores.UseVisualStyleBackColor = True
        '
        'txtProveedores
        '
        Me.txtProveedores.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProveedores.Location = New System.Drawing.Point(106, 94)
        Me.txtProveedores.Name = "txtProveedores"
        Me.txtProveedores.Size = New System.Drawing.Size(293, 21)
        Me.txtProveedores.TabIndex = 7
        Me.txtProveedores.Tag = "Proveedores"
        '
        'btnSeleccProveedores
        '
        Me.btnSeleccProveedores.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSeleccProveedores.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccProveedores.Location = New System.Drawing.Point(402, 95)
        Me.btnSeleccProveedores.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSeleccProveedores.Name = "btnSeleccProveedores"
        Me.btnSeleccProveedores.Size = New System.Drawing.Size(32, 20)
        Me.btnSeleccProveedores.TabIndex = 3
        Me.btnSeleccProveedores.Tag = "Proveedores"
        Me.btnSeleccProveedores.Text = "..."
        Me.btnSeleccProveedores.UseVisualStyleBackColor = True
        '
        'lbProveedores
        '
        Me.lbProveedores.AutoSize = True
        Me.lbProveedores.Location = New System.Drawing.Point(7, 97)
        Me.lbProveedores.Name = "lbProveedores"
        Me.lbProveedores.Size = New System.Drawing.Size(79, 13)
        Me.lbProveedores.TabIndex = 6
        Me.lbProveedores.Text = "Proveedores"
        '
        'btnImportarCuentaExplotacion
        '
        Me.btnImportarCuentaExplotacion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImportarCuentaExplotacion.Location = New System.Drawing.Point(338, 51)
        Me.btnImportarCuentaExplotacion.Name = "btnImportarCuentaExplotacion"
        Me.btnImportarCuentaExplotacion.Size = New System.Drawing.Size(95, 21)
        Me.btnImportarCuentaExplotacion.TabIndex = 2
        Me.btnImportarCuentaExplotacion.Text = "Importar"
        Me.btnImportarCuentaExplotacion.UseVisualStyleBackColor = True
        '
        'btnExportarCuentaExplotacion
        '
        Me.btnExportarCuentaExplotacion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExportarCuentaExplotacion.Location = New System.Drawing.Point(237, 51)
        Me.btnExportarCuentaExplotacion.Name = "btnExportarCuentaExplotacion"
        Me.btnExportarCuentaExplotacion.Size = New System.Drawing.Size(95, 21)
        Me.btnExportarCuentaExplotacion.TabIndex = 1
        Me.btnExportarCuentaExplotacion.Text = "Exportar"
        Me.btnExportarCuentaExplotacion.UseVisualStyleBackColor = True
        '
        'txtCuentaExplotacion
        '
        Me.txtCuentaExplotacion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCuentaExplotacion.Location = New System.Drawing.Point(106, 24)
        Me.txtCuentaExplotacion.Name = "txtCuentaExplotacion"
        Me.txtCuentaExplotacion.Size = New System.Drawing.Size(293, 21)
        Me.txtCuentaExplotacion.TabIndex = 2
        Me.txtCuentaExplotacion.Tag = "Cuentas de Explotación"
        '
        'btnSeleccCuentaExplotacion
        '
        Me.btnSeleccCuentaExplotacion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSeleccCuentaExplotacion.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccCuentaExplotacion.Location = New System.Drawing.Point(402, 25)
        Me.btnSeleccCuentaExplotacion.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSeleccCuentaExplotacion.Name = "btnSeleccCuentaExplotacion"
        Me.btnSeleccCuentaExplotacion.Size = New System.Drawing.Size(32, 20)
        Me.btnSeleccCuentaExplotacion.TabIndex = 0
        Me.btnSeleccCuentaExplotacion.Tag = "Cuentas de Explotacion"
        Me.btnSeleccCuentaExplotacion.Text = "..."
        Me.btnSeleccCuentaExplotacion.UseVisualStyleBackColor = True
        '
        'lbCuentaExplotacion
        '
        Me.lbCuentaExplotacion.AutoSize = True
        Me.lbCuentaExplotacion.Location = New System.Drawing.Point(7, 27)
        Me.lbCuentaExplotacion.Name = "lbCuentaExplotacion"
        Me.lbCuentaExplotacion.Size = New System.Drawing.Size(89, 13)
        Me.lbCuentaExplotacion.TabIndex = 0
        Me.lbCuentaExplotacion.Text = "C. Explotación"
        '
        'gpCarpetaConfiguracion
        '
        Me.gpCarpetaConfiguracion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpCarpetaConfiguracion.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.gpCarpetaConfiguracion.Controls.Add(Me.txtCarpetaConfiguracion)
        Me.gpCarpetaConfiguracion.Controls.Add(Me.btnSeleccCarpetaConfiguracion)
        Me.gpCarpetaConfiguracion.Location = New System.Drawing.Point(6, 6)
        Me.gpCarpetaConfiguracion.Name = "gpCarpetaConfiguracion"
        Me.gpCarpetaConfiguracion.Size = New System.Drawing.Size(440, 67)
        Me.gpCarpetaConfiguracion.TabIndex = 0
        Me.gpCarpetaConfiguracion.TabStop = False
        Me.gpCarpetaConfiguracion.Text = "Carpeta de Configuración"
        '
        'txtCarpetaConfiguracion
        '
        Me.txtCarpetaConfiguracion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCarpetaConfiguracion.Location = New System.Drawing.Point(14, 26)
        Me.txtCarpetaConfiguracion.Name = "txtCarpetaConfiguracion"
        Me.txtCarpetaConfiguracion.Size = New System.Drawing.Size(384, 21)
        Me.txtCarpetaConfiguracion.TabIndex = 0
        '
        'btnSeleccCarpetaConfiguracion
        '
        Me.btnSeleccCarpetaConfiguracion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSeleccCarpetaConfiguracion.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccCarpetaConfiguracion.Location = New System.Drawing.Point(401, 26)
        Me.btnSeleccCarpetaConfiguracion.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSeleccCarpetaConfiguracion.Name = "btnSeleccCarpetaConfiguracion"
        Me.btnSeleccCarpetaConfiguracion.Size = New System.Drawing.Size(32, 20)
        Me.btnSeleccCarpetaConfiguracion.TabIndex = 0
        Me.btnSeleccCarpetaConfiguracion.Text = "..."
        Me.btnSeleccCarpetaConfiguracion.UseVisualStyleBackColor = True
        '
        'tpActualizaciones
        '
        Me.tpActualizaciones.Controls.Add(Me.gbBSQLITE)
        Me.tpActualizaciones.Controls.Add(Me.grpExportarDatos)
        Me.tpActualizaciones.Controls.Add(Me.GroupBox3)
        Me.tpActualizaciones.Location = New System.Drawing.Point(4, 22)
        Me.tpActualizaciones.Name = "tpActualizaciones"
        Me.tpActualizaciones.Padding = New System.Windows.Forms.Padding(3)
        Me.tpActualizaciones.Size = New System.Drawing.Size(594, 802)
        Me.tpActualizaciones.TabIndex = 3
        Me.tpActualizaciones.Text = "Base de datos"
        Me.tpActualizaciones.UseVisualStyleBackColor = True
        '
        'gbBSQLITE
        '
        Me.gbBSQLITE.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbBSQLITE.Controls.Add(Me.txtBaseDatos)
        Me.gbBSQLITE.Controls.Add(Me.bCambiarBaseDatos)
        Me.gbBSQLITE.Controls.Add(Me.Label3)
        Me.gbBSQLITE.Controls.Add(Me.chkBBDD)
        Me.gbBSQLITE.Controls.Add(Me.bCopiarCExpABd)
        Me.gbBSQLITE.Controls.Add(Me.copiarBd)
        Me.gbBSQLITE.Location = New System.Drawing.Point(16, 290)
        Me.gbBSQLITE.Name = "gbBSQLITE"
        Me.gbBSQLITE.Size = New System.Drawing.Size(565, 112)
        Me.gbBSQLITE.TabIndex = 7
        Me.gbBSQLITE.TabStop = False
        Me.gbBSQLITE.Text = "Base de datos SQLite"
        '
        'txtBaseDatos
        '
        Me.txtBaseDatos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBaseDatos.Location = New System.Drawing.Point(12, 85)
        Me.txtBaseDatos.Name = "txtBaseDatos"
        Me.txtBaseDatos.ReadOnly = True
        Me.txtBaseDatos.Size = New System.Drawing.Size(509, 21)
        Me.txtBaseDatos.TabIndex = 28
        Me.txtBaseDatos.Tag = "Tipos de Documentos"
        '
        'bCambiarBaseDatos
        '
        Me.bCambiarBaseDatos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bCambiarBaseDatos.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bCambiarBaseDatos.Location = New System.Drawing.Point(527, 84)
        Me.bCambiarBaseDatos.Margin = New System.Windows.Forms.Padding(0)
        Me.bCambiarBaseDatos.Name = "bCambiarBaseDatos"
        Me.bCambiarBaseDatos.Size = New System.Drawing.Size(28, 20)
        Me.bCambiarBaseDatos.TabIndex = 26
        Me.bCambiarBaseDatos.Tag = "Tipos de Datos"
        Me.bCambiarBaseDatos.Text = "..."
        Me.bCambiarBaseDatos.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(5, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(142, 13)
        Me.Label3.TabIndex = 27
        Me.Label3.Text = "Ruta a la base de datos"
        '
        'chkBBDD
        '
        Me.chkBBDD.AutoSize = True
        Me.chkBBDD.Location = New System.Drawing.Point(12, 43)
        Me.chkBBDD.Name = "chkBBDD"
        Me.chkBBDD.Size = New System.Drawing.Size(137, 17)
        Me.chkBBDD.TabIndex = 19
        Me.chkBBDD.Text = "Usar Base de datos"
        Me.chkBBDD.UseVisualStyleBackColor = True
        '
        'bCopiarCExpABd
        '
        Me.bCopiarCExpABd.Location = New System.Drawing.Point(9, 17)
        Me.bCopiarCExpABd.Name = "bCopiarCExpABd"
        Me.bCopiarCExpABd.Size = New System.Drawing.Size(222, 20)
        Me.bCopiarCExpABd.TabIndex = 18
        Me.bCopiarCExpABd.Text = "XML Proveedores a BBDD"
        Me.bCopiarCExpABd.UseVisualStyleBackColor = True
        '
        'copiarBd
        '
        Me.copiarBd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.copiarBd.Location = New System.Drawing.Point(237, 17)
        Me.copiarBd.Name = "copiarBd"
        Me.copiarBd.Size = New System.Drawing.Size(322, 20)
        Me.copiarBd.TabIndex = 17
        Me.copiarBd.Text = "XML Cuentas a BBDD"
        Me.copiarBd.UseVisualStyleBackColor = True
        '
        'grpExportarDatos
        '
        Me.grpExportarDatos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpExportarDatos.Controls.Add(Me.btnRutaCSV)
        Me.grpExportarDatos.Controls.Add(Me.txtRutaCSV)
        Me.grpExportarDatos.Controls.Add(Me.btnRutaFacturaE)
        Me.grpExportarDatos.Controls.Add(Me.txtRutaFacturae)
        Me.grpExportarDatos.Controls.Add(Me.chkFormatoCSV)
        Me.grpExportarDatos.Controls.Add(Me.chkFormatoFacturaE)
        Me.grpExportarDatos.Location = New System.Drawing.Point(16, 188)
        Me.grpExportarDatos.Name = "grpExportarDatos"
        Me.grpExportarDatos.Size = New System.Drawing.Size(565, 96)
        Me.grpExportarDatos.TabIndex = 6
        Me.grpExportarDatos.TabStop = False
        Me.grpExportarDatos.Text = "Exportar Datos"
        '
        'btnRutaCSV
        '
        Me.btnRutaCSV.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRutaCSV.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnRutaCSV.Location = New System.Drawing.Point(526, 56)
        Me.btnRutaCSV.Name = "btnRutaCSV"
        Me.btnRutaCSV.Size = New System.Drawing.Size(32, 20)
        Me.btnRutaCSV.TabIndex = 1
        Me.btnRutaCSV.Text = "..."
        Me.btnRutaCSV.UseVisualStyleBackColor = True
        '
        'txtRutaCSV
        '
        Me.txtRutaCSV.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRutaCSV.Location = New System.Drawing.Point(105, 57)
        Me.txtRutaCSV.Name = "txtRutaCSV"
        Me.txtRutaCSV.ReadOnly = True
        Me.txtRutaCSV.Size = New System.Drawing.Size(415, 21)
        Me.txtRutaCSV.TabIndex = 2
        '
        'btnRutaFacturaE
        '
        Me.btnRutaFacturaE.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRutaFacturaE.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnRutaFacturaE.Location = New System.Drawing.Point(526, 28)
        Me.btnRutaFacturaE.Name = "btnRutaFacturaE"
        Me.btnRutaFacturaE.Size = New System.Drawing.Size(33, 20)
        Me.btnRutaFacturaE.TabIndex = 0
        Me.btnRutaFacturaE.Text = "..."
        Me.btnRutaFacturaE.UseVisualStyleBackColor = True
        '
        'txtRutaFacturae
        '
        Me.txtRutaFacturae.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRutaFacturae.Location = New System.Drawing.Point(105, 29)
        Me.txtRutaFacturae.Name = "txtRutaFacturae"
        Me.txtRutaFacturae.ReadOnly = True
        Me.txtRutaFacturae.Size = New System.Drawing.Size(415, 21)
        Me.txtRutaFacturae.TabIndex = 0
        '
        'chkFormatoCSV
        '
        Me.chkFormatoCSV.AutoSize = True
        Me.chkFormatoCSV.BackColor = System.Drawing.Color.Transparent
        Me.chkFormatoCSV.Location = New System.Drawing.Point(13, 59)
        Me.chkFormatoCSV.Name = "chkFormatoCSV"
        Me.chkFormatoCSV.Size = New System.Drawing.Size(51, 17)
        Me.chkFormatoCSV.TabIndex = 3
        Me.chkFormatoCSV.Text = "CSV"
        Me.chkFormatoCSV.UseVisualStyleBackColor = False
        '
        'chkFormatoFacturaE
        '
        Me.chkFormatoFacturaE.AutoSize = True
        Me.chkFormatoFacturaE.BackColor = System.Drawing.Color.Transparent
        Me.chkFormatoFacturaE.Location = New System.Drawing.Point(13, 31)
        Me.chkFormatoFacturaE.Name = "chkFormatoFacturaE"
        Me.chkFormatoFacturaE.Size = New System.Drawing.Size(74, 17)
        Me.chkFormatoFacturaE.TabIndex = 2
        Me.chkFormatoFacturaE.Text = "FacturaE"
        Me.chkFormatoFacturaE.UseVisualStyleBackColor = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.chkGestionPeriodosCerrados)
        Me.GroupBox3.Controls.Add(Me.CmdSelCarpetaSinProcesar)
        Me.GroupBox3.Controls.Add(Me.txtCarpetaNoProcesadas)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.btnCombinarbaseDeDatos)
        Me.GroupBox3.Controls.Add(Me.btnCambiarCarpeta)
        Me.GroupBox3.Controls.Add(Me.txtCarpetaBase)
        Me.GroupBox3.Controls.Add(Me.lbCarpetaBase)
        Me.GroupBox3.Location = New System.Drawing.Point(16, 6)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(564, 176)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Base de Datos DigiFactIn"
        '
        'chkGestionPeriodosCerrados
        '
        Me.chkGestionPeriodosCerrados.AutoCheck = False
        Me.chkGestionPeriodosCerrados.AutoSize = True
        Me.chkGestionPeriodosCerrados.Location = New System.Drawing.Point(9, 151)
        Me.chkGestionPeriodosCerrados.Name = "chkGestionPeriodosCerrados"
        Me.chkGestionPeriodosCerrados.Size = New System.Drawing.Size(297, 17)
        Me.chkGestionPeriodosCerrados.TabIndex = 14
        Me.chkGestionPeriodosCerrados.Text = "Gestión de importación de periodos impositivos"
        Me.chkGestionPeriodosCerrados.UseVisualStyleBackColor = True
        '
        'btnCombinarbaseDeDatos
        '
        Me.btnCombinarbaseDeDatos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCombinarbaseDeDatos.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnCombinarbaseDeDatos.Location = New System.Drawing.Point(6, 88)
        Me.btnCombinarbaseDeDatos.Name = "btnCombinarbaseDeDatos"
        Me.btnCombinarbaseDeDatos.Size = New System.Drawing.Size(548, 25)
        Me.btnCombinarbaseDeDatos.TabIndex = 2
        Me.btnCombinarbaseDeDatos.Text = "Combinar Base de Datos DigiFactIn"
        Me.btnCombinarbaseDeDatos.UseVisualStyleBackColor = True
        '
        'btnCambiarCarpeta
        '
        Me.btnCambiarCarpeta.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCambiarCarpeta.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnCambiarCarpeta.Location = New System.Drawing.Point(6, 57)
        Me.btnCambiarCarpeta.Name = "btnCambiarCarpeta"
        Me.btnCambiarCarpeta.Size = New System.Drawing.Size(548, 25)
        Me.btnCambiarCarpeta.TabIndex = 1
        Me.btnCambiarCarpeta.Text = "Cambiar Carpeta Base de Datos DigiFactIn"
        Me.btnCambiarCarpeta.UseVisualStyleBackColor = True
        '
        'txtCarpetaBase
        '
        Me.txtCarpetaBase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCarpetaBase.Location = New System.Drawing.Point(6, 30)
        Me.txtCarpetaBase.Name = "txtCarpetaBase"
        Me.txtCarpetaBase.Size = New System.Drawing.Size(548, 21)
        Me.txtCarpetaBase.TabIndex = 0
        '
        'lbCarpetaBase
        '
        Me.lbCarpetaBase.AutoSize = True
        Me.lbCarpetaBase.Location = New System.Drawing.Point(6, 17)
        Me.lbCarpetaBase.Name = "lbCarpetaBase"
        Me.lbCarpetaBase.Size = New System.Drawing.Size(85, 13)
        Me.lbCarpetaBase.TabIndex = 1
        Me.lbCarpetaBase.Text = "Carpeta Base"
        '
        'tpCertificacion
        '
        Me.tpCertificacion.Controls.Add(Me.GroupBox5)
        Me.tpCertificacion.Controls.Add(Me.GroupBox1)
        Me.tpCertificacion.Controls.Add(Me.GroupBox2)
        Me.tpCertificacion.Controls.Add(Me.grpDigitalizacionCertificada)
        Me.tpCertificacion.Location = New System.Drawing.Point(4, 22)
        Me.tpCertificacion.Name = "tpCertificacion"
        Me.tpCertificacion.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCertificacion.Size = New System.Drawing.Size(594, 802)
        Me.tpCertificacion.TabIndex = 5
        Me.tpCertificacion.Text = "Certificación"
        Me.tpCertificacion.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox5.Controls.Add(Me.bMetadatosENI)
        Me.GroupBox5.Controls.Add(Me.cbMetadatosENI)
        Me.GroupBox5.Controls.Add(Me.Label2)
        Me.GroupBox5.Controls.Add(Me.shaComboBox)
        Me.GroupBox5.Controls.Add(Me.chkConvertirPDF_A_PDFA)
        Me.GroupBox5.Controls.Add(Me.btnEncriptacion)
        Me.GroupBox5.Controls.Add(Me.chkEncriptacion)
        Me.GroupBox5.Controls.Add(Me.btnAbrirMetadatos)
        Me.GroupBox5.Controls.Add(Me.chkMetadatosArchivo)
        Me.GroupBox5.Location = New System.Drawing.Point(6, 323)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(443, 175)
        Me.GroupBox5.TabIndex = 11
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "PDF"
        '
        'bMetadatosENI
        '
        Me.bMetadatosENI.Location = New System.Drawing.Point(172, 82)
        Me.bMetadatosENI.Name = "bMetadatosENI"
        Me.bMetadatosENI.Size = New System.Drawing.Size(192, 23)
        Me.bMetadatosENI.TabIndex = 41
        Me.bMetadatosENI.Text = "Configuración ..."
        Me.bMetadatosENI.UseVisualStyleBackColor = True
        '
        'cbMetadatosENI
        '
        Me.cbMetadatosENI.AutoSize = True
        Me.cbMetadatosENI.Location = New System.Drawing.Point(8, 88)
        Me.cbMetadatosENI.Name = "cbMetadatosENI"
        Me.cbMetadatosENI.Size = New System.Drawing.Size(149, 17)
        Me.cbMetadatosENI.TabIndex = 40
        Me.cbMetadatosENI.Text = "Añadir Metadatos ENI"
        Me.cbMetadatosENI.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(134, 13)
        Me.Label2.TabIndex = 39
        Me.Label2.Text = "SHA (Algoritmo firma)"
        '
        'shaComboBox
        '
        Me.shaComboBox.FormattingEnabled = True
        Me.shaComboBox.Items.AddRange(New Object() {"1", "256", "512"})
        Me.shaComboBox.Location = New System.Drawing.Point(146, 20)
        Me.shaComboBox.Name = "shaComboBox"
        Me.shaComboBox.Size = New System.Drawing.Size(66, 21)
        Me.shaComboBox.TabIndex = 38
        '
        'chkConvertirPDF_A_PDFA
        '
        Me.chkConvertirPDF_A_PDFA.AutoSize = True
        Me.chkConvertirPDF_A_PDFA.Location = New System.Drawing.Point(8, 142)
        Me.chkConvertirPDF_A_PDFA.Name = "chkConvertirPDF_A_PDFA"
        Me.chkConvertirPDF_A_PDFA.Size = New System.Drawing.Size(156, 17)
        Me.chkConvertirPDF_A_PDFA.TabIndex = 37
        Me.chkConvertirPDF_A_PDFA.Text = "&Convertir PDF a PDF/A"
        Me.chkConvertirPDF_A_PDFA.UseVisualStyleBackColor = True
        '
        'btnEncriptacion
        '
        Me.btnEncriptacion.Location = New System.Drawing.Point(172, 111)
        Me.btnEncriptacion.Name = "btnEncriptacion"
        Me.btnEncriptacion.Size = New System.Drawing.Size(192, 23)
        Me.btnEncriptacion.TabIndex = 11
        Me.btnEncriptacion.Text = "Configuración ..."
        Me.btnEncriptacion.UseVisualStyleBackColor = True
        Me.btnEncriptacion.Visible = False
        '
        'chkEncriptacion
        '
        Me.chkEncriptacion.AutoSize = True
        Me.chkEncriptacion.Location = New System.Drawing.Point(8, 117)
        Me.chkEncriptacion.Name = "chkEncriptacion"
        Me.chkEncriptacion.Size = New System.Drawing.Size(85, 17)
        Me.chkEncriptacion.TabIndex = 10
        Me.chkEncriptacion.Text = "&Cifrar PDF"
        Me.chkEncriptacion.UseVisualStyleBackColor = True
        Me.chkEncriptacion.Visible = False
        '
        'btnAbrirMetadatos
        '
        Me.btnAbrirMetadatos.Location = New System.Drawing.Point(172, 55)
        Me.btnAbrirMetadatos.Name = "btnAbrirMetadatos"
        Me.btnAbrirMetadatos.Size = New System.Drawing.Size(192, 23)
        Me.btnAbrirMetadatos.TabIndex = 13
        Me.btnAbrirMetadatos.Text = "Configuración ..."
        Me.btnAbrirMetadatos.UseVisualStyleBackColor = True
        '
        'chkMetadatosArchivo
        '
        Me.chkMetadatosArchivo.AutoSize = True
        Me.chkMetadatosArchivo.Location = New System.Drawing.Point(7, 59)
        Me.chkMetadatosArchivo.Name = "chkMetadatosArchivo"
        Me.chkMetadatosArchivo.Size = New System.Drawing.Size(125, 17)
        Me.chkMetadatosArchivo.TabIndex = 12
        Me.chkMetadatosArchivo.Text = "&Añadir Metadatos"
        Me.chkMetadatosArchivo.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.hacerFirmaVisibleCheckBox)
        Me.GroupBox1.Controls.Add(Me.abrirOpcionesFirmaVisibleButton)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 254)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(443, 63)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Firma visible"
        '
        'hacerFirmaVisibleCheckBox
        '
        Me.hacerFirmaVisibleCheckBox.AutoSize = True
        Me.hacerFirmaVisibleCheckBox.Location = New System.Drawing.Point(5, 24)
        Me.hacerFirmaVisibleCheckBox.Name = "hacerFirmaVisibleCheckBox"
        Me.hacerFirmaVisibleCheckBox.Size = New System.Drawing.Size(133, 17)
        Me.hacerFirmaVisibleCheckBox.TabIndex = 4
        Me.hacerFirmaVisibleCheckBox.Text = "Hacer firma visible"
        Me.hacerFirmaVisibleCheckBox.UseVisualStyleBackColor = True
        '
        'abrirOpcionesFirmaVisibleButton
        '
        Me.abrirOpcionesFirmaVisibleButton.Location = New System.Drawing.Point(144, 20)
        Me.abrirOpcionesFirmaVisibleButton.Name = "abrirOpcionesFirmaVisibleButton"
        Me.abrirOpcionesFirmaVisibleButton.Size = New System.Drawing.Size(126, 23)
        Me.abrirOpcionesFirmaVisibleButton.TabIndex = 5
        Me.abrirOpcionesFirmaVisibleButton.Text = "Configuración..."
        Me.abrirOpcionesFirmaVisibleButton.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.btnConfSelladoTiempo)
        Me.GroupBox2.Controls.Add(Me.rdBTimeStamping)
        Me.GroupBox2.Controls.Add(Me.rdBSincronizacionROA)
        Me.GroupBox2.Controls.Add(Me.rdBHoraSistema)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 127)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(443, 121)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Sellado de Tiempo"
        '
        'btnConfSelladoTiempo
        '
        Me.btnConfSelladoTiempo.Enabled = False
        Me.btnConfSelladoTiempo.Location = New System.Drawing.Point(228, 64)
        Me.btnConfSelladoTiempo.Name = "btnConfSelladoTiempo"
        Me.btnConfSelladoTiempo.Size = New System.Drawing.Size(136, 24)
        Me.btnConfSelladoTiempo.TabIndex = 3
        Me.btnConfSelladoTiempo.Text = "Configuración..."
        Me.btnConfSelladoTiempo.UseVisualStyleBackColor = True
        '
        'rdBTimeStamping
        '
        Me.rdBTimeStamping.AutoSize = True
        Me.rdBTimeStamping.Location = New System.Drawing.Point(13, 68)
        Me.rdBTimeStamping.Name = "rdBTimeStamping"
        Me.rdBTimeStamping.Size = New System.Drawing.Size(199, 17)
        Me.rdBTimeStamping.TabIndex = 2
        Me.rdBTimeStamping.TabStop = True
        Me.rdBTimeStamping.Text = "Servicio de Sellado de Tiempo"
        Me.rdBTimeStamping.UseVisualStyleBackColor = True
        '
        'rdBSincronizacionROA
        '
        Me.rdBSincronizacionROA.AutoSize = True
        Me.rdBSincronizacionROA.Location = New System.Drawing.Point(13, 43)
        Me.rdBSincronizacionROA.Name = "rdBSincronizacionROA"
        Me.rdBSincronizacionROA.Size = New System.Drawing.Size(319, 17)
        Me.rdBSincronizacionROA.TabIndex = 1
        Me.rdBSincronizacionROA.TabStop = True
        Me.rdBSincronizacionROA.Text = "Sincronización con Real Observatorio de la Armada"
        Me.rdBSincronizacionROA.UseVisualStyleBackColor = True
        '
        'rdBHoraSistema
        '
        Me.rdBHoraSistema.AutoSize = True
        Me.rdBHoraSistema.Location = New System.Drawing.Point(13, 20)
        Me.rdBHoraSistema.Name = "rdBHoraSistema"
        Me.rdBHoraSistema.Size = New System.Drawing.Size(195, 17)
        Me.rdBHoraSistema.TabIndex = 0
        Me.rdBHoraSistema.TabStop = True
        Me.rdBHoraSistema.Text = "Hora del Sistema de Windows"
        Me.rdBHoraSistema.UseVisualStyleBackColor = True
        '
        'grpDigitalizacionCertificada
        '
        Me.grpDigitalizacionCertificada.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpDigitalizacionCertificada.Controls.Add(Me.chkSeleccionarCertificadoAlEscanear)
        Me.grpDigitalizacionCertificada.Controls.Add(Me.btnSelecCert)
        Me.grpDigitalizacionCertificada.Controls.Add(Me.btnExportCert)
        Me.grpDigitalizacionCertificada.Controls.Add(Me.btnBuscarCertificado)
        Me.grpDigitalizacionCertificada.Controls.Add(Me.txtCertificado)
        Me.grpDigitalizacionCertificada.Location = New System.Drawing.Point(6, 6)
        Me.grpDigitalizacionCertificada.Name = "grpDigitalizacionCertificada"
        Me.grpDigitalizacionCertificada.Size = New System.Drawing.Size(443, 119)
        Me.grpDigitalizacionCertificada.TabIndex = 3
        Me.grpDigitalizacionCertificada.TabStop = False
        Me.grpDigitalizacionCertificada.Text = "Digitalización Certificada"
        '
        'chkSeleccionarCertificadoAlEscanear
        '
        Me.chkSeleccionarCertificadoAlEscanear.AutoSize = True
        Me.chkSeleccionarCertificadoAlEscanear.BackColor = System.Drawing.Color.Transparent
        Me.chkSeleccionarCertificadoAlEscanear.Location = New System.Drawing.Point(13, 82)
        Me.chkSeleccionarCertificadoAlEscanear.Name = "chkSeleccionarCertificadoAlEscanear"
        Me.chkSeleccionarCertificadoAlEscanear.Size = New System.Drawing.Size(225, 17)
        Me.chkSeleccionarCertificadoAlEscanear.TabIndex = 3
        Me.chkSeleccionarCertificadoAlEscanear.Text = "Seleccionar certificado al escanear"
        Me.chkSeleccionarCertificadoAlEscanear.UseVisualStyleBackColor = False
        '
        'btnSelecCert
        '
        Me.btnSelecCert.Location = New System.Drawing.Point(226, 47)
        Me.btnSelecCert.Name = "btnSelecCert"
        Me.btnSelecCert.Size = New System.Drawing.Size(194, 24)
        Me.btnSelecCert.TabIndex = 2
        Me.btnSelecCert.Text = "Seleccionar Certificado"
        Me.btnSelecCert.UseVisualStyleBackColor = True
        '
        'btnExportCert
        '
        Me.btnExportCert.Location = New System.Drawing.Point(26, 47)
        Me.btnExportCert.Name = "btnExportCert"
        Me.btnExportCert.Size = New System.Drawing.Size(194, 24)
        Me.btnExportCert.TabIndex = 1
        Me.btnExportCert.Text = "Exportar  certificado"
        Me.btnExportCert.UseVisualStyleBackColor = True
        '
        'btnBuscarCertificado
        '
        Me.btnBuscarCertificado.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBuscarCertificado.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnBuscarCertificado.Location = New System.Drawing.Point(405, 21)
        Me.btnBuscarCertificado.Name = "btnBuscarCertificado"
        Me.btnBuscarCertificado.Size = New System.Drawing.Size(32, 20)
        Me.btnBuscarCertificado.TabIndex = 0
        Me.btnBuscarCertificado.Text = "..."
        Me.btnBuscarCertificado.UseVisualStyleBackColor = True
        '
        'txtCertificado
        '
        Me.txtCertificado.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCertificado.Location = New System.Drawing.Point(28, 20)
        Me.txtCertificado.Name = "txtCertificado"
        Me.txtCertificado.ReadOnly = True
        Me.txtCertificado.Size = New System.Drawing.Size(371, 21)
        Me.txtCertificado.TabIndex = 0
        '
        'btnDesplazamiento
        '
        Me.btnDesplazamiento.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDesplazamiento.Cursor = System.Windows.Forms.Cursors.VSplit
        Me.btnDesplazamiento.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDesplazamiento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.btnDesplazamiento.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnDesplazamiento.Location = New System.Drawing.Point(163, 2)
        Me.btnDesplazamiento.Margin = New System.Windows.Forms.Padding(0)
        Me.btnDesplazamiento.Name = "btnDesplazamiento"
        Me.btnDesplazamiento.Size = New System.Drawing.Size(5, 702)
        Me.btnDesplazamiento.TabIndex = 107
        Me.btnDesplazamiento.UseVisualStyleBackColor = True
        '
        'pnDisplay
        '
        Me.pnDisplay.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnDisplay.Controls.Add(Me.TbControl)
        Me.pnDisplay.Controls.Add(Me.GroupBox4)
        Me.pnDisplay.Location = New System.Drawing.Point(163, 2)
        Me.pnDisplay.Name = "pnDisplay"
        Me.pnDisplay.Size = New System.Drawing.Size(603, 685)
        Me.pnDisplay.TabIndex = 109
        '
        'rtBInfo
        '
        Me.rtBInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtBInfo.BackColor = System.Drawing.SystemColors.Info
        Me.rtBInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtBInfo.Location = New System.Drawing.Point(3, 2)
        Me.rtBInfo.Name = "rtBInfo"
        Me.rtBInfo.ReadOnly = True
        Me.rtBInfo.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtBInfo.ShowSelectionMargin = True
        Me.rtBInfo.Size = New System.Drawing.Size(154, 685)
        Me.rtBInfo.TabIndex = 23
        Me.rtBInfo.Text = ""
        '
        'PrintDialog1
        '
        Me.PrintDialog1.UseEXDialog = True
        '
        'FrmOpciones
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(766, 726)
        Me.Controls.Add(Me.rtBInfo)
        Me.Controls.Add(Me.pnDisplay)
        Me.Controls.Add(Me.btnDesplazamiento)
        Me.Controls.Add(Me.PctAyuda)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.btnGuardarCambios)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(640, 479)
        Me.Name = "FrmOpciones"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DigiFactIn  Opciones"
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpEscaner.ResumeLayout(False)
        Me.tpEscaner.PerformLayout()
        Me.grpEscaner.ResumeLayout(False)
        Me.grpEscaner.PerformLayout()
        Me.grpAdf.ResumeLayout(False)
        Me.grpAdf.PerformLayout()
        CType(Me.numDApartirDe, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.tpOpAvanzadas.ResumeLayout(False)
        Me.gpModalidad.ResumeLayout(False)
        Me.gpModalidad.PerformLayout()
        Me.gpActualizacionAutmatica.ResumeLayout(False)
        Me.gpActualizacionAutmatica.PerformLayout()
        CType(Me.ndUltimaComprobacion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gpEventos.ResumeLayout(False)
        Me.gpEventos.PerformLayout()
        CType(Me.numdNivelRegistro, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tPOpGenerales.ResumeLayout(False)
        Me.tPOpGenerales.PerformLayout()
        Me.grpBDatosEmpresa.ResumeLayout(False)
        Me.grpBDatosEmpresa.PerformLayout()
        Me.grpVarios.ResumeLayout(False)
        Me.grpVarios.PerformLayout()
        Me.pDocDigitizer.ResumeLayout(False)
        Me.pDocDigitizer.PerformLayout()
        Me.grpImpuestos.ResumeLayout(False)
        Me.grpImpuestos.PerformLayout()
        Me.PanelFormRecognizer.ResumeLayout(False)
        Me.PanelFormRecognizer.PerformLayout()
        Me.pKeyCV.ResumeLayout(False)
        Me.pKeyCV.PerformLayout()
        Me.TbControl.ResumeLayout(False)
        Me.tpArchivos.ResumeLayout(False)
        Me.grpArchivosConfiguracion.ResumeLayout(False)
        Me.grpArchivosConfiguracion.PerformLayout()
        Me.gpCarpetaConfiguracion.ResumeLayout(False)
        Me.gpCarpetaConfiguracion.PerformLayout()
        Me.tpActualizaciones.ResumeLayout(False)
        Me.gbBSQLITE.ResumeLayout(False)
        Me.gbBSQLITE.PerformLayout()
        Me.grpExportarDatos.ResumeLayout(False)
        Me.grpExportarDatos.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.tpCertificacion.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.grpDigitalizacionCertificada.ResumeLayout(False)
        Me.grpDigitalizacionCertificada.PerformLayout()
        Me.pnDisplay.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
