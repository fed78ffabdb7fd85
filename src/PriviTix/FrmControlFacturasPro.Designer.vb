Partial Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmControlFacturasPro))
        Me.cmbTipoDocumento = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbProveedor = New System.Windows.Forms.Label()
        Me.cmbProveedor = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbPlantillas = New System.Windows.Forms.ComboBox()
        Me.btnOCR = New System.Windows.Forms.Button()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.bordeInfo = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.BarraEstado = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsstalbImgOCR = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsstabpOCR = New System.Windows.Forms.ToolStripProgressBar()
        Me.statusEtiqueta = New System.Windows.Forms.ToolStripStatusLabel()
        Me.btnEdProveedor = New System.Windows.Forms.Button()
        Me.btnEdTipoDoc = New System.Windows.Forms.Button()
        Me.btnEdPlantillas = New System.Windows.Forms.Button()
        Me.btnFinalizarLote = New System.Windows.Forms.Button()
        Me.btnEliminarDoc = New System.Windows.Forms.Button()
        Me.btnSaltarDoc = New System.Windows.Forms.Button()
        Me.btnEdCuentas = New System.Windows.Forms.Button()
        Me.cmbCuentasExplotacion = New System.Windows.Forms.ComboBox()
        Me.lbCuentaExplotacion = New System.Windows.Forms.Label()
        Me.pnDisplay = New System.Windows.Forms.Panel()
        Me.cntrlEdImg = New CntrlEditImaging()
        Me.btnDesplazamiento1 = New System.Windows.Forms.Button()
        Me.cnMenuProveedor = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmnAutodetectarProveedores = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutoDetectarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CorregirSeguirBuscandoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnMostrarPorNIF = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnDesplazamiento = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnProcesarDir = New System.Windows.Forms.Button()
        Me.btnProcesarDoc = New System.Windows.Forms.Button()
        Me.btnAdquirir = New System.Windows.Forms.Button()
        Me.btnDocDigitizer = New System.Windows.Forms.Button()
        Me.rtBInfo = New System.Windows.Forms.RichTextBox()
        Me.pctAyuda = New System.Windows.Forms.PictureBox()
        Me.cnMenuAdquirir = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmnImportarPDF = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnImportarPDFsCarpeta = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnNumeroPagina = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnUtilizarPaginaSeparadora = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnDriverTwain = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnUtilizarCodigoBarras = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnDerecha = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnConfAdq = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnMasEliminar = New System.Windows.Forms.Button()
        Me.numFacturaActual = New System.Windows.Forms.TextBox()
        Me.lbNumDocs = New System.Windows.Forms.Label()
        Me.numFacturaTotal = New System.Windows.Forms.TextBox()
        Me.cmbCuentasExplotacionNIF = New System.Windows.Forms.ComboBox()
        Me.cmbProveedorNIF = New System.Windows.Forms.ComboBox()
        Me.btnMasRegistrar = New System.Windows.Forms.Button()
        Me.btnMasProv = New System.Windows.Forms.Button()
        Me.btnDocSiguiente = New System.Windows.Forms.Button()
        Me.btnDocAnterior = New System.Windows.Forms.Button()
        Me.pnZonas = New System.Windows.Forms.Panel()
        Me.btnRegistrar = New System.Windows.Forms.Button()
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.rctPnZonas = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.cnMenuEliminar = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmnEliminarDocumentos = New System.Windows.Forms.ToolStripMenuItem()
        Me.cnMenuRegistrar = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmnEnviarAlRegistrar = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnEnviarAlRegistrarUltimaFactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnNoEnviar = New System.Windows.Forms.ToolStripMenuItem()
        Me.BarraEstado.SuspendLayout()
        Me.pnDisplay.SuspendLayout()
        Me.cnMenuProveedor.SuspendLayout()
        CType(Me.pctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cnMenuAdquirir.SuspendLayout()
        Me.pnDerecha.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnZonas.SuspendLayout()
        Me.cnMenuEliminar.SuspendLayout()
        Me.cnMenuRegistrar.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmbTipoDocumento
        '
        resources.ApplyResources(Me.cmbTipoDocumento, "cmbTipoDocumento")
        Me.cmbTipoDocumento.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbTipoDocumento.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbTipoDocumento.BackColor = System.Drawing.SystemColors.Window
        Me.cmbTipoDocumento.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbTipoDocumento.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbTipoDocumento.Name = "cmbTipoDocumento"
        Me.cmbTipoDocumento.Sorted = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Name = "Label1"
        '
        'lbProveedor
        '
        resources.ApplyResources(Me.lbProveedor, "lbProveedor")
        Me.lbProveedor.BackColor = System.Drawing.Color.Transparent
        Me.lbProveedor.Name = "lbProveedor"
        '
        'cmbProveedor
        '
        resources.ApplyResources(Me.cmbProveedor, "cmbProveedor")
        Me.cmbProveedor.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbProveedor.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbProveedor.BackColor = System.Drawing.SystemColors.Window
        Me.cmbProveedor.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbProveedor.DropDownHeight = 550
        Me.cmbProveedor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbProveedor.Name = "cmbProveedor"
        Me.cmbProveedor.Sorted = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Name = "Label3"
        '
        'cmbPlantillas
        '
        resources.ApplyResources(Me.cmbPlantillas, "cmbPlantillas")
        Me.cmbPlantillas.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPlantillas.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPlantillas.BackColor = System.Drawing.SystemColors.Window
        Me.cmbPlantillas.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbPlantillas.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbPlantillas.Name = "cmbPlantillas"
        '
        'btnOCR
        '
        resources.ApplyResources(Me.btnOCR, "btnOCR")
        Me.btnOCR.Name = "btnOCR"
        Me.btnOCR.UseVisualStyleBackColor = True
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeInfo})
        Me.ShapeContainer1.TabStop = False
        '
        'bordeInfo
        '
        resources.ApplyResources(Me.bordeInfo, "bordeInfo")
        Me.bordeInfo.Name = "RectangleShape3"
        '
        'BarraEstado
        '
        Me.BarraEstado.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.tsstalbImgOCR, Me.tsstabpOCR})
        resources.ApplyResources(Me.BarraEstado, "BarraEstado")
        Me.BarraEstado.Name = "BarraEstado"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        resources.ApplyResources(Me.ToolStripStatusLabel1, "ToolStripStatusLabel1")
        '
        'tsstalbImgOCR
        '
        Me.tsstalbImgOCR.BackColor = System.Drawing.Color.Transparent
        Me.tsstalbImgOCR.BorderStyle = System.Windows.Forms.Border3DStyle.Adjust
        Me.tsstalbImgOCR.Name = "tsstalbImgOCR"
        resources.ApplyResources(Me.tsstalbImgOCR, "tsstalbImgOCR")
        Me.tsstalbImgOCR.Spring = True
        Me.tsstalbImgOCR.TextDirection = System.Windows.Forms.ToolStripTextDirection.Horizontal
        '
        'tsstabpOCR
        '
        Me.tsstabpOCR.Name = "tsstabpOCR"
        resources.ApplyResources(Me.tsstabpOCR, "tsstabpOCR")
        Me.tsstabpOCR.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'statusEtiqueta
        '
        Me.statusEtiqueta.BackColor = System.Drawing.Color.Transparent
        Me.statusEtiqueta.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.statusEtiqueta.Name = "statusEtiqueta"
        resources.ApplyResources(Me.statusEtiqueta, "statusEtiqueta")
        '
        'btnEdProveedor
        '
        resources.ApplyResources(Me.btnEdProveedor, "btnEdProveedor")
        Me.btnEdProveedor.Name = "btnEdProveedor"
        Me.btnEdProveedor.UseVisualStyleBackColor = True
        '
        'btnEdTipoDoc
        '
        resources.ApplyResources(Me.btnEdTipoDoc, "btnEdTipoDoc")
        Me.btnEdTipoDoc.Name = "btnEdTipoDoc"
        Me.btnEdTipoDoc.UseVisualStyleBackColor = True
        '
        'btnEdPlantillas
        '
        resources.ApplyResources(Me.btnEdPlantillas, "btnEdPlantillas")
        Me.btnEdPlantillas.Name = "btnEdPlantillas"
        Me.btnEdPlantillas.UseVisualStyleBackColor = True
        '
        'btnFinalizarLote
        '
        resources.ApplyResources(Me.btnFinalizarLote, "btnFinalizarLote")
        Me.btnFinalizarLote.Name = "btnFinalizarLote"
        Me.btnFinalizarLote.UseVisualStyleBackColor = True
        '
        'btnEliminarDoc
        '
        resources.ApplyResources(Me.btnEliminarDoc, "btnEliminarDoc")
        Me.btnEliminarDoc.Name = "btnEliminarDoc"
        Me.btnEliminarDoc.UseVisualStyleBackColor = True
        '
        'btnSaltarDoc
        '
        resources.ApplyResources(Me.btnSaltarDoc, "btnSaltarDoc")
        Me.btnSaltarDoc.Name = "btnSaltarDoc"
        Me.btnSaltarDoc.UseVisualStyleBackColor = True
        '
        'btnEdCuentas
        '
        resources.ApplyResources(Me.btnEdCuentas, "btnEdCuentas")
        Me.btnEdCuentas.Name = "btnEdCuentas"
        Me.btnEdCuentas.UseVisualStyleBackColor = True
        '
        'cmbCuentasExplotacion
        '
        resources.ApplyResources(Me.cmbCuentasExplotacion, "cmbCuentasExplotacion")
        Me.cmbCuentasExplotacion.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbCuentasExplotacion.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbCuentasExplotacion.BackColor = System.Drawing.SystemColors.Window
        Me.cmbCuentasExplotacion.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbCuentasExplotacion.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbCuentasExplotacion.Name = "cmbCuentasExplotacion"
        Me.cmbCuentasExplotacion.Sorted = True
        '
        'lbCuentaExplotacion
        '
        resources.ApplyResources(Me.lbCuentaExplotacion, "lbCuentaExplotacion")
        Me.lbCuentaExplotacion.BackColor = System.Drawing.Color.Transparent
        Me.lbCuentaExplotacion.Name = "lbCuentaExplotacion"
        '
        'pnDisplay
        '
        resources.ApplyResources(Me.pnDisplay, "pnDisplay")
        Me.pnDisplay.Controls.Add(Me.cntrlEdImg)
        Me.pnDisplay.Name = "pnDisplay"
        '
        'cntrlEdImg
        '
        Me.cntrlEdImg.AutomaticoCopiaTexto = False
        resources.ApplyResources(Me.cntrlEdImg, "cntrlEdImg")
        Me.cntrlEdImg.CurrentResultQueryJsonOcrCompleto = Nothing
        Me.cntrlEdImg.EsPlantillaMinima = False
        Me.cntrlEdImg.LZonasPlaV4Pagina = Nothing
        Me.cntrlEdImg.Name = "cntrlEdImg"
        Me.cntrlEdImg.PDFLeido = False
        Me.cntrlEdImg.ResultadoOCRCompleto = Nothing
        Me.cntrlEdImg.RutaPlantillaActual = Nothing
        Me.cntrlEdImg.TextoPDF = ""
        '
        'btnDesplazamiento1
        '
        resources.ApplyResources(Me.btnDesplazamiento1, "btnDesplazamiento1")
        Me.btnDesplazamiento1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnDesplazamiento1.Cursor = System.Windows.Forms.Cursors.VSplit
        Me.btnDesplazamiento1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.btnDesplazamiento1.Name = "btnDesplazamiento1"
        Me.btnDesplazamiento1.UseVisualStyleBackColor = False
        '
        'cnMenuProveedor
        '
        resources.ApplyResources(Me.cnMenuProveedor, "cnMenuProveedor")
        Me.cnMenuProveedor.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmnAutodetectarProveedores, Me.AutoDetectarToolStripMenuItem, Me.CorregirSeguirBuscandoToolStripMenuItem, Me.tsmnMostrarPorNIF})
        Me.cnMenuProveedor.Name = "cnMenuZona"
        Me.cnMenuProveedor.ShowCheckMargin = True
        Me.cnMenuProveedor.ShowImageMargin = False
        '
        'tsmnAutodetectarProveedores
        '
        Me.tsmnAutodetectarProveedores.CheckOnClick = True
        resources.ApplyResources(Me.tsmnAutodetectarProveedores, "tsmnAutodetectarProveedores")
        Me.tsmnAutodetectarProveedores.Name = "tsmnAutodetectarProveedores"
        '
        'AutoDetectarToolStripMenuItem
        '
        resources.ApplyResources(Me.AutoDetectarToolStripMenuItem, "AutoDetectarToolStripMenuItem")
        Me.AutoDetectarToolStripMenuItem.Name = "AutoDetectarToolStripMenuItem"
        '
        'CorregirSeguirBuscandoToolStripMenuItem
        '
        resources.ApplyResources(Me.CorregirSeguirBuscandoToolStripMenuItem, "CorregirSeguirBuscandoToolStripMenuItem")
        Me.CorregirSeguirBuscandoToolStripMenuItem.Name = "CorregirSeguirBuscandoToolStripMenuItem"
        '
        'tsmnMostrarPorNIF
        '
        Me.tsmnMostrarPorNIF.CheckOnClick = True
        resources.ApplyResources(Me.tsmnMostrarPorNIF, "tsmnMostrarPorNIF")
        Me.tsmnMostrarPorNIF.Name = "tsmnMostrarPorNIF"
        '
        'btnDesplazamiento
        '
        resources.ApplyResources(Me.btnDesplazamiento, "btnDesplazamiento")
        Me.btnDesplazamiento.Cursor = System.Windows.Forms.Cursors.VSplit
        Me.btnDesplazamiento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.btnDesplazamiento.Name = "btnDesplazamiento"
        Me.btnDesplazamiento.UseVisualStyleBackColor = True
        '
        'btnProcesarDir
        '
        resources.ApplyResources(Me.btnProcesarDir, "btnProcesarDir")
        Me.btnProcesarDir.Name = "btnProcesarDir"
        Me.ToolTip.SetToolTip(Me.btnProcesarDir, resources.GetString("btnProcesarDir.ToolTip"))
        Me.btnProcesarDir.UseVisualStyleBackColor = True
        '
        'btnProcesarDoc
        '
        resources.ApplyResources(Me.btnProcesarDoc, "btnProcesarDoc")
        Me.btnProcesarDoc.Name = "btnProcesarDoc"
        Me.ToolTip.SetToolTip(Me.btnProcesarDoc, resources.GetString("btnProcesarDoc.ToolTip"))
        Me.btnProcesarDoc.UseVisualStyleBackColor = True
        '
        'btnAdquirir
        '
        resources.ApplyResources(Me.btnAdquirir, "btnAdquirir")
        Me.btnAdquirir.Name = "btnAdquirir"
        Me.ToolTip.SetToolTip(Me.btnAdquirir, resources.GetString("btnAdquirir.ToolTip"))
        Me.btnAdquirir.UseVisualStyleBackColor = True
        '
        'btnDocDigitizer
        '
        resources.ApplyResources(Me.btnDocDigitizer, "btnDocDigitizer")
        Me.btnDocDigitizer.Image = My.Resources.Resources.view_style
        Me.btnDocDigitizer.Name = "btnDocDigitizer"
        Me.ToolTip.SetToolTip(Me.btnDocDigitizer, resources.GetString("btnDocDigitizer.ToolTip"))
        Me.btnDocDigitizer.UseVisualStyleBackColor = True
        '
        'rtBInfo
        '
        resources.ApplyResources(Me.rtBInfo, "rtBInfo")
        Me.rtBInfo.BackColor = System.Drawing.SystemColors.Info
        Me.rtBInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtBInfo.Name = "rtBInfo"
        Me.rtBInfo.ReadOnly = True
        Me.rtBInfo.ShowSelectionMargin = True
        '
        'pctAyuda
        '
        resources.ApplyResources(Me.pctAyuda, "pctAyuda")
        Me.pctAyuda.Name = "pctAyuda"
        Me.pctAyuda.TabStop = False
        '
        'cnMenuAdquirir
        '
        Me.cnMenuAdquirir.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmnImportarPDF, Me.tsmnImportarPDFsCarpeta, Me.tsmnNumeroPagina, Me.tsmnUtilizarPaginaSeparadora, Me.tsmnDriverTwain, Me.tsmnUtilizarCodigoBarras})
        Me.cnMenuAdquirir.Name = "cnMenuAdquirir"
        resources.ApplyResources(Me.cnMenuAdquirir, "cnMenuAdquirir")
        '
        'tsmnImportarPDF
        '
        Me.tsmnImportarPDF.Name = "tsmnImportarPDF"
        resources.ApplyResources(Me.tsmnImportarPDF, "tsmnImportarPDF")
        '
        'tsmnImportarPDFsCarpeta
        '
        Me.tsmnImportarPDFsCarpeta.Name = "tsmnImportarPDFsCarpeta"
        resources.ApplyResources(Me.tsmnImportarPDFsCarpeta, "tsmnImportarPDFsCarpeta")
        '
        'tsmnNumeroPagina
        '
        Me.tsmnNumeroPagina.CheckOnClick = True
        Me.tsmnNumeroPagina.Name = "tsmnNumeroPagina"
        resources.ApplyResources(Me.tsmnNumeroPagina, "tsmnNumeroPagina")
        '
        'tsmnUtilizarPaginaSeparadora
        '
        Me.tsmnUtilizarPaginaSeparadora.CheckOnClick = True
        Me.tsmnUtilizarPaginaSeparadora.Name = "tsmnUtilizarPaginaSeparadora"
        resources.ApplyResources(Me.tsmnUtilizarPaginaSeparadora, "tsmnUtilizarPaginaSeparadora")
        '
        'tsmnDriverTwain
        '
        Me.tsmnDriverTwain.CheckOnClick = True
        Me.tsmnDriverTwain.Name = "tsmnDriverTwain"
        resources.ApplyResources(Me.tsmnDriverTwain, "tsmnDriverTwain")
        '
        'tsmnUtilizarCodigoBarras
        '
        Me.tsmnUtilizarCodigoBarras.CheckOnClick = True
        Me.tsmnUtilizarCodigoBarras.Name = "tsmnUtilizarCodigoBarras"
        resources.ApplyResources(Me.tsmnUtilizarCodigoBarras, "tsmnUtilizarCodigoBarras")
        '
        'pnDerecha
        '
        resources.ApplyResources(Me.pnDerecha, "pnDerecha")
        Me.pnDerecha.Controls.Add(Me.Panel1)
        Me.pnDerecha.Controls.Add(Me.Panel2)
        Me.pnDerecha.Controls.Add(Me.numFacturaActual)
        Me.pnDerecha.Controls.Add(Me.lbNumDocs)
        Me.pnDerecha.Controls.Add(Me.numFacturaTotal)
        Me.pnDerecha.Controls.Add(Me.cmbCuentasExplotacionNIF)
        Me.pnDerecha.Controls.Add(Me.cmbProveedorNIF)
        Me.pnDerecha.Controls.Add(Me.btnMasRegistrar)
        Me.pnDerecha.Controls.Add(Me.btnMasProv)
        Me.pnDerecha.Controls.Add(Me.btnDocSiguiente)
        Me.pnDerecha.Controls.Add(Me.btnDocAnterior)
        Me.pnDerecha.Controls.Add(Me.pnZonas)
        Me.pnDerecha.Controls.Add(Me.btnRegistrar)
        Me.pnDerecha.Controls.Add(Me.pctAyuda)
        Me.pnDerecha.Controls.Add(Me.btnEdCuentas)
        Me.pnDerecha.Controls.Add(Me.cmbCuentasExplotacion)
        Me.pnDerecha.Controls.Add(Me.lbCuentaExplotacion)
        Me.pnDerecha.Controls.Add(Me.btnEdProveedor)
        Me.pnDerecha.Controls.Add(Me.btnEdTipoDoc)
        Me.pnDerecha.Controls.Add(Me.cmbPlantillas)
        Me.pnDerecha.Controls.Add(Me.cmbProveedor)
        Me.pnDerecha.Controls.Add(Me.cmbTipoDocumento)
        Me.pnDerecha.Controls.Add(Me.btnEdPlantillas)
        Me.pnDerecha.Controls.Add(Me.Label3)
        Me.pnDerecha.Controls.Add(Me.lbProveedor)
        Me.pnDerecha.Controls.Add(Me.Label1)
        Me.pnDerecha.Controls.Add(Me.ShapeContainer3)
        Me.pnDerecha.Name = "pnDerecha"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnAdquirir)
        Me.Panel1.Controls.Add(Me.btnConfAdq)
        Me.Panel1.Controls.Add(Me.btnProcesarDoc)
        Me.Panel1.Controls.Add(Me.btnProcesarDir)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'btnConfAdq
        '
        resources.ApplyResources(Me.btnConfAdq, "btnConfAdq")
        Me.btnConfAdq.Image = My.Resources.Resources.bullet_arrow_down
        Me.btnConfAdq.Name = "btnConfAdq"
        Me.btnConfAdq.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnOCR)
        Me.Panel2.Controls.Add(Me.btnSaltarDoc)
        Me.Panel2.Controls.Add(Me.btnEliminarDoc)
        Me.Panel2.Controls.Add(Me.btnMasEliminar)
        Me.Panel2.Controls.Add(Me.btnFinalizarLote)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'btnMasEliminar
        '
        resources.ApplyResources(Me.btnMasEliminar, "btnMasEliminar")
        Me.btnMasEliminar.Image = My.Resources.Resources.bullet_arrow_down
        Me.btnMasEliminar.Name = "btnMasEliminar"
        Me.btnMasEliminar.UseVisualStyleBackColor = True
        '
        'numFacturaActual
        '
        resources.ApplyResources(Me.numFacturaActual, "numFacturaActual")
        Me.numFacturaActual.Name = "numFacturaActual"
        '
        'lbNumDocs
        '
        resources.ApplyResources(Me.lbNumDocs, "lbNumDocs")
        Me.lbNumDocs.Name = "lbNumDocs"
        '
        'numFacturaTotal
        '
        resources.ApplyResources(Me.numFacturaTotal, "numFacturaTotal")
        Me.numFacturaTotal.Name = "numFacturaTotal"
        Me.numFacturaTotal.ReadOnly = True
        '
        'cmbCuentasExplotacionNIF
        '
        resources.ApplyResources(Me.cmbCuentasExplotacionNIF, "cmbCuentasExplotacionNIF")
        Me.cmbCuentasExplotacionNIF.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbCuentasExplotacionNIF.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbCuentasExplotacionNIF.BackColor = System.Drawing.SystemColors.Window
        Me.cmbCuentasExplotacionNIF.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbCuentasExplotacionNIF.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbCuentasExplotacionNIF.Name = "cmbCuentasExplotacionNIF"
        Me.cmbCuentasExplotacionNIF.Sorted = True
        '
        'cmbProveedorNIF
        '
        resources.ApplyResources(Me.cmbProveedorNIF, "cmbProveedorNIF")
        Me.cmbProveedorNIF.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbProveedorNIF.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbProveedorNIF.BackColor = System.Drawing.SystemColors.Window
        Me.cmbProveedorNIF.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbProveedorNIF.DropDownHeight = 550
        Me.cmbProveedorNIF.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbProveedorNIF.Name = "cmbProveedorNIF"
        Me.cmbProveedorNIF.Sorted = True
        '
        'btnMasRegistrar
        '
        resources.ApplyResources(Me.btnMasRegistrar, "btnMasRegistrar")
        Me.btnMasRegistrar.Image = My.Resources.Resources.bullet_arrow_down
        Me.btnMasRegistrar.Name = "btnMasRegistrar"
        Me.btnMasRegistrar.UseVisualStyleBackColor = True
        '
        'btnMasProv
        '
        resources.ApplyResources(Me.btnMasProv, "btnMasProv")
        Me.btnMasProv.Image = My.Resources.Resources.bullet_arrow_down
        Me.btnMasProv.Name = "btnMasProv"
        Me.btnMasProv.UseVisualStyleBackColor = True
        '
        'btnDocSiguiente
        '
        resources.ApplyResources(Me.btnDocSiguiente, "btnDocSiguiente")
        Me.btnDocSiguiente.Image = My.Resources.Resources.right
        Me.btnDocSiguiente.Name = "btnDocSiguiente"
        Me.btnDocSiguiente.UseVisualStyleBackColor = True
        '
        'btnDocAnterior
        '
        resources.ApplyResources(Me.btnDocAnterior, "btnDocAnterior")
        Me.btnDocAnterior.Image = My.Resources.Resources.left
        Me.btnDocAnterior.Name = "btnDocAnterior"
        Me.btnDocAnterior.UseVisualStyleBackColor = True
        '
        'pnZonas
        '
        resources.ApplyResources(Me.pnZonas, "pnZonas")
        Me.pnZonas.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnZonas.Controls.Add(Me.btnDocDigitizer)
        Me.pnZonas.Name = "pnZonas"
        '
        'btnRegistrar
        '
        resources.ApplyResources(Me.btnRegistrar, "btnRegistrar")
        Me.btnRegistrar.Name = "btnRegistrar"
        Me.btnRegistrar.UseVisualStyleBackColor = True
        '
        'ShapeContainer3
        '
        resources.ApplyResources(Me.ShapeContainer3, "ShapeContainer3")
        Me.ShapeContainer3.Name = "ShapeContainer3"
        Me.ShapeContainer3.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.rctPnZonas})
        Me.ShapeContainer3.TabStop = False
        '
        'rctPnZonas
        '
        resources.ApplyResources(Me.rctPnZonas, "rctPnZonas")
        Me.rctPnZonas.Name = "RectangleShape2"
        '
        'cnMenuEliminar
        '
        Me.cnMenuEliminar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmnEliminarDocumentos})
        Me.cnMenuEliminar.Name = "cnMenuEliminar"
        Me.cnMenuEliminar.ShowImageMargin = False
        resources.ApplyResources(Me.cnMenuEliminar, "cnMenuEliminar")
        '
        'tsmnEliminarDocumentos
        '
        Me.tsmnEliminarDocumentos.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsmnEliminarDocumentos.Name = "tsmnEliminarDocumentos"
        resources.ApplyResources(Me.tsmnEliminarDocumentos, "tsmnEliminarDocumentos")
        '
        'cnMenuRegistrar
        '
        resources.ApplyResources(Me.cnMenuRegistrar, "cnMenuRegistrar")
        Me.cnMenuRegistrar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmnEnviarAlRegistrar, Me.tsmnEnviarAlRegistrarUltimaFactura, Me.tsmnNoEnviar})
        Me.cnMenuRegistrar.Name = "cnMenuZona"
        Me.cnMenuRegistrar.ShowCheckMargin = True
        Me.cnMenuRegistrar.ShowImageMargin = False
        '
        'tsmnEnviarAlRegistrar
        '
        Me.tsmnEnviarAlRegistrar.CheckOnClick = True
        resources.ApplyResources(Me.tsmnEnviarAlRegistrar, "tsmnEnviarAlRegistrar")
        Me.tsmnEnviarAlRegistrar.Name = "tsmnEnviarAlRegistrar"
        '
        'tsmnEnviarAlRegistrarUltimaFactura
        '
        Me.tsmnEnviarAlRegistrarUltimaFactura.CheckOnClick = True
        resources.ApplyResources(Me.tsmnEnviarAlRegistrarUltimaFactura, "tsmnEnviarAlRegistrarUltimaFactura")
        Me.tsmnEnviarAlRegistrarUltimaFactura.Name = "tsmnEnviarAlRegistrarUltimaFactura"
        '
        'tsmnNoEnviar
        '
        Me.tsmnNoEnviar.CheckOnClick = True
        resources.ApplyResources(Me.tsmnNoEnviar, "tsmnNoEnviar")
        Me.tsmnNoEnviar.Name = "tsmnNoEnviar"
        '
        'FrmControlFacturasPro
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.Controls.Add(Me.btnDesplazamiento1)
        Me.Controls.Add(Me.rtBInfo)
        Me.Controls.Add(Me.pnDisplay)
        Me.Controls.Add(Me.BarraEstado)
        Me.Controls.Add(Me.btnDesplazamiento)
        Me.Controls.Add(Me.pnDerecha)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.HelpButton = True
        Me.Name = "FrmControlFacturasPro"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.BarraEstado.ResumeLayout(False)
        Me.BarraEstado.PerformLayout()
        Me.pnDisplay.ResumeLayout(False)
        Me.pnDisplay.PerformLayout()
        Me.cnMenuProveedor.ResumeLayout(False)
        CType(Me.pctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cnMenuAdquirir.ResumeLayout(False)
        Me.pnDerecha.ResumeLayout(False)
        Me.pnDerecha.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.pnZonas.ResumeLayout(False)
        Me.pnZonas.PerformLayout()
        Me.cnMenuEliminar.ResumeLayout(False)
        Me.cnMenuRegistrar.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
