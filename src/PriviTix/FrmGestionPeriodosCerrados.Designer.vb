<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmGestionPeriodosCerrados
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmGestionPeriodosCerrados))
        Me.tsmnControlDuplicados = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.PctAyuda = New System.Windows.Forms.PictureBox()
        Me.cmbCuentasExplotacion = New System.Windows.Forms.ComboBox()
        Me.lbCuentasExplotacon = New System.Windows.Forms.Label()
        Me.cnMenuImportar = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.pnDisplay = New System.Windows.Forms.Panel()
        Me.cmbTipoDocumento = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnDesplazamiento2 = New System.Windows.Forms.Button()
        Me.pnFacturas = New System.Windows.Forms.Panel()
        Me.btnConfImp = New System.Windows.Forms.Button()
        Me.btnEliminar = New System.Windows.Forms.Button()
        Me.bpgrBusqueda = New System.Windows.Forms.ProgressBar()
        Me.btnAbrir = New System.Windows.Forms.Button()
        Me.btnRecuperarFacturasERP = New System.Windows.Forms.Button()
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
        Me.bEliminarPeriodo = New System.Windows.Forms.Button()
        Me.cbAbiertas = New System.Windows.Forms.CheckBox()
        Me.cbCerradas = New System.Windows.Forms.CheckBox()
        Me.cbSemi = New System.Windows.Forms.CheckBox()
        Me.firmarPeriodo = New System.Windows.Forms.Button()
        Me.btnExportarPeriodosAbiertosCSV = New System.Windows.Forms.Button()
        Me.dgvPeriodos = New System.Windows.Forms.DataGridView()
        Me.cPeriodos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cFactNoVerificadas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cEstado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cOpcion = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.rtBInfo = New System.Windows.Forms.RichTextBox()
        Me.bordeInfo = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.btnDesplazamiento = New System.Windows.Forms.Button()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cnMenuImportar.SuspendLayout()
        Me.pnDisplay.SuspendLayout()
        Me.pnFacturas.SuspendLayout()
        CType(Me.dgvFactAbiertas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnPeriodos.SuspendLayout()
        CType(Me.dgvPeriodos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tsmnControlDuplicados
        '
        Me.tsmnControlDuplicados.Name = "tsmnControlDuplicados"
        Me.tsmnControlDuplicados.Size = New System.Drawing.Size(192, 22)
        Me.tsmnControlDuplicados.Text = "Control de Duplicados"
        '
        'btnSalir
        '
        Me.btnSalir.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSalir.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.Image = My.Resources.Resources.cancelar
        Me.btnSalir.Location = New System.Drawing.Point(652, 634)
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
        Me.PctAyuda.Location = New System.Drawing.Point(745, 5)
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
        Me.cmbCuentasExplotacion.Location = New System.Drawing.Point(160, 18)
        Me.cmbCuentasExplotacion.Name = "cmbCuentasExplotacion"
        Me.cmbCuentasExplotacion.Size = New System.Drawing.Size(568, 21)
        Me.cmbCuentasExplotacion.Sorted = True
        Me.cmbCuentasExplotacion.TabIndex = 85
        '
        'lbCuentasExplotacon
        '
        Me.lbCuentasExplotacon.AutoSize = True
        Me.lbCuentasExplotacon.BackColor = System.Drawing.Color.Transparent
        Me.lbCuentasExplotacon.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbCuentasExplotacon.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbCuentasExplotacon.Location = New System.Drawing.Point(7, 21)
        Me.lbCuentasExplotacon.Name = "lbCuentasExplotacon"
        Me.lbCuentasExplotacon.Size = New System.Drawing.Size(149, 14)
        Me.lbCuentasExplotacon.TabIndex = 84
        Me.lbCuentasExplotacon.Text = "Cuenta de Explotación"
        '
        'cnMenuImportar
        '
        Me.cnMenuImportar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmnControlDuplicados})
        Me.cnMenuImportar.Name = "cnMenuImportar"
        Me.cnMenuImportar.Size = New System.Drawing.Size(193, 26)
        '
        'pnDisplay
        '
        Me.pnDisplay.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnDisplay.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.pnDisplay.Controls.Add(Me.cmbTipoDocumento)
        Me.pnDisplay.Controls.Add(Me.Label1)
        Me.pnDisplay.Controls.Add(Me.btnDesplazamiento2)
        Me.pnDisplay.Controls.Add(Me.pnFacturas)
        Me.pnDisplay.Controls.Add(Me.pnPeriodos)
        Me.pnDisplay.Controls.Add(Me.btnSalir)
        Me.pnDisplay.Controls.Add(Me.PctAyuda)
        Me.pnDisplay.Controls.Add(Me.cmbCuentasExplotacion)
        Me.pnDisplay.Controls.Add(Me.lbCuentasExplotacon)
        Me.pnDisplay.Location = New System.Drawing.Point(173, 3)
        Me.pnDisplay.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.pnDisplay.Name = "pnDisplay"
        Me.pnDisplay.Size = New System.Drawing.Size(773, 664)
        Me.pnDisplay.TabIndex = 111
        '
        'cmbTipoDocumento
        '
        Me.cmbTipoDocumento.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTipoDocumento.AutoCompleteCustomSource.AddRange(New String() {"Factura Certificada", "Nota de Gasto Certificada"})
        Me.cmbTipoDocumento.FormattingEnabled = True
        Me.cmbTipoDocumento.Items.AddRange(New Object() {"Factura Certificada", "Nota de Gasto"})
        Me.cmbTipoDocumento.Location = New System.Drawing.Point(160, 45)
        Me.cmbTipoDocumento.Name = "cmbTipoDocumento"
        Me.cmbTipoDocumento.Size = New System.Drawing.Size(568, 21)
        Me.cmbTipoDocumento.Sorted = True
        Me.cmbTipoDocumento.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(7, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(128, 14)
        Me.Label1.TabIndex = 114
        Me.Label1.Text = "Tipo de Documento"
        '
        'btnDesplazamiento2
        '
        Me.btnDesplazamiento2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDesplazamiento2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnDesplazamiento2.Cursor = System.Windows.Forms.Cursors.HSplit
        Me.btnDesplazamiento2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDesplazamiento2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.btnDesplazamiento2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnDesplazamiento2.Location = New System.Drawing.Point(5, 408)
        Me.btnDesplazamiento2.Margin = New System.Windows.Forms.Padding(0)
        Me.btnDesplazamiento2.Name = "btnDesplazamiento2"
        Me.btnDesplazamiento2.Size = New System.Drawing.Size(760, 10)
        Me.btnDesplazamiento2.TabIndex = 109
        Me.btnDesplazamiento2.UseVisualStyleBackColor = True
        '
        'pnFacturas
        '
        Me.pnFacturas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnFacturas.Controls.Add(Me.btnConfImp)
        Me.pnFacturas.Controls.Add(Me.btnEliminar)
        Me.pnFacturas.Controls.Add(Me.bpgrBusqueda)
        Me.pnFacturas.Controls.Add(Me.btnAbrir)
        Me.pnFacturas.Controls.Add(Me.btnRecuperarFacturasERP)
        Me.pnFacturas.Controls.Add(Me.dgvFactAbiertas)
        Me.pnFacturas.Controls.Add(Me.lbFactNoVerificadas)
        Me.pnFacturas.Controls.Add(Me.ShapeContainer3)
        Me.pnFacturas.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnFacturas.Location = New System.Drawing.Point(5, 415)
        Me.pnFacturas.Name = "pnFacturas"
        Me.pnFacturas.Size = New System.Drawing.Size(760, 217)
        Me.pnFacturas.TabIndex = 113
        '
        'btnConfImp
        '
        Me.btnConfImp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnConfImp.Image = My.Resources.Resources.bullet_arrow_down
        Me.btnConfImp.Location = New System.Drawing.Point(152, 187)
        Me.btnConfImp.Name = "btnConfImp"
        Me.btnConfImp.Size = New System.Drawing.Size(15, 24)
        Me.btnConfImp.TabIndex = 115
        Me.btnConfImp.UseVisualStyleBackColor = True
        '
        'btnEliminar
        '
        Me.btnEliminar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEliminar.Image = My.Resources.Resources.prohibitivo
        Me.btnEliminar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnEliminar.Location = New System.Drawing.Point(670, 187)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(85, 26)
        Me.btnEliminar.TabIndex = 115
        Me.btnEliminar.Text = "Eliminar"
        Me.btnEliminar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEliminar.UseVisualStyleBackColor = True
        '
        'bpgrBusqueda
        '
        Me.bpgrBusqueda.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bpgrBusqueda.Location = New System.Drawing.Point(5, 171)
        Me.bpgrBusqueda.Margin = New System.Windows.Forms.Padding(0)
        Me.bpgrBusqueda.MarqueeAnimationSpeed = 10
        Me.bpgrBusqueda.Maximum = 0
        Me.bpgrBusqueda.Name = "bpgrBusqueda"
        Me.bpgrBusqueda.Size = New System.Drawing.Size(752, 10)
        Me.bpgrBusqueda.TabIndex = 114
        '
        'btnAbrir
        '
        Me.btnAbrir.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAbrir.Image = My.Resources.Resources.doc_preview1
        Me.btnAbrir.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAbrir.Location = New System.Drawing.Point(568, 187)
        Me.btnAbrir.Name = "btnAbrir"
        Me.btnAbrir.Size = New System.Drawing.Size(86, 26)
        Me.btnAbrir.TabIndex = 92
        Me.btnAbrir.Text = "Abrir"
        Me.btnAbrir.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAbrir.UseVisualStyleBackColor = True
        '
        'btnRecuperarFacturasERP
        '
        Me.btnRecuperarFacturasERP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRecuperarFacturasERP.Image = My.Resources.Resources.folder_in
        Me.btnRecuperarFacturasERP.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRecuperarFacturasERP.Location = New System.Drawing.Point(5, 187)
        Me.btnRecuperarFacturasERP.Name = "btnRecuperarFacturasERP"
        Me.btnRecuperarFacturasERP.Size = New System.Drawing.Size(146, 24)
        Me.btnRecuperarFacturasERP.TabIndex = 111
        Me.btnRecuperarFacturasERP.Text = "Importar facturas"
        Me.btnRecuperarFacturasERP.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnRecuperarFacturasERP.UseVisualStyleBackColor = True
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
        Me.dgvFactAbiertas.Size = New System.Drawing.Size(753, 153)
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
        Me.lbFactNoVerificadas.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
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
        Me.ShapeContainer3.Size = New System.Drawing.Size(760, 217)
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
        Me.pnPeriodos.BackColor = System.Drawing.Color.White
        Me.pnPeriodos.Controls.Add(Me.bEliminarPeriodo)
        Me.pnPeriodos.Controls.Add(Me.cbAbiertas)
        Me.pnPeriodos.Controls.Add(Me.cbCerradas)
        Me.pnPeriodos.Controls.Add(Me.cbSemi)
        Me.pnPeriodos.Controls.Add(Me.firmarPeriodo)
        Me.pnPeriodos.Controls.Add(Me.btnExportarPeriodosAbiertosCSV)
        Me.pnPeriodos.Controls.Add(Me.dgvPeriodos)
        Me.pnPeriodos.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnPeriodos.Location = New System.Drawing.Point(5, 87)
        Me.pnPeriodos.Name = "pnPeriodos"
        Me.pnPeriodos.Size = New System.Drawing.Size(761, 318)
        Me.pnPeriodos.TabIndex = 112
        '
        'bEliminarPeriodo
        '
        Me.bEliminarPeriodo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bEliminarPeriodo.Image = My.Resources.Resources.cancelar
        Me.bEliminarPeriodo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.bEliminarPeriodo.Location = New System.Drawing.Point(272, 288)
        Me.bEliminarPeriodo.Name = "bEliminarPeriodo"
        Me.bEliminarPeriodo.Size = New System.Drawing.Size(135, 26)
        Me.bEliminarPeriodo.TabIndex = 120
        Me.bEliminarPeriodo.Text = "Eliminar Período"
        Me.bEliminarPeriodo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.bEliminarPeriodo.UseVisualStyleBackColor = True
        '
        'cbAbiertas
        '
        Me.cbAbiertas.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbAbiertas.AutoSize = True
        Me.cbAbiertas.Checked = True
        Me.cbAbiertas.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbAbiertas.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cbAbiertas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbAbiertas.Location = New System.Drawing.Point(647, 293)
        Me.cbAbiertas.Name = "cbAbiertas"
        Me.cbAbiertas.Size = New System.Drawing.Size(108, 19)
        Me.cbAbiertas.TabIndex = 119
        Me.cbAbiertas.Text = "Ver Abiertas"
        Me.cbAbiertas.UseVisualStyleBackColor = True
        '
        'cbCerradas
        '
        Me.cbCerradas.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbCerradas.AutoSize = True
        Me.cbCerradas.Checked = True
        Me.cbCerradas.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbCerradas.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cbCerradas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbCerradas.Location = New System.Drawing.Point(527, 293)
        Me.cbCerradas.Name = "cbCerradas"
        Me.cbCerradas.Size = New System.Drawing.Size(114, 19)
        Me.cbCerradas.TabIndex = 118
        Me.cbCerradas.Text = "Ver Cerradas"
        Me.cbCerradas.UseVisualStyleBackColor = True
        '
        'cbSemi
        '
        Me.cbSemi.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbSemi.AutoSize = True
        Me.cbSemi.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cbSemi.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbSemi.Location = New System.Drawing.Point(413, 293)
        Me.cbSemi.Name = "cbSemi"
        Me.cbSemi.Size = New System.Drawing.Size(112, 19)
        Me.cbSemi.TabIndex = 117
        Me.cbSemi.Text = "Ver Parciales"
        Me.cbSemi.UseVisualStyleBackColor = True
        '
        'firmarPeriodo
        '
        Me.firmarPeriodo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.firmarPeriodo.Image = My.Resources.Resources.certificar01
        Me.firmarPeriodo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.firmarPeriodo.Location = New System.Drawing.Point(142, 288)
        Me.firmarPeriodo.Name = "firmarPeriodo"
        Me.firmarPeriodo.Size = New System.Drawing.Size(124, 26)
        Me.firmarPeriodo.TabIndex = 116
        Me.firmarPeriodo.Text = "Firmar Período"
        Me.firmarPeriodo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.firmarPeriodo.UseVisualStyleBackColor = True
        '
        'btnExportarPeriodosAbiertosCSV
        '
        Me.btnExportarPeriodosAbiertosCSV.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnExportarPeriodosAbiertosCSV.Image = My.Resources.Resources.excel
        Me.btnExportarPeriodosAbiertosCSV.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnExportarPeriodosAbiertosCSV.Location = New System.Drawing.Point(5, 288)
        Me.btnExportarPeriodosAbiertosCSV.Name = "btnExportarPeriodosAbiertosCSV"
        Me.btnExportarPeriodosAbiertosCSV.Size = New System.Drawing.Size(131, 26)
        Me.btnExportarPeriodosAbiertosCSV.TabIndex = 114
        Me.btnExportarPeriodosAbiertosCSV.Text = "Exportar a CSV"
        Me.btnExportarPeriodosAbiertosCSV.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnExportarPeriodosAbiertosCSV.UseVisualStyleBackColor = True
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
        Me.dgvPeriodos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cPeriodos, Me.cTotal, Me.cFactNoVerificadas, Me.cEstado, Me.cOpcion})
        Me.dgvPeriodos.GridColor = System.Drawing.SystemColors.Control
        Me.dgvPeriodos.Location = New System.Drawing.Point(0, 0)
        Me.dgvPeriodos.Name = "dgvPeriodos"
        Me.dgvPeriodos.ReadOnly = True
        Me.dgvPeriodos.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvPeriodos.RowHeadersVisible = False
        Me.dgvPeriodos.Size = New System.Drawing.Size(760, 283)
        Me.dgvPeriodos.TabIndex = 112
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
        'cEstado
        '
        Me.cEstado.FillWeight = 116.5116!
        Me.cEstado.HeaderText = "Estado"
        Me.cEstado.Name = "cEstado"
        Me.cEstado.ReadOnly = True
        Me.cEstado.Visible = False
        '
        'cOpcion
        '
        Me.cOpcion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.cOpcion.HeaderText = ""
        Me.cOpcion.Name = "cOpcion"
        Me.cOpcion.ReadOnly = True
        Me.cOpcion.Width = 25
        '
        'rtBInfo
        '
        Me.rtBInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rtBInfo.BackColor = System.Drawing.SystemColors.Info
        Me.rtBInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtBInfo.Location = New System.Drawing.Point(8, 12)
        Me.rtBInfo.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.rtBInfo.Name = "rtBInfo"
        Me.rtBInfo.ReadOnly = True
        Me.rtBInfo.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtBInfo.ShowSelectionMargin = True
        Me.rtBInfo.Size = New System.Drawing.Size(158, 641)
        Me.rtBInfo.TabIndex = 109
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
        Me.bordeInfo.Size = New System.Drawing.Size(160, 542)
        '
        'btnDesplazamiento
        '
        Me.btnDesplazamiento.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDesplazamiento.Cursor = System.Windows.Forms.Cursors.VSplit
        Me.btnDesplazamiento.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDesplazamiento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.btnDesplazamiento.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnDesplazamiento.Location = New System.Drawing.Point(169, 9)
        Me.btnDesplazamiento.Margin = New System.Windows.Forms.Padding(0)
        Me.btnDesplazamiento.Name = "btnDesplazamiento"
        Me.btnDesplazamiento.Size = New System.Drawing.Size(7, 602)
        Me.btnDesplazamiento.TabIndex = 110
        Me.btnDesplazamiento.UseVisualStyleBackColor = True
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeInfo})
        Me.ShapeContainer1.Size = New System.Drawing.Size(782, 566)
        Me.ShapeContainer1.TabIndex = 56
        Me.ShapeContainer1.TabStop = False
        '
        'FrmGestionPeriodosCerrados
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(954, 670)
        Me.Controls.Add(Me.pnDisplay)
        Me.Controls.Add(Me.rtBInfo)
        Me.Controls.Add(Me.btnDesplazamiento)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(804, 608)
        Me.Name = "FrmGestionPeriodosCerrados"
        Me.Text = "DigiFactIn Gestión de Períodos Cerrados"
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cnMenuImportar.ResumeLayout(False)
        Me.pnDisplay.ResumeLayout(False)
        Me.pnDisplay.PerformLayout()
        Me.pnFacturas.ResumeLayout(False)
        Me.pnFacturas.PerformLayout()
        CType(Me.dgvFactAbiertas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnPeriodos.ResumeLayout(False)
        Me.pnPeriodos.PerformLayout()
        CType(Me.dgvPeriodos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tsmnControlDuplicados As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents PctAyuda As System.Windows.Forms.PictureBox
    Friend WithEvents cmbCuentasExplotacion As System.Windows.Forms.ComboBox
    Friend WithEvents lbCuentasExplotacon As System.Windows.Forms.Label
    Friend WithEvents cnMenuImportar As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents pnDisplay As System.Windows.Forms.Panel
    Friend WithEvents btnDesplazamiento2 As System.Windows.Forms.Button
    Friend WithEvents pnFacturas As System.Windows.Forms.Panel
    Friend WithEvents btnConfImp As System.Windows.Forms.Button
    Friend WithEvents bpgrBusqueda As System.Windows.Forms.ProgressBar
    Friend WithEvents btnRecuperarFacturasERP As System.Windows.Forms.Button
    Friend WithEvents btnAbrir As System.Windows.Forms.Button
    Friend WithEvents dgvFactAbiertas As System.Windows.Forms.DataGridView
    Friend WithEvents cNuFactura As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cFecha As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cProveedor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cVerificada As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents cOpciones As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents lbFactNoVerificadas As System.Windows.Forms.Label
    Private WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents bordeFactNoVer As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents pnPeriodos As System.Windows.Forms.Panel
    Friend WithEvents rtBInfo As System.Windows.Forms.RichTextBox
    Private WithEvents bordeInfo As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents btnDesplazamiento As System.Windows.Forms.Button
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents cmbTipoDocumento As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnExportarPeriodosAbiertosCSV As System.Windows.Forms.Button
    Friend WithEvents dgvPeriodos As System.Windows.Forms.DataGridView
    Friend WithEvents cPeriodos As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cTotal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cFactNoVerificadas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cEstado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cOpcion As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents firmarPeriodo As System.Windows.Forms.Button
    Friend WithEvents cbAbiertas As CheckBox
    Friend WithEvents cbCerradas As CheckBox
    Friend WithEvents cbSemi As CheckBox
    Friend WithEvents btnEliminar As Button
    Friend WithEvents bEliminarPeriodo As Button
End Class
