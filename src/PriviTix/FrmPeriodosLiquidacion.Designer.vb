<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPeriodosLiquidacion
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                DisposeShapeContainer(ShapeContainer1)
            End If

            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' disponer los elementos gráficos de un contenedor de formas
    ''' </summary>
    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer)
        If AShapeContainer IsNot Nothing Then
            If AShapeContainer.Shapes IsNot Nothing Then
                Dim LShapes As New List(Of Microsoft.VisualBasic.PowerPacks.Shape)
                For Each LShape As Microsoft.VisualBasic.PowerPacks.Shape In AShapeContainer.Shapes
                    LShapes.Add(LShape)
                Next
                AShapeContainer.Shapes.Clear()
                AShapeContainer.Shapes.Dispose()
                For Each LShape As Microsoft.VisualBasic.PowerPacks.Shape In LShapes
                    LShape.Dispose()
                Next
            End If
            AShapeContainer.Dispose()
        End If
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPeriodosLiquidacion))
        Me.rtBInfo = New System.Windows.Forms.RichTextBox()
        Me.bordeInfo = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.btnDesplazamiento = New System.Windows.Forms.Button()
        Me.pnDisplay = New System.Windows.Forms.Panel()
        Me.cmbTipoDocumento = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnDesplazamiento2 = New System.Windows.Forms.Button()
        Me.pnFacturas = New System.Windows.Forms.Panel()
        Me.btnReenviarPlugin = New System.Windows.Forms.Button()
        Me.btnConfImp = New System.Windows.Forms.Button()
        Me.dgvFactAbiertas2 = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewCheckBoxColumn1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DataGridViewCheckBoxColumn3 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.bpgrBusqueda = New System.Windows.Forms.ProgressBar()
        Me.btnRecuperarFacturasERP = New System.Windows.Forms.Button()
        Me.btnEliminar = New System.Windows.Forms.Button()
        Me.btnAbrir = New System.Windows.Forms.Button()
        Me.dgvFactAbiertas = New System.Windows.Forms.DataGridView()
        Me.cNuFactura = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cFecha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cProveedor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cVerificada = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.cOpciones = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.lbFactNoVerificadas = New System.Windows.Forms.Label()
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.bordeFactNoVer = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.pnPeriodos = New System.Windows.Forms.Panel()
        Me.tbPeriodos = New System.Windows.Forms.TabControl()
        Me.tbAbiertas = New System.Windows.Forms.TabPage()
        Me.btnExportarPeriodosAbiertosCSV = New System.Windows.Forms.Button()
        Me.btnFirmar = New System.Windows.Forms.Button()
        Me.dgvPeriodos = New System.Windows.Forms.DataGridView()
        Me.cPeriodos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cFactNoVerificadas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cOpcion = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.tbCerrados = New System.Windows.Forms.TabPage()
        Me.btnExportarPeriodosCerradosCSV = New System.Windows.Forms.Button()
        Me.btnEnviarPlug = New System.Windows.Forms.Button()
        Me.dgvPeriodosCerrados = New System.Windows.Forms.DataGridView()
        Me.dgvBoxPeriodos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvTxtBoxTotalFacturas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PeriodoVerificado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COpcionCerrados = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.tbSemiCerrados = New System.Windows.Forms.TabPage()
        Me.btnExportarPeriodosCerradosConFacturasAbiertasCSV = New System.Windows.Forms.Button()
        Me.btnReApertura = New System.Windows.Forms.Button()
        Me.dgvPeriodosSemiCerrados = New System.Windows.Forms.DataGridView()
        Me.dgvBoxSemiCerrPeriodos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvBoxSemiCerrTotalFacturas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvBoxSemiCerrNoVerificadas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvBoxSemiCerrAbiertas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvBoxSemiCerrCerradas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewCheckBoxColumn2 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.PctAyuda = New System.Windows.Forms.PictureBox()
        Me.cmbCuentasExplotacion = New System.Windows.Forms.ComboBox()
        Me.lbCuentasExplotacon = New System.Windows.Forms.Label()
        Me.cnMenuImportar = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmnCopiarArchivos = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnControlDuplicados = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnDisplay.SuspendLayout()
        Me.pnFacturas.SuspendLayout()
        CType(Me.dgvFactAbiertas2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvFactAbiertas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnPeriodos.SuspendLayout()
        Me.tbPeriodos.SuspendLayout()
        Me.tbAbiertas.SuspendLayout()
        CType(Me.dgvPeriodos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbCerrados.SuspendLayout()
        CType(Me.dgvPeriodosCerrados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbSemiCerrados.SuspendLayout()
        CType(Me.dgvPeriodosSemiCerrados, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cnMenuImportar.SuspendLayout()
        Me.SuspendLayout()
        '
        'rtBInfo
        '
        Me.rtBInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rtBInfo.BackColor = System.Drawing.SystemColors.Info
        Me.rtBInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtBInfo.Location = New System.Drawing.Point(9, 9)
        Me.rtBInfo.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.rtBInfo.Name = "rtBInfo"
        Me.rtBInfo.ReadOnly = True
        Me.rtBInfo.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtBInfo.ShowSelectionMargin = True
        Me.rtBInfo.Size = New System.Drawing.Size(158, 605)
        Me.rtBInfo.TabIndex = 55
        Me.rtBInfo.Text = ""
        '
        'bordeInfo
        '
        Me.bordeInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bordeInfo.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Me.bordeInfo.BorderStyle = System.Drawing.Drawing2D.DashStyle.DashDot
        Me.bordeInfo.Location = New System.Drawing.Point(8, 8)
        Me.bordeInfo.Name = "bordeInfo"
        Me.bordeInfo.Size = New System.Drawing.Size(160, 607)
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeInfo})
        Me.ShapeContainer1.Size = New System.Drawing.Size(782, 631)
        Me.ShapeContainer1.TabIndex = 56
        Me.ShapeContainer1.TabStop = False
        '
        'btnDesplazamiento
        '
        Me.btnDesplazamiento.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDesplazamiento.Cursor = System.Windows.Forms.Cursors.VSplit
        Me.btnDesplazamiento.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDesplazamiento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.btnDesplazamiento.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnDesplazamiento.Location = New System.Drawing.Point(170, 6)
        Me.btnDesplazamiento.Margin = New System.Windows.Forms.Padding(0)
        Me.btnDesplazamiento.Name = "btnDesplazamiento"
        Me.btnDesplazamiento.Size = New System.Drawing.Size(7, 566)
        Me.btnDesplazamiento.TabIndex = 107
        Me.btnDesplazamiento.UseVisualStyleBackColor = True
        '
        'pnDisplay
        '
        Me.pnDisplay.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnDisplay.Controls.Add(Me.cmbTipoDocumento)
        Me.pnDisplay.Controls.Add(Me.Label1)
        Me.pnDisplay.Controls.Add(Me.btnDesplazamiento2)
        Me.pnDisplay.Controls.Add(Me.pnFacturas)
        Me.pnDisplay.Controls.Add(Me.pnPeriodos)
        Me.pnDisplay.Controls.Add(Me.btnSalir)
        Me.pnDisplay.Controls.Add(Me.PctAyuda)
        Me.pnDisplay.Controls.Add(Me.cmbCuentasExplotacion)
        Me.pnDisplay.Controls.Add(Me.lbCuentasExplotacon)
        Me.pnDisplay.Location = New System.Drawing.Point(174, 0)
        Me.pnDisplay.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.pnDisplay.Name = "pnDisplay"
        Me.pnDisplay.Size = New System.Drawing.Size(607, 628)
        Me.pnDisplay.TabIndex = 108
        '
        'cmbTipoDocumento
        '
        Me.cmbTipoDocumento.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTipoDocumento.AutoCompleteCustomSource.AddRange(New String() {"Factura Certificada", "Nota de Gasto Certificada"})
        Me.cmbTipoDocumento.FormattingEnabled = True
        Me.cmbTipoDocumento.Items.AddRange(New Object() {"Factura Certificada", "Nota de Gasto Certificada"})
        Me.cmbTipoDocumento.Location = New System.Drawing.Point(159, 53)
        Me.cmbTipoDocumento.Name = "cmbTipoDocumento"
        Me.cmbTipoDocumento.Size = New System.Drawing.Size(402, 22)
        Me.cmbTipoDocumento.Sorted = True
        Me.cmbTipoDocumento.TabIndex = 115
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(6, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(128, 14)
        Me.Label1.TabIndex = 114
        Me.Label1.Text = "Tipo de Documento"
        '
        'btnDesplazamiento2
        '
        Me.btnDesplazamiento2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDesplazamiento2.Cursor = System.Windows.Forms.Cursors.HSplit
        Me.btnDesplazamiento2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDesplazamiento2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.btnDesplazamiento2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnDesplazamiento2.Location = New System.Drawing.Point(5, 387)
        Me.btnDesplazamiento2.Margin = New System.Windows.Forms.Padding(0)
        Me.btnDesplazamiento2.Name = "btnDesplazamiento2"
        Me.btnDesplazamiento2.Size = New System.Drawing.Size(594, 7)
        Me.btnDesplazamiento2.TabIndex = 109
        Me.btnDesplazamiento2.UseVisualStyleBackColor = True
        '
        'pnFacturas
        '
        Me.pnFacturas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnFacturas.Controls.Add(Me.btnReenviarPlugin)
        Me.pnFacturas.Controls.Add(Me.btnConfImp)
        Me.pnFacturas.Controls.Add(Me.dgvFactAbiertas2)
        Me.pnFacturas.Controls.Add(Me.bpgrBusqueda)
        Me.pnFacturas.Controls.Add(Me.btnRecuperarFacturasERP)
        Me.pnFacturas.Controls.Add(Me.btnEliminar)
        Me.pnFacturas.Controls.Add(Me.btnAbrir)
        Me.pnFacturas.Controls.Add(Me.dgvFactAbiertas)
        Me.pnFacturas.Controls.Add(Me.lbFactNoVerificadas)
        Me.pnFacturas.Controls.Add(Me.ShapeContainer3)
        Me.pnFacturas.Location = New System.Drawing.Point(5, 398)
        Me.pnFacturas.Name = "pnFacturas"
        Me.pnFacturas.Size = New System.Drawing.Size(594, 198)
        Me.pnFacturas.TabIndex = 113
        '
        'btnReenviarPlugin
        '
        Me.btnReenviarPlugin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReenviarPlugin.AutoSize = True
        Me.btnReenviarPlugin.Image = My.Resources.Resources.dpprjui11
        Me.btnReenviarPlugin.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnReenviarPlugin.Location = New System.Drawing.Point(192, 168)
        Me.btnReenviarPlugin.Name = "btnReenviarPlugin"
        Me.btnReenviarPlugin.Size = New System.Drawing.Size(213, 26)
        Me.btnReenviarPlugin.TabIndex = 116
        Me.btnReenviarPlugin.Text = "Reenviar Facturas a plugin"
        Me.btnReenviarPlugin.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnReenviarPlugin.UseVisualStyleBackColor = True
        '
        'btnConfImp
        '
        Me.btnConfImp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnConfImp.Image = My.Resources.Resources.bullet_arrow_down
        Me.btnConfImp.Location = New System.Drawing.Point(233, 168)
        Me.btnConfImp.Name = "btnConfImp"
        Me.btnConfImp.Size = New System.Drawing.Size(15, 26)
        Me.btnConfImp.TabIndex = 115
        Me.btnConfImp.UseVisualStyleBackColor = True
        '
        'dgvFactAbiertas2
        '
        Me.dgvFactAbiertas2.AllowUserToAddRows = False
        Me.dgvFactAbiertas2.AllowUserToDeleteRows = False
        Me.dgvFactAbiertas2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvFactAbiertas2.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvFactAbiertas2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFactAbiertas2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3, Me.DataGridViewCheckBoxColumn1, Me.DataGridViewCheckBoxColumn3})
        Me.dgvFactAbiertas2.Location = New System.Drawing.Point(4, 17)
        Me.dgvFactAbiertas2.Name = "dgvFactAbiertas2"
        Me.dgvFactAbiertas2.ReadOnly = True
        Me.dgvFactAbiertas2.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvFactAbiertas2.RowHeadersVisible = False
        Me.dgvFactAbiertas2.Size = New System.Drawing.Size(587, 134)
        Me.dgvFactAbiertas2.TabIndex = 109
        Me.dgvFactAbiertas2.Visible = False
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Número Factura"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "Fecha"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.HeaderText = "Proveedor"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        '
        'DataGridViewCheckBoxColumn1
        '
        Me.DataGridViewCheckBoxColumn1.HeaderText = "Verificada"
        Me.DataGridViewCheckBoxColumn1.Name = "DataGridViewCheckBoxColumn1"
        Me.DataGridViewCheckBoxColumn1.ReadOnly = True
        Me.DataGridViewCheckBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewCheckBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'DataGridViewCheckBoxColumn3
        '
        Me.DataGridViewCheckBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewCheckBoxColumn3.HeaderText = ""
        Me.DataGridViewCheckBoxColumn3.Name = "DataGridViewCheckBoxColumn3"
        Me.DataGridViewCheckBoxColumn3.ReadOnly = True
        Me.DataGridViewCheckBoxColumn3.Width = 25
        '
        'bpgrBusqueda
        '
        Me.bpgrBusqueda.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bpgrBusqueda.Location = New System.Drawing.Point(5, 152)
        Me.bpgrBusqueda.Margin = New System.Windows.Forms.Padding(0)
        Me.bpgrBusqueda.MarqueeAnimationSpeed = 10
        Me.bpgrBusqueda.Maximum = 0
        Me.bpgrBusqueda.Name = "bpgrBusqueda"
        Me.bpgrBusqueda.Size = New System.Drawing.Size(586, 10)
        Me.bpgrBusqueda.TabIndex = 114
        '
        'btnRecuperarFacturasERP
        '
        Me.btnRecuperarFacturasERP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRecuperarFacturasERP.Image = My.Resources.Resources.folder_in
        Me.btnRecuperarFacturasERP.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRecuperarFacturasERP.Location = New System.Drawing.Point(4, 168)
        Me.btnRecuperarFacturasERP.Name = "btnRecuperarFacturasERP"
        Me.btnRecuperarFacturasERP.Size = New System.Drawing.Size(229, 26)
        Me.btnRecuperarFacturasERP.TabIndex = 111
        Me.btnRecuperarFacturasERP.Text = "Importación facturas período"
        Me.btnRecuperarFacturasERP.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnRecuperarFacturasERP.UseVisualStyleBackColor = True
        '
        'btnEliminar
        '
        Me.btnEliminar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEliminar.Image = My.Resources.Resources.prohibitivo
        Me.btnEliminar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnEliminar.Location = New System.Drawing.Point(507, 168)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(85, 26)
        Me.btnEliminar.TabIndex = 93
        Me.btnEliminar.Text = "Eliminar"
        Me.btnEliminar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEliminar.UseVisualStyleBackColor = True
        '
        'btnAbrir
        '
        Me.btnAbrir.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAbrir.Image = My.Resources.Resources.doc_preview1
        Me.btnAbrir.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAbrir.Location = New System.Drawing.Point(411, 168)
        Me.btnAbrir.Name = "btnAbrir"
        Me.btnAbrir.Size = New System.Drawing.Size(90, 26)
        Me.btnAbrir.TabIndex = 92
        Me.btnAbrir.Text = "Abrir"
        Me.btnAbrir.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAbrir.UseVisualStyleBackColor = True
        '
        'dgvFactAbiertas
        '
        Me.dgvFactAbiertas.AllowUserToAddRows = False
        Me.dgvFactAbiertas.AllowUserToDeleteRows = False
        Me.dgvFactAbiertas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvFactAbiertas.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvFactAbiertas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFactAbiertas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cNuFactura, Me.cFecha, Me.cProveedor, Me.cVerificada, Me.cOpciones})
        Me.dgvFactAbiertas.Location = New System.Drawing.Point(4, 17)
        Me.dgvFactAbiertas.Name = "dgvFactAbiertas"
        Me.dgvFactAbiertas.ReadOnly = True
        Me.dgvFactAbiertas.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvFactAbiertas.RowHeadersVisible = False
        Me.dgvFactAbiertas.Size = New System.Drawing.Size(587, 134)
        Me.dgvFactAbiertas.TabIndex = 88
        '
        'cNuFactura
        '
        Me.cNuFactura.HeaderText = "Número Factura"
        Me.cNuFactura.Name = "cNuFactura"
        Me.cNuFactura.ReadOnly = True
        '
        'cFecha
        '
        Me.cFecha.HeaderText = "Fecha"
        Me.cFecha.Name = "cFecha"
        Me.cFecha.ReadOnly = True
        '
        'cProveedor
        '
        Me.cProveedor.HeaderText = "Proveedor"
        Me.cProveedor.Name = "cProveedor"
        Me.cProveedor.ReadOnly = True
        '
        'cVerificada
        '
        Me.cVerificada.HeaderText = "Verificada"
        Me.cVerificada.Name = "cVerificada"
        Me.cVerificada.ReadOnly = True
        Me.cVerificada.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.cVerificada.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'cOpciones
        '
        Me.cOpciones.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.cOpciones.HeaderText = ""
        Me.cOpciones.Name = "cOpciones"
        Me.cOpciones.ReadOnly = True
        Me.cOpciones.Width = 25
        '
        'lbFactNoVerificadas
        '
        Me.lbFactNoVerificadas.AutoSize = True
        Me.lbFactNoVerificadas.Location = New System.Drawing.Point(11, 0)
        Me.lbFactNoVerificadas.Name = "lbFactNoVerificadas"
        Me.lbFactNoVerificadas.Size = New System.Drawing.Size(221, 14)
        Me.lbFactNoVerificadas.TabIndex = 109
        Me.lbFactNoVerificadas.Text = "Facturas del Período Seleccionado"
        '
        'ShapeContainer3
        '
        Me.ShapeContainer3.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer3.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer3.Name = "ShapeContainer3"
        Me.ShapeContainer3.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeFactNoVer})
        Me.ShapeContainer3.Size = New System.Drawing.Size(594, 198)
        Me.ShapeContainer3.TabIndex = 110
        Me.ShapeContainer3.TabStop = False
        '
        'bordeFactNoVer
        '
        Me.bordeFactNoVer.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Me.bordeFactNoVer.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dash
        Me.bordeFactNoVer.Location = New System.Drawing.Point(1, 8)
        Me.bordeFactNoVer.Name = "bordeFactNoVer"
        Me.bordeFactNoVer.Size = New System.Drawing.Size(592, 206)
        '
        'pnPeriodos
        '
        Me.pnPeriodos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnPeriodos.Controls.Add(Me.tbPeriodos)
        Me.pnPeriodos.Location = New System.Drawing.Point(5, 88)
        Me.pnPeriodos.Name = "pnPeriodos"
        Me.pnPeriodos.Size = New System.Drawing.Size(595, 300)
        Me.pnPeriodos.TabIndex = 112
        '
        'tbPeriodos
        '
        Me.tbPeriodos.Controls.Add(Me.tbAbiertas)
        Me.tbPeriodos.Controls.Add(Me.tbCerrados)
        Me.tbPeriodos.Controls.Add(Me.tbSemiCerrados)
        Me.tbPeriodos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbPeriodos.Location = New System.Drawing.Point(0, 0)
        Me.tbPeriodos.Name = "tbPeriodos"
        Me.tbPeriodos.SelectedIndex = 0
        Me.tbPeriodos.Size = New System.Drawing.Size(595, 300)
        Me.tbPeriodos.TabIndex = 111
        '
        'tbAbiertas
        '
        Me.tbAbiertas.Controls.Add(Me.btnExportarPeriodosAbiertosCSV)
        Me.tbAbiertas.Controls.Add(Me.btnFirmar)
        Me.tbAbiertas.Controls.Add(Me.dgvPeriodos)
        Me.tbAbiertas.Location = New System.Drawing.Point(4, 23)
        Me.tbAbiertas.Name = "tbAbiertas"
        Me.tbAbiertas.Padding = New System.Windows.Forms.Padding(3)
        Me.tbAbiertas.Size = New System.Drawing.Size(587, 273)
        Me.tbAbiertas.TabIndex = 0
        Me.tbAbiertas.Text = "Períodos Abiertos"
        Me.tbAbiertas.UseVisualStyleBackColor = True
        '
        'btnExportarPeriodosAbiertosCSV
        '
        Me.btnExportarPeriodosAbiertosCSV.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnExportarPeriodosAbiertosCSV.Image = My.Resources.Resources.excel
        Me.btnExportarPeriodosAbiertosCSV.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnExportarPeriodosAbiertosCSV.Location = New System.Drawing.Point(3, 236)
        Me.btnExportarPeriodosAbiertosCSV.Name = "btnExportarPeriodosAbiertosCSV"
        Me.btnExportarPeriodosAbiertosCSV.Size = New System.Drawing.Size(131, 26)
        Me.btnExportarPeriodosAbiertosCSV.TabIndex = 111
        Me.btnExportarPeriodosAbiertosCSV.Text = "Exportar a CSV"
        Me.btnExportarPeriodosAbiertosCSV.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnExportarPeriodosAbiertosCSV.UseVisualStyleBackColor = True
        '
        'btnFirmar
        '
        Me.btnFirmar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFirmar.Image = My.Resources.Resources.certificar01
        Me.btnFirmar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnFirmar.Location = New System.Drawing.Point(374, 236)
        Me.btnFirmar.Name = "btnFirmar"
        Me.btnFirmar.Size = New System.Drawing.Size(207, 26)
        Me.btnFirmar.TabIndex = 110
        Me.btnFirmar.Text = "Firmar Período Selecionado"
        Me.btnFirmar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnFirmar.UseVisualStyleBackColor = True
        '
        'dgvPeriodos
        '
        Me.dgvPeriodos.AllowUserToAddRows = False
        Me.dgvPeriodos.AllowUserToDeleteRows = False
        Me.dgvPeriodos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvPeriodos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvPeriodos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPeriodos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cPeriodos, Me.cTotal, Me.cFactNoVerificadas, Me.cOpcion})
        Me.dgvPeriodos.Location = New System.Drawing.Point(3, 3)
        Me.dgvPeriodos.Name = "dgvPeriodos"
        Me.dgvPeriodos.ReadOnly = True
        Me.dgvPeriodos.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvPeriodos.RowHeadersVisible = False
        Me.dgvPeriodos.Size = New System.Drawing.Size(578, 225)
        Me.dgvPeriodos.TabIndex = 87
        '
        'cPeriodos
        '
        Me.cPeriodos.FillWeight = 116.5116!
        Me.cPeriodos.HeaderText = "Períodos"
        Me.cPeriodos.Name = "cPeriodos"
        Me.cPeriodos.ReadOnly = True
        '
        'cTotal
        '
        Me.cTotal.FillWeight = 116.5116!
        Me.cTotal.HeaderText = "Total Facturas"
        Me.cTotal.Name = "cTotal"
        Me.cTotal.ReadOnly = True
        '
        'cFactNoVerificadas
        '
        Me.cFactNoVerificadas.FillWeight = 116.5116!
        Me.cFactNoVerificadas.HeaderText = "No Verificadas"
        Me.cFactNoVerificadas.Name = "cFactNoVerificadas"
        Me.cFactNoVerificadas.ReadOnly = True
        '
        'cOpcion
        '
        Me.cOpcion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.cOpcion.HeaderText = ""
        Me.cOpcion.Name = "cOpcion"
        Me.cOpcion.ReadOnly = True
        Me.cOpcion.Width = 25
        '
        'tbCerrados
        '
        Me.tbCerrados.Controls.Add(Me.btnExportarPeriodosCerradosCSV)
        Me.tbCerrados.Controls.Add(Me.btnEnviarPlug)
        Me.tbCerrados.Controls.Add(Me.dgvPeriodosCerrados)
        Me.tbCerrados.Location = New System.Drawing.Point(4, 23)
        Me.tbCerrados.Name = "tbCerrados"
        Me.tbCerrados.Padding = New System.Windows.Forms.Padding(3)
        Me.tbCerrados.Size = New System.Drawing.Size(587, 273)
        Me.tbCerrados.TabIndex = 1
        Me.tbCerrados.Text = "Períodos Cerrados"
        Me.tbCerrados.UseVisualStyleBackColor = True
        '
        'btnExportarPeriodosCerradosCSV
        '
        Me.btnExportarPeriodosCerradosCSV.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnExportarPeriodosCerradosCSV.Image = My.Resources.Resources.excel
        Me.btnExportarPeriodosCerradosCSV.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnExportarPeriodosCerradosCSV.Location = New System.Drawing.Point(3, 199)
        Me.btnExportarPeriodosCerradosCSV.Name = "btnExportarPeriodosCerradosCSV"
        Me.btnExportarPeriodosCerradosCSV.Size = New System.Drawing.Size(131, 26)
        Me.btnExportarPeriodosCerradosCSV.TabIndex = 113
        Me.btnExportarPeriodosCerradosCSV.Text = "Exportar a CSV"
        Me.btnExportarPeriodosCerradosCSV.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnExportarPeriodosCerradosCSV.UseVisualStyleBackColor = True
        '
        'btnEnviarPlug
        '
        Me.btnEnviarPlug.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEnviarPlug.Image = My.Resources.Resources.dpprjui14
        Me.btnEnviarPlug.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnEnviarPlug.Location = New System.Drawing.Point(407, 199)
        Me.btnEnviarPlug.Margin = New System.Windows.Forms.Padding(0)
        Me.btnEnviarPlug.Name = "btnEnviarPlug"
        Me.btnEnviarPlug.Size = New System.Drawing.Size(175, 26)
        Me.btnEnviarPlug.TabIndex = 112
        Me.btnEnviarPlug.Text = "Enviar a Plugins"
        Me.btnEnviarPlug.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEnviarPlug.UseVisualStyleBackColor = True
        '
        'dgvPeriodosCerrados
        '
        Me.dgvPeriodosCerrados.AllowUserToAddRows = False
        Me.dgvPeriodosCerrados.AllowUserToDeleteRows = False
        Me.dgvPeriodosCerrados.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvPeriodosCerrados.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvPeriodosCerrados.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPeriodosCerrados.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgvBoxPeriodos, Me.dgvTxtBoxTotalFacturas, Me.PeriodoVerificado, Me.COpcionCerrados})
        Me.dgvPeriodosCerrados.Location = New System.Drawing.Point(3, 3)
        Me.dgvPeriodosCerrados.Name = "dgvPeriodosCerrados"
        Me.dgvPeriodosCerrados.ReadOnly = True
        Me.dgvPeriodosCerrados.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvPeriodosCerrados.RowHeadersVisible = False
        Me.dgvPeriodosCerrados.Size = New System.Drawing.Size(581, 193)
        Me.dgvPeriodosCerrados.TabIndex = 88
        '
        'dgvBoxPeriodos
        '
        Me.dgvBoxPeriodos.FillWeight = 132.272!
        Me.dgvBoxPeriodos.HeaderText = "Períodos"
        Me.dgvBoxPeriodos.Name = "dgvBoxPeriodos"
        Me.dgvBoxPeriodos.ReadOnly = True
        '
        'dgvTxtBoxTotalFacturas
        '
        Me.dgvTxtBoxTotalFacturas.FillWeight = 132.272!
        Me.dgvTxtBoxTotalFacturas.HeaderText = "Total Facturas"
        Me.dgvTxtBoxTotalFacturas.Name = "dgvTxtBoxTotalFacturas"
        Me.dgvTxtBoxTotalFacturas.ReadOnly = True
        '
        'PeriodoVerificado
        '
        Me.PeriodoVerificado.FillWeight = 113.5269!
        Me.PeriodoVerificado.HeaderText = "Verificación de Periodo"
        Me.PeriodoVerificado.Name = "PeriodoVerificado"
        Me.PeriodoVerificado.ReadOnly = True
        '
        'COpcionCerrados
        '
        Me.COpcionCerrados.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.COpcionCerrados.FillWeight = 54.95218!
        Me.COpcionCerrados.HeaderText = ""
        Me.COpcionCerrados.Name = "COpcionCerrados"
        Me.COpcionCerrados.ReadOnly = True
        Me.COpcionCerrados.Width = 25
        '
        'tbSemiCerrados
        '
        Me.tbSemiCerrados.Controls.Add(Me.btnExportarPeriodosCerradosConFacturasAbiertasCSV)
        Me.tbSemiCerrados.Controls.Add(Me.btnReApertura)
        Me.tbSemiCerrados.Controls.Add(Me.dgvPeriodosSemiCerrados)
        Me.tbSemiCerrados.Location = New System.Drawing.Point(4, 23)
        Me.tbSemiCerrados.Name = "tbSemiCerrados"
        Me.tbSemiCerrados.Padding = New System.Windows.Forms.Padding(3)
        Me.tbSemiCerrados.Size = New System.Drawing.Size(587, 273)
        Me.tbSemiCerrados.TabIndex = 2
        Me.tbSemiCerrados.Text = "Períodos Cerrados con Facturas Abiertas"
        Me.tbSemiCerrados.UseVisualStyleBackColor = True
        '
        'btnExportarPeriodosCerradosConFacturasAbiertasCSV
        '
        Me.btnExportarPeriodosCerradosConFacturasAbiertasCSV.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnExportarPeriodosCerradosConFacturasAbiertasCSV.Image = My.Resources.Resources.excel
        Me.btnExportarPeriodosCerradosConFacturasAbiertasCSV.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnExportarPeriodosCerradosConFacturasAbiertasCSV.Location = New System.Drawing.Point(3, 199)
        Me.btnExportarPeriodosCerradosConFacturasAbiertasCSV.Name = "btnExportarPeriodosCerradosConFacturasAbiertasCSV"
        Me.btnExportarPeriodosCerradosConFacturasAbiertasCSV.Size = New System.Drawing.Size(131, 26)
        Me.btnExportarPeriodosCerradosConFacturasAbiertasCSV.TabIndex = 113
        Me.btnExportarPeriodosCerradosConFacturasAbiertasCSV.Text = "Exportar a CSV"
        Me.btnExportarPeriodosCerradosConFacturasAbiertasCSV.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnExportarPeriodosCerradosConFacturasAbiertasCSV.UseVisualStyleBackColor = True
        '
        'btnReApertura
        '
        Me.btnReApertura.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReApertura.Image = My.Resources.Resources.certificar01
        Me.btnReApertura.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnReApertura.Location = New System.Drawing.Point(237, 199)
        Me.btnReApertura.Name = "btnReApertura"
        Me.btnReApertura.Size = New System.Drawing.Size(345, 26)
        Me.btnReApertura.TabIndex = 112
        Me.btnReApertura.Text = "ReAbrir y volver a Firmar Período Seleccionado"
        Me.btnReApertura.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnReApertura.UseVisualStyleBackColor = True
        '
        'dgvPeriodosSemiCerrados
        '
        Me.dgvPeriodosSemiCerrados.AllowUserToAddRows = False
        Me.dgvPeriodosSemiCerrados.AllowUserToDeleteRows = False
        Me.dgvPeriodosSemiCerrados.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvPeriodosSemiCerrados.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvPeriodosSemiCerrados.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPeriodosSemiCerrados.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgvBoxSemiCerrPeriodos, Me.dgvBoxSemiCerrTotalFacturas, Me.dgvBoxSemiCerrNoVerificadas, Me.dgvBoxSemiCerrAbiertas, Me.dgvBoxSemiCerrCerradas, Me.DataGridViewCheckBoxColumn2})
        Me.dgvPeriodosSemiCerrados.Location = New System.Drawing.Point(3, 3)
        Me.dgvPeriodosSemiCerrados.Name = "dgvPeriodosSemiCerrados"
        Me.dgvPeriodosSemiCerrados.ReadOnly = True
        Me.dgvPeriodosSemiCerrados.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvPeriodosSemiCerrados.RowHeadersVisible = False
        Me.dgvPeriodosSemiCerrados.Size = New System.Drawing.Size(578, 192)
        Me.dgvPeriodosSemiCerrados.TabIndex = 111
        '
        'dgvBoxSemiCerrPeriodos
        '
        Me.dgvBoxSemiCerrPeriodos.FillWeight = 116.5116!
        Me.dgvBoxSemiCerrPeriodos.HeaderText = "Períodos"
        Me.dgvBoxSemiCerrPeriodos.Name = "dgvBoxSemiCerrPeriodos"
        Me.dgvBoxSemiCerrPeriodos.ReadOnly = True
        '
        'dgvBoxSemiCerrTotalFacturas
        '
        Me.dgvBoxSemiCerrTotalFacturas.FillWeight = 116.5116!
        Me.dgvBoxSemiCerrTotalFacturas.HeaderText = "Total Facturas"
        Me.dgvBoxSemiCerrTotalFacturas.Name = "dgvBoxSemiCerrTotalFacturas"
        Me.dgvBoxSemiCerrTotalFacturas.ReadOnly = True
        '
        'dgvBoxSemiCerrNoVerificadas
        '
        Me.dgvBoxSemiCerrNoVerificadas.FillWeight = 116.5116!
        Me.dgvBoxSemiCerrNoVerificadas.HeaderText = "No Verificadas"
        Me.dgvBoxSemiCerrNoVerificadas.Name = "dgvBoxSemiCerrNoVerificadas"
        Me.dgvBoxSemiCerrNoVerificadas.ReadOnly = True
        '
        'dgvBoxSemiCerrAbiertas
        '
        Me.dgvBoxSemiCerrAbiertas.FillWeight = 116.5116!
        Me.dgvBoxSemiCerrAbiertas.HeaderText = "Abiertas"
        Me.dgvBoxSemiCerrAbiertas.Name = "dgvBoxSemiCerrAbiertas"
        Me.dgvBoxSemiCerrAbiertas.ReadOnly = True
        '
        'dgvBoxSemiCerrCerradas
        '
        Me.dgvBoxSemiCerrCerradas.FillWeight = 116.5116!
        Me.dgvBoxSemiCerrCerradas.HeaderText = "Cerradas"
        Me.dgvBoxSemiCerrCerradas.Name = "dgvBoxSemiCerrCerradas"
        Me.dgvBoxSemiCerrCerradas.ReadOnly = True
        '
        'DataGridViewCheckBoxColumn2
        '
        Me.DataGridViewCheckBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewCheckBoxColumn2.HeaderText = ""
        Me.DataGridViewCheckBoxColumn2.Name = "DataGridViewCheckBoxColumn2"
        Me.DataGridViewCheckBoxColumn2.ReadOnly = True
        Me.DataGridViewCheckBoxColumn2.Width = 25
        '
        'btnSalir
        '
        Me.btnSalir.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSalir.Image = My.Resources.Resources.cancelar
        Me.btnSalir.Location = New System.Drawing.Point(486, 598)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(110, 26)
        Me.btnSalir.TabIndex = 111
        Me.btnSalir.Text = "Salir"
        Me.btnSalir.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSalir.UseVisualStyleBackColor = True
        '
        'PctAyuda
        '
        Me.PctAyuda.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PctAyuda.Image = My.Resources.Resources.Ayuda
        Me.PctAyuda.Location = New System.Drawing.Point(579, 5)
        Me.PctAyuda.Margin = New System.Windows.Forms.Padding(0)
        Me.PctAyuda.Name = "PctAyuda"
        Me.PctAyuda.Size = New System.Drawing.Size(25, 24)
        Me.PctAyuda.TabIndex = 86
        Me.PctAyuda.TabStop = False
        '
        'cmbCuentasExplotacion
        '
        Me.cmbCuentasExplotacion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCuentasExplotacion.FormattingEnabled = True
        Me.cmbCuentasExplotacion.Location = New System.Drawing.Point(159, 25)
        Me.cmbCuentasExplotacion.Name = "cmbCuentasExplotacion"
        Me.cmbCuentasExplotacion.Size = New System.Drawing.Size(402, 22)
        Me.cmbCuentasExplotacion.Sorted = True
        Me.cmbCuentasExplotacion.TabIndex = 85
        '
        'lbCuentasExplotacon
        '
        Me.lbCuentasExplotacon.AutoSize = True
        Me.lbCuentasExplotacon.BackColor = System.Drawing.Color.Transparent
        Me.lbCuentasExplotacon.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbCuentasExplotacon.Location = New System.Drawing.Point(6, 28)
        Me.lbCuentasExplotacon.Name = "lbCuentasExplotacon"
        Me.lbCuentasExplotacon.Size = New System.Drawing.Size(149, 14)
        Me.lbCuentasExplotacon.TabIndex = 84
        Me.lbCuentasExplotacon.Text = "Cuenta de Explotación"
        '
        'cnMenuImportar
        '
        Me.cnMenuImportar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmnCopiarArchivos, Me.tsmnControlDuplicados})
        Me.cnMenuImportar.Name = "cnMenuImportar"
        Me.cnMenuImportar.Size = New System.Drawing.Size(193, 48)
        '
        'tsmnCopiarArchivos
        '
        Me.tsmnCopiarArchivos.Name = "tsmnCopiarArchivos"
        Me.tsmnCopiarArchivos.Size = New System.Drawing.Size(192, 22)
        Me.tsmnCopiarArchivos.Text = "Copiar Archivos"
        '
        'tsmnControlDuplicados
        '
        Me.tsmnControlDuplicados.Name = "tsmnControlDuplicados"
        Me.tsmnControlDuplicados.Size = New System.Drawing.Size(192, 22)
        Me.tsmnControlDuplicados.Text = "Control de Duplicados"
        '
        'FrmPeriodosLiquidacion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(782, 631)
        Me.Controls.Add(Me.pnDisplay)
        Me.Controls.Add(Me.btnDesplazamiento)
        Me.Controls.Add(Me.rtBInfo)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MinimumSize = New System.Drawing.Size(790, 600)
        Me.Name = "FrmPeriodosLiquidacion"
        Me.Text = "DigiFactIn Períodos de Liquidación"
        Me.pnDisplay.ResumeLayout(False)
        Me.pnDisplay.PerformLayout()
        Me.pnFacturas.ResumeLayout(False)
        Me.pnFacturas.PerformLayout()
        CType(Me.dgvFactAbiertas2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvFactAbiertas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnPeriodos.ResumeLayout(False)
        Me.tbPeriodos.ResumeLayout(False)
        Me.tbAbiertas.ResumeLayout(False)
        CType(Me.dgvPeriodos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbCerrados.ResumeLayout(False)
        CType(Me.dgvPeriodosCerrados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbSemiCerrados.ResumeLayout(False)
        CType(Me.dgvPeriodosSemiCerrados, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cnMenuImportar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnDesplazamiento As System.Windows.Forms.Button
    Friend WithEvents pnDisplay As System.Windows.Forms.Panel
    Friend WithEvents rtBInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents PctAyuda As System.Windows.Forms.PictureBox
    Friend WithEvents cmbCuentasExplotacion As System.Windows.Forms.ComboBox
    Friend WithEvents lbCuentasExplotacon As System.Windows.Forms.Label
    Friend WithEvents dgvPeriodos As System.Windows.Forms.DataGridView
    Friend WithEvents dgvFactAbiertas As System.Windows.Forms.DataGridView
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Friend WithEvents btnAbrir As System.Windows.Forms.Button
    Friend WithEvents lbFactNoVerificadas As System.Windows.Forms.Label
    Friend WithEvents btnFirmar As System.Windows.Forms.Button
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents cNuFactura As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cFecha As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cProveedor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cVerificada As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents cOpciones As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents pnPeriodos As System.Windows.Forms.Panel
    Friend WithEvents pnFacturas As System.Windows.Forms.Panel
    Friend WithEvents btnRecuperarFacturasERP As System.Windows.Forms.Button
    Friend WithEvents tbPeriodos As System.Windows.Forms.TabControl
    Friend WithEvents tbAbiertas As System.Windows.Forms.TabPage
    Friend WithEvents tbCerrados As System.Windows.Forms.TabPage
    Friend WithEvents tbSemiCerrados As System.Windows.Forms.TabPage
    Friend WithEvents btnDesplazamiento2 As System.Windows.Forms.Button
    Friend WithEvents dgvPeriodosCerrados As System.Windows.Forms.DataGridView
    Friend WithEvents btnReApertura As System.Windows.Forms.Button
    Friend WithEvents dgvPeriodosSemiCerrados As System.Windows.Forms.DataGridView
    Friend WithEvents cPeriodos As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cTotal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cFactNoVerificadas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cOpcion As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents dgvBoxSemiCerrPeriodos As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvBoxSemiCerrTotalFacturas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvBoxSemiCerrNoVerificadas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvBoxSemiCerrAbiertas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvBoxSemiCerrCerradas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewCheckBoxColumn2 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents bpgrBusqueda As System.Windows.Forms.ProgressBar
    Friend WithEvents dgvFactAbiertas2 As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewCheckBoxColumn1 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DataGridViewCheckBoxColumn3 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents btnEnviarPlug As System.Windows.Forms.Button
    Friend WithEvents dgvBoxPeriodos As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvTxtBoxTotalFacturas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PeriodoVerificado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COpcionCerrados As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents btnExportarPeriodosAbiertosCSV As System.Windows.Forms.Button
    Friend WithEvents btnExportarPeriodosCerradosCSV As System.Windows.Forms.Button
    Friend WithEvents btnExportarPeriodosCerradosConFacturasAbiertasCSV As System.Windows.Forms.Button
    Friend WithEvents btnConfImp As System.Windows.Forms.Button
    Friend WithEvents cnMenuImportar As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmnCopiarArchivos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnControlDuplicados As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents bordeInfo As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents bordeFactNoVer As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents cmbTipoDocumento As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnReenviarPlugin As System.Windows.Forms.Button
End Class
