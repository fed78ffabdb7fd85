<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmBusquedaAvanzada
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As PowerPacks.ShapeContainer)

        If AShapeContainer IsNot Nothing Then
            If AShapeContainer.Shapes IsNot Nothing Then
                Dim liste As New List(Of PowerPacks.Shape)
                For Each shape As PowerPacks.Shape In AShapeContainer.Shapes
                    liste.Add(shape)
                Next

                AShapeContainer.Shapes.Clear()
                AShapeContainer.Shapes.Dispose()

                For Each shape As PowerPacks.Shape In liste
                    shape.Dispose()
                Next
            End If
            AShapeContainer.Dispose()
        End If
    End Sub
    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBusquedaAvanzada))
        Me.bordeInfo = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.rtBInfo = New System.Windows.Forms.RichTextBox()
        Me.btnDesplazamiento = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comboProveedorNombre = New System.Windows.Forms.ComboBox()
        Me.pnResultados = New System.Windows.Forms.Panel()
        Me.dgvResultados = New System.Windows.Forms.DataGridView()
        Me.CuentaExplotacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.periodo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.estado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.proveedor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TipoDocumento = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NumeroDocumento = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FechaFactura = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmAsignacion = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.bpgrBusqueda = New System.Windows.Forms.ProgressBar()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.lbCuentasExplotacon = New System.Windows.Forms.Label()
        Me.cmbCuentasExplotacion = New System.Windows.Forms.ComboBox()
        Me.ComboProveedor = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtNumeroFactura = New System.Windows.Forms.TextBox()
        Me.btnLimpiarCExplotacion = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ComboTipoDocumento = New System.Windows.Forms.ComboBox()
        Me.btnLimpiarProveedor = New System.Windows.Forms.Button()
        Me.btnLimpiarTipoDoc = New System.Windows.Forms.Button()
        Me.PctAyuda = New System.Windows.Forms.PictureBox()
        Me.OpcionesAv = New System.Windows.Forms.Button()
        Me.lbNuResult = New System.Windows.Forms.Label()
        Me.lbCoincidencias = New System.Windows.Forms.Label()
        Me.btnAbrir = New System.Windows.Forms.Button()
        Me.btnEliminar = New System.Windows.Forms.Button()
        Me.pnOpcionesAv = New System.Windows.Forms.Panel()
        Me.chkNoRecargarBusqueda = New System.Windows.Forms.CheckBox()
        Me.btnLimpiarCentroAdm = New System.Windows.Forms.Button()
        Me.cmbCentroAdm = New System.Windows.Forms.ComboBox()
        Me.lbCentroAdm = New System.Windows.Forms.Label()
        Me.tbTipoIva = New System.Windows.Forms.TextBox()
        Me.txtNRegistroIVA = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtHastaTotal = New System.Windows.Forms.TextBox()
        Me.txtDesdeTotal = New System.Windows.Forms.TextBox()
        Me.ChkTotal = New System.Windows.Forms.CheckBox()
        Me.dtpHastaFecha = New System.Windows.Forms.DateTimePicker()
        Me.dtpDesdeFecha = New System.Windows.Forms.DateTimePicker()
        Me.chkFecha = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtHastaBI = New System.Windows.Forms.TextBox()
        Me.txtDesdeBI = New System.Windows.Forms.TextBox()
        Me.chkBaseImponible = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtHastaIVA = New System.Windows.Forms.TextBox()
        Me.txtDesdeIVA = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmbPeriodoTributario = New System.Windows.Forms.ComboBox()
        Me.chkImporteIVA = New System.Windows.Forms.CheckBox()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.RectangleShape1 = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.bordeFecha = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.BordeTotal = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.bordeOpcionesAvanzadas = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.bordeBaseImponible = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.BordeImporteIva = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.lbTipoIva = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pctDetenerBusqueda = New System.Windows.Forms.PictureBox()
        Me.pnDisplay = New System.Windows.Forms.Panel()
        Me.btnEnviarPlug = New System.Windows.Forms.Button()
        Me.btnMostrarCSV = New System.Windows.Forms.Button()
        Me.btnNombreNif = New System.Windows.Forms.Button()
        Me.lbNombreNif = New System.Windows.Forms.Label()
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.rctNombreNif = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.lnSeparacion = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.ctMenuXNif = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmnPorNombre = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnResultados.SuspendLayout()
        CType(Me.dgvResultados, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnOpcionesAv.SuspendLayout()
        CType(Me.pctDetenerBusqueda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnDisplay.SuspendLayout()
        Me.ctMenuXNif.SuspendLayout()
        Me.SuspendLayout()
        '
        'bordeInfo
        '
        Me.bordeInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bordeInfo.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Me.bordeInfo.BorderStyle = System.Drawing.Drawing2D.DashStyle.DashDot
        Me.bordeInfo.Location = New System.Drawing.Point(8, 8)
        Me.bordeInfo.Name = "RectangleShape1"
        Me.bordeInfo.Size = New System.Drawing.Size(160, 556)
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeInfo})
        Me.ShapeContainer1.Size = New System.Drawing.Size(782, 580)
        Me.ShapeContainer1.TabIndex = 0
        Me.ShapeContainer1.TabStop = False
        '
        'rtBInfo
        '
        Me.rtBInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rtBInfo.BackColor = System.Drawing.SystemColors.Info
        Me.rtBInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtBInfo.Location = New System.Drawing.Point(9, 9)
        Me.rtBInfo.Name = "rtBInfo"
        Me.rtBInfo.ReadOnly = True
        Me.rtBInfo.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtBInfo.ShowSelectionMargin = True
        Me.rtBInfo.Size = New System.Drawing.Size(158, 554)
        Me.rtBInfo.TabIndex = 54
        Me.rtBInfo.Text = ""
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
        Me.btnDesplazamiento.Size = New System.Drawing.Size(7, 560)
        Me.btnDesplazamiento.TabIndex = 106
        Me.btnDesplazamiento.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(4, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 14)
        Me.Label3.TabIndex = 44
        Me.Label3.Text = "Prov."
        '
        'comboProveedorNombre
        '
        Me.comboProveedorNombre.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboProveedorNombre.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.comboProveedorNombre.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.comboProveedorNombre.Enabled = False
        Me.comboProveedorNombre.FormattingEnabled = True
        Me.comboProveedorNombre.Location = New System.Drawing.Point(123, 81)
        Me.comboProveedorNombre.Name = "comboProveedorNombre"
        Me.comboProveedorNombre.Size = New System.Drawing.Size(367, 22)
        Me.comboProveedorNombre.Sorted = True
        Me.comboProveedorNombre.TabIndex = 90
        Me.comboProveedorNombre.Visible = False
        '
        'pnResultados
        '
        Me.pnResultados.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnResultados.Controls.Add(Me.dgvResultados)
        Me.pnResultados.Controls.Add(Me.bpgrBusqueda)
        Me.pnResultados.Controls.Add(Me.btnBuscar)
        Me.pnResultados.Location = New System.Drawing.Point(2, 152)
        Me.pnResultados.Name = "pnResultados"
        Me.pnResultados.Size = New System.Drawing.Size(598, 422)
        Me.pnResultados.TabIndex = 80
        '
        'dgvResultados
        '
        Me.dgvResultados.AllowUserToAddRows = False
        Me.dgvResultados.AllowUserToDeleteRows = False
        Me.dgvResultados.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvResultados.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvResultados.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvResultados.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.CuentaExplotacion, Me.periodo, Me.estado, Me.proveedor, Me.TipoDocumento, Me.NumeroDocumento, Me.FechaFactura, Me.clmAsignacion})
        Me.dgvResultados.Location = New System.Drawing.Point(5, 28)
        Me.dgvResultados.Name = "dgvResultados"
        Me.dgvResultados.ReadOnly = True
        Me.dgvResultados.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvResultados.RowHeadersVisible = False
        Me.dgvResultados.Size = New System.Drawing.Size(587, 308)
        Me.dgvResultados.TabIndex = 63
        '
        'CuentaExplotacion
        '
        Me.CuentaExplotacion.HeaderText = "Cuenta Explotación"
        Me.CuentaExplotacion.Name = "CuentaExplotacion"
        Me.CuentaExplotacion.ReadOnly = True
        '
        'periodo
        '
        Me.periodo.HeaderText = "Período"
        Me.periodo.Name = "periodo"
        Me.periodo.ReadOnly = True
        '
        'estado
        '
        Me.estado.HeaderText = "Estado"
        Me.estado.Name = "estado"
        Me.estado.ReadOnly = True
        '
        'proveedor
        '
        Me.proveedor.HeaderText = "Proveedor"
        Me.proveedor.Name = "proveedor"
        Me.proveedor.ReadOnly = True
        '
        'TipoDocumento
        '
        Me.TipoDocumento.HeaderText = "Tipo Documento"
        Me.TipoDocumento.Name = "TipoDocumento"
        Me.TipoDocumento.ReadOnly = True
        '
        'NumeroDocumento
        '
        Me.NumeroDocumento.HeaderText = "Número Documento"
        Me.NumeroDocumento.Name = "NumeroDocumento"
        Me.NumeroDocumento.ReadOnly = True
        '
        'FechaFactura
        '
        Me.FechaFactura.HeaderText = "Fecha Factura"
        Me.FechaFactura.Name = "FechaFactura"
        Me.FechaFactura.ReadOnly = True
        '
        'clmAsignacion
        '
        Me.clmAsignacion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.clmAsignacion.FalseValue = ""
        Me.clmAsignacion.HeaderText = ""
        Me.clmAsignacion.IndeterminateValue = ""
        Me.clmAsignacion.Name = "clmAsignacion"
        Me.clmAsignacion.ReadOnly = True
        Me.clmAsignacion.TrueValue = ""
        Me.clmAsignacion.Width = 25
        '
        'bpgrBusqueda
        '
        Me.bpgrBusqueda.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bpgrBusqueda.Location = New System.Drawing.Point(5, 391)
        Me.bpgrBusqueda.Margin = New System.Windows.Forms.Padding(0)
        Me.bpgrBusqueda.MarqueeAnimationSpeed = 10
        Me.bpgrBusqueda.Maximum = 0
        Me.bpgrBusqueda.Name = "bpgrBusqueda"
        Me.bpgrBusqueda.Size = New System.Drawing.Size(586, 10)
        Me.bpgrBusqueda.TabIndex = 62
        '
        'btnBuscar
        '
        Me.btnBuscar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBuscar.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBuscar.Image = Global.PriviTix.My.Resources.Resources.find
        Me.btnBuscar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnBuscar.Location = New System.Drawing.Point(494, 0)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(99, 25)
        Me.btnBuscar.TabIndex = 53
        Me.btnBuscar.Text = "&Buscar"
        Me.btnBuscar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'lbCuentasExplotacon
        '
        Me.lbCuentasExplotacon.AutoSize = True
        Me.lbCuentasExplotacon.BackColor = System.Drawing.Color.Transparent
        Me.lbCuentasExplotacon.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbCuentasExplotacon.Location = New System.Drawing.Point(3, 12)
        Me.lbCuentasExplotacon.Name = "lbCuentasExplotacon"
        Me.lbCuentasExplotacon.Size = New System.Drawing.Size(149, 14)
        Me.lbCuentasExplotacon.TabIndex = 45
        Me.lbCuentasExplotacon.Text = "Cuenta de Explotación"
        '
        'cmbCuentasExplotacion
        '
        Me.cmbCuentasExplotacion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCuentasExplotacion.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbCuentasExplotacion.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbCuentasExplotacion.FormattingEnabled = True
        Me.cmbCuentasExplotacion.Location = New System.Drawing.Point(153, 9)
        Me.cmbCuentasExplotacion.Name = "cmbCuentasExplotacion"
        Me.cmbCuentasExplotacion.Size = New System.Drawing.Size(337, 22)
        Me.cmbCuentasExplotacion.Sorted = True
        Me.cmbCuentasExplotacion.TabIndex = 46
        '
        'ComboProveedor
        '
        Me.ComboProveedor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboProveedor.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ComboProveedor.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ComboProveedor.FormattingEnabled = True
        Me.ComboProveedor.Location = New System.Drawing.Point(123, 81)
        Me.ComboProveedor.Name = "ComboProveedor"
        Me.ComboProveedor.Size = New System.Drawing.Size(367, 22)
        Me.ComboProveedor.Sorted = True
        Me.ComboProveedor.TabIndex = 43
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label8.Location = New System.Drawing.Point(4, 56)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(73, 14)
        Me.Label8.TabIndex = 60
        Me.Label8.Text = "Nº Factura"
        '
        'txtNumeroFactura
        '
        Me.txtNumeroFactura.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNumeroFactura.Location = New System.Drawing.Point(123, 53)
        Me.txtNumeroFactura.Name = "txtNumeroFactura"
        Me.txtNumeroFactura.Size = New System.Drawing.Size(367, 22)
        Me.txtNumeroFactura.TabIndex = 61
        '
        'btnLimpiarCExplotacion
        '
        Me.btnLimpiarCExplotacion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLimpiarCExplotacion.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnLimpiarCExplotacion.Location = New System.Drawing.Point(496, 6)
        Me.btnLimpiarCExplotacion.Name = "btnLimpiarCExplotacion"
        Me.btnLimpiarCExplotacion.Size = New System.Drawing.Size(64, 26)
        Me.btnLimpiarCExplotacion.TabIndex = 75
        Me.btnLimpiarCExplotacion.Text = "Limpiar"
        Me.btnLimpiarCExplotacion.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label7.Location = New System.Drawing.Point(4, 112)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(108, 14)
        Me.Label7.TabIndex = 76
        Me.Label7.Text = "Tipo Documento"
        '
        'ComboTipoDocumento
        '
        Me.ComboTipoDocumento.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboTipoDocumento.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ComboTipoDocumento.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ComboTipoDocumento.FormattingEnabled = True
        Me.ComboTipoDocumento.Location = New System.Drawing.Point(123, 109)
        Me.ComboTipoDocumento.Name = "ComboTipoDocumento"
        Me.ComboTipoDocumento.Size = New System.Drawing.Size(367, 22)
        Me.ComboTipoDocumento.Sorted = True
        Me.ComboTipoDocumento.TabIndex = 78
        '
        'btnLimpiarProveedor
        '
        Me.btnLimpiarProveedor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLimpiarProveedor.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnLimpiarProveedor.Location = New System.Drawing.Point(496, 78)
        Me.btnLimpiarProveedor.Name = "btnLimpiarProveedor"
        Me.btnLimpiarProveedor.Size = New System.Drawing.Size(64, 26)
        Me.btnLimpiarProveedor.TabIndex = 81
        Me.btnLimpiarProveedor.Text = "Limpiar"
        Me.btnLimpiarProveedor.UseVisualStyleBackColor = True
        '
        'btnLimpiarTipoDoc
        '
        Me.btnLimpiarTipoDoc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLimpiarTipoDoc.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnLimpiarTipoDoc.Location = New System.Drawing.Point(496, 106)
        Me.btnLimpiarTipoDoc.Name = "btnLimpiarTipoDoc"
        Me.btnLimpiarTipoDoc.Size = New System.Drawing.Size(64, 26)
        Me.btnLimpiarTipoDoc.TabIndex = 82
        Me.btnLimpiarTipoDoc.Text = "Limpiar"
        Me.btnLimpiarTipoDoc.UseVisualStyleBackColor = True
        '
        'PctAyuda
        '
        Me.PctAyuda.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PctAyuda.Image = Global.PriviTix.My.Resources.Resources.Ayuda
        Me.PctAyuda.Location = New System.Drawing.Point(577, 4)
        Me.PctAyuda.Margin = New System.Windows.Forms.Padding(0)
        Me.PctAyuda.Name = "PctAyuda"
        Me.PctAyuda.Size = New System.Drawing.Size(25, 24)
        Me.PctAyuda.TabIndex = 83
        Me.PctAyuda.TabStop = False
        '
        'OpcionesAv
        '
        Me.OpcionesAv.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.OpcionesAv.Location = New System.Drawing.Point(7, 129)
        Me.OpcionesAv.Name = "OpcionesAv"
        Me.OpcionesAv.Size = New System.Drawing.Size(100, 24)
        Me.OpcionesAv.TabIndex = 63
        Me.OpcionesAv.Tag = "0"
        Me.OpcionesAv.Text = "[+] &Opciones"
        Me.OpcionesAv.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.OpcionesAv.UseVisualStyleBackColor = True
        '
        'lbNuResult
        '
        Me.lbNuResult.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbNuResult.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbNuResult.ForeColor = System.Drawing.Color.FromArgb(CType(CType(52, Byte), Integer), CType(CType(52, Byte), Integer), CType(CType(52, Byte), Integer))
        Me.lbNuResult.Location = New System.Drawing.Point(513, 556)
        Me.lbNuResult.Name = "lbNuResult"
        Me.lbNuResult.Size = New System.Drawing.Size(64, 14)
        Me.lbNuResult.TabIndex = 85
        Me.lbNuResult.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbCoincidencias
        '
        Me.lbCoincidencias.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbCoincidencias.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbCoincidencias.ForeColor = System.Drawing.Color.FromArgb(CType(CType(52, Byte), Integer), CType(CType(52, Byte), Integer), CType(CType(52, Byte), Integer))
        Me.lbCoincidencias.Location = New System.Drawing.Point(406, 557)
        Me.lbCoincidencias.Name = "lbCoincidencias"
        Me.lbCoincidencias.Size = New System.Drawing.Size(101, 13)
        Me.lbCoincidencias.TabIndex = 86
        Me.lbCoincidencias.Text = "Coincidencias: "
        Me.lbCoincidencias.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnAbrir
        '
        Me.btnAbrir.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAbrir.Enabled = False
        Me.btnAbrir.Image = Global.PriviTix.My.Resources.Resources.doc_preview1
        Me.btnAbrir.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAbrir.Location = New System.Drawing.Point(416, 491)
        Me.btnAbrir.Margin = New System.Windows.Forms.Padding(0)
        Me.btnAbrir.Name = "btnAbrir"
        Me.btnAbrir.Size = New System.Drawing.Size(90, 26)
        Me.btnAbrir.TabIndex = 87
        Me.btnAbrir.Text = "Abrir"
        Me.btnAbrir.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAbrir.UseVisualStyleBackColor = True
        '
        'btnEliminar
        '
        Me.btnEliminar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEliminar.Enabled = False
        Me.btnEliminar.Image = Global.PriviTix.My.Resources.Resources.prohibitivo
        Me.btnEliminar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnEliminar.Location = New System.Drawing.Point(506, 491)
        Me.btnEliminar.Margin = New System.Windows.Forms.Padding(0)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(85, 26)
        Me.btnEliminar.TabIndex = 88
        Me.btnEliminar.Text = "Eliminar"
        Me.btnEliminar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEliminar.UseVisualStyleBackColor = True
        '
        'pnOpcionesAv
        '
        Me.pnOpcionesAv.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnOpcionesAv.Controls.Add(Me.chkNoRecargarBusqueda)
        Me.pnOpcionesAv.Controls.Add(Me.btnLimpiarCentroAdm)
        Me.pnOpcionesAv.Controls.Add(Me.cmbCentroAdm)
        Me.pnOpcionesAv.Controls.Add(Me.lbCentroAdm)
        Me.pnOpcionesAv.Controls.Add(Me.tbTipoIva)
        Me.pnOpcionesAv.Controls.Add(Me.txtNRegistroIVA)
        Me.pnOpcionesAv.Controls.Add(Me.Label14)
        Me.pnOpcionesAv.Controls.Add(Me.txtHastaTotal)
        Me.pnOpcionesAv.Controls.Add(Me.txtDesdeTotal)
        Me.pnOpcionesAv.Controls.Add(Me.ChkTotal)
        Me.pnOpcionesAv.Controls.Add(Me.dtpHastaFecha)
        Me.pnOpcionesAv.Controls.Add(Me.dtpDesdeFecha)
        Me.pnOpcionesAv.Controls.Add(Me.chkFecha)
        Me.pnOpcionesAv.Controls.Add(Me.Label13)
        Me.pnOpcionesAv.Controls.Add(Me.Label4)
        Me.pnOpcionesAv.Controls.Add(Me.Label12)
        Me.pnOpcionesAv.Controls.Add(Me.Label11)
        Me.pnOpcionesAv.Controls.Add(Me.txtHastaBI)
        Me.pnOpcionesAv.Controls.Add(Me.txtDesdeBI)
        Me.pnOpcionesAv.Controls.Add(Me.chkBaseImponible)
        Me.pnOpcionesAv.Controls.Add(Me.Label6)
        Me.pnOpcionesAv.Controls.Add(Me.Label5)
        Me.pnOpcionesAv.Controls.Add(Me.txtHastaIVA)
        Me.pnOpcionesAv.Controls.Add(Me.txtDesdeIVA)
        Me.pnOpcionesAv.Controls.Add(Me.Label9)
        Me.pnOpcionesAv.Controls.Add(Me.Label10)
        Me.pnOpcionesAv.Controls.Add(Me.cmbPeriodoTributario)
        Me.pnOpcionesAv.Controls.Add(Me.chkImporteIVA)
        Me.pnOpcionesAv.Controls.Add(Me.ShapeContainer2)
        Me.pnOpcionesAv.Controls.Add(Me.lbTipoIva)
        Me.pnOpcionesAv.Controls.Add(Me.Label2)
        Me.pnOpcionesAv.Location = New System.Drawing.Point(0, 152)
        Me.pnOpcionesAv.Name = "pnOpcionesAv"
        Me.pnOpcionesAv.Size = New System.Drawing.Size(605, 200)
        Me.pnOpcionesAv.TabIndex = 74
        Me.pnOpcionesAv.Visible = False
        '
        'chkNoRecargarBusqueda
        '
        Me.chkNoRecargarBusqueda.AutoSize = True
        Me.chkNoRecargarBusqueda.Location = New System.Drawing.Point(13, 169)
        Me.chkNoRecargarBusqueda.Name = "chkNoRecargarBusqueda"
        Me.chkNoRecargarBusqueda.Size = New System.Drawing.Size(395, 18)
        Me.chkNoRecargarBusqueda.TabIndex = 122
        Me.chkNoRecargarBusqueda.Text = "No recargar la búsqueda tras cerrar un documento abierto"
        Me.chkNoRecargarBusqueda.UseVisualStyleBackColor = True
        '
        'btnLimpiarCentroAdm
        '
        Me.btnLimpiarCentroAdm.Enabled = False
        Me.btnLimpiarCentroAdm.Location = New System.Drawing.Point(496, 135)
        Me.btnLimpiarCentroAdm.Name = "btnLimpiarCentroAdm"
        Me.btnLimpiarCentroAdm.Size = New System.Drawing.Size(64, 26)
        Me.btnLimpiarCentroAdm.TabIndex = 121
        Me.btnLimpiarCentroAdm.Text = "Limpiar"
        Me.btnLimpiarCentroAdm.UseVisualStyleBackColor = True
        '
        'cmbCentroAdm
        '
        Me.cmbCentroAdm.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbCentroAdm.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbCentroAdm.Enabled = False
        Me.cmbCentroAdm.FormattingEnabled = True
        Me.cmbCentroAdm.Location = New System.Drawing.Point(159, 137)
        Me.cmbCentroAdm.Name = "cmbCentroAdm"
        Me.cmbCentroAdm.Size = New System.Drawing.Size(331, 22)
        Me.cmbCentroAdm.TabIndex = 120
        '
        'lbCentroAdm
        '
        Me.lbCentroAdm.AutoSize = True
        Me.lbCentroAdm.Enabled = False
        Me.lbCentroAdm.Location = New System.Drawing.Point(14, 140)
        Me.lbCentroAdm.Name = "lbCentroAdm"
        Me.lbCentroAdm.Size = New System.Drawing.Size(143, 14)
        Me.lbCentroAdm.TabIndex = 119
        Me.lbCentroAdm.Text = "Centro Administrativo"
        '
        'tbTipoIva
        '
        Me.tbTipoIva.Location = New System.Drawing.Point(514, 22)
        Me.tbTipoIva.Name = "tbTipoIva"
        Me.tbTipoIva.Size = New System.Drawing.Size(82, 22)
        Me.tbTipoIva.TabIndex = 118
        Me.tbTipoIva.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtNRegistroIVA
        '
        Me.txtNRegistroIVA.Location = New System.Drawing.Point(16, 22)
        Me.txtNRegistroIVA.Name = "txtNRegistroIVA"
        Me.txtNRegistroIVA.Size = New System.Drawing.Size(187, 22)
        Me.txtNRegistroIVA.TabIndex = 91
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label14.Location = New System.Drawing.Point(13, 5)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(112, 14)
        Me.Label14.TabIndex = 117
        Me.Label14.Text = "Número Registro"
        '
        'txtHastaTotal
        '
        Me.txtHastaTotal.Enabled = False
        Me.txtHastaTotal.Location = New System.Drawing.Point(529, 68)
        Me.txtHastaTotal.Name = "txtHastaTotal"
        Me.txtHastaTotal.Size = New System.Drawing.Size(60, 22)
        Me.txtHastaTotal.TabIndex = 111
        Me.txtHastaTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtDesdeTotal
        '
        Me.txtDesdeTotal.Enabled = False
        Me.txtDesdeTotal.Location = New System.Drawing.Point(436, 68)
        Me.txtDesdeTotal.Name = "txtDesdeTotal"
        Me.txtDesdeTotal.Size = New System.Drawing.Size(60, 22)
        Me.txtDesdeTotal.TabIndex = 110
        Me.txtDesdeTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ChkTotal
        '
        Me.ChkTotal.AutoSize = True
        Me.ChkTotal.Location = New System.Drawing.Point(406, 50)
        Me.ChkTotal.Name = "ChkTotal"
        Me.ChkTotal.Size = New System.Drawing.Size(56, 18)
        Me.ChkTotal.TabIndex = 112
        Me.ChkTotal.Text = "Total"
        Me.ChkTotal.UseVisualStyleBackColor = True
        '
        'dtpHastaFecha
        '
        Me.dtpHastaFecha.Enabled = False
        Me.dtpHastaFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpHastaFecha.Location = New System.Drawing.Point(363, 104)
        Me.dtpHastaFecha.Name = "dtpHastaFecha"
        Me.dtpHastaFecha.Size = New System.Drawing.Size(100, 22)
        Me.dtpHastaFecha.TabIndex = 115
        '
        'dtpDesdeFecha
        '
        Me.dtpDesdeFecha.Enabled = False
        Me.dtpDesdeFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDesdeFecha.Location = New System.Drawing.Point(170, 104)
        Me.dtpDesdeFecha.Name = "dtpDesdeFecha"
        Me.dtpDesdeFecha.Size = New System.Drawing.Size(100, 22)
        Me.dtpDesdeFecha.TabIndex = 114
        '
        'chkFecha
        '
        Me.chkFecha.AutoSize = True
        Me.chkFecha.Location = New System.Drawing.Point(13, 107)
        Me.chkFecha.Name = "chkFecha"
        Me.chkFecha.Size = New System.Drawing.Size(63, 18)
        Me.chkFecha.TabIndex = 113
        Me.chkFecha.Text = "Fecha"
        Me.chkFecha.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(310, 71)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(15, 14)
        Me.Label13.TabIndex = 116
        Me.Label13.Text = "A"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(115, 108)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(47, 14)
        Me.Label4.TabIndex = 108
        Me.Label4.Text = "Desde"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(505, 71)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(15, 14)
        Me.Label12.TabIndex = 108
        Me.Label12.Text = "A"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(403, 71)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(24, 14)
        Me.Label11.TabIndex = 109
        Me.Label11.Text = "De"
        '
        'txtHastaBI
        '
        Me.txtHastaBI.Enabled = False
        Me.txtHastaBI.Location = New System.Drawing.Point(139, 68)
        Me.txtHastaBI.Name = "txtHastaBI"
        Me.txtHastaBI.Size = New System.Drawing.Size(60, 22)
        Me.txtHastaBI.TabIndex = 70
        Me.txtHastaBI.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtDesdeBI
        '
        Me.txtDesdeBI.Enabled = False
        Me.txtDesdeBI.Location = New System.Drawing.Point(46, 68)
        Me.txtDesdeBI.Name = "txtDesdeBI"
        Me.txtDesdeBI.Size = New System.Drawing.Size(60, 22)
        Me.txtDesdeBI.TabIndex = 69
        Me.txtDesdeBI.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkBaseImponible
        '
        Me.chkBaseImponible.AutoSize = True
        Me.chkBaseImponible.Location = New System.Drawing.Point(16, 50)
        Me.chkBaseImponible.Name = "chkBaseImponible"
        Me.chkBaseImponible.Size = New System.Drawing.Size(123, 18)
        Me.chkBaseImponible.TabIndex = 68
        Me.chkBaseImponible.Text = "Base Imponible"
        Me.chkBaseImponible.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 71)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(24, 14)
        Me.Label6.TabIndex = 58
        Me.Label6.Text = "De"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(115, 71)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(15, 14)
        Me.Label5.TabIndex = 57
        Me.Label5.Text = "A"
        '
        'txtHastaIVA
        '
        Me.txtHastaIVA.Enabled = False
        Me.txtHastaIVA.Location = New System.Drawing.Point(334, 68)
        Me.txtHastaIVA.Name = "txtHastaIVA"
        Me.txtHastaIVA.Size = New System.Drawing.Size(60, 22)
        Me.txtHastaIVA.TabIndex = 72
        Me.txtHastaIVA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtDesdeIVA
        '
        Me.txtDesdeIVA.Enabled = False
        Me.txtDesdeIVA.Location = New System.Drawing.Point(241, 68)
        Me.txtDesdeIVA.Name = "txtDesdeIVA"
        Me.txtDesdeIVA.Size = New System.Drawing.Size(60, 22)
        Me.txtDesdeIVA.TabIndex = 71
        Me.txtDesdeIVA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(208, 71)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(24, 14)
        Me.Label9.TabIndex = 66
        Me.Label9.Text = "De"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(310, 108)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(44, 14)
        Me.Label10.TabIndex = 65
        Me.Label10.Text = "Hasta"
        '
        'cmbPeriodoTributario
        '
        Me.cmbPeriodoTributario.FormattingEnabled = True
        Me.cmbPeriodoTributario.Location = New System.Drawing.Point(206, 22)
        Me.cmbPeriodoTributario.Name = "cmbPeriodoTributario"
        Me.cmbPeriodoTributario.Size = New System.Drawing.Size(304, 22)
        Me.cmbPeriodoTributario.Sorted = True
        Me.cmbPeriodoTributario.TabIndex = 41
        '
        'chkImporteIVA
        '
        Me.chkImporteIVA.AutoSize = True
        Me.chkImporteIVA.Location = New System.Drawing.Point(211, 50)
        Me.chkImporteIVA.Name = "chkImporteIVA"
        Me.chkImporteIVA.Size = New System.Drawing.Size(101, 18)
        Me.chkImporteIVA.TabIndex = 73
        Me.chkImporteIVA.Text = "Importe IVA"
        Me.chkImporteIVA.UseVisualStyleBackColor = True
        '
        'ShapeContainer2
        '
        Me.ShapeContainer2.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer2.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.RectangleShape1, Me.bordeFecha, Me.BordeTotal, Me.bordeOpcionesAvanzadas, Me.bordeBaseImponible, Me.BordeImporteIva})
        Me.ShapeContainer2.Size = New System.Drawing.Size(605, 200)
        Me.ShapeContainer2.TabIndex = 74
        Me.ShapeContainer2.TabStop = False
        '
        'RectangleShape1
        '
        Me.RectangleShape1.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Me.RectangleShape1.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dash
        Me.RectangleShape1.Location = New System.Drawing.Point(10, 132)
        Me.RectangleShape1.Name = "RectangleShape1"
        Me.RectangleShape1.Size = New System.Drawing.Size(588, 30)
        '
        'bordeFecha
        '
        Me.bordeFecha.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Me.bordeFecha.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dash
        Me.bordeFecha.Location = New System.Drawing.Point(10, 98)
        Me.bordeFecha.Name = "RectangleShape1"
        Me.bordeFecha.Size = New System.Drawing.Size(588, 30)
        '
        'BordeTotal
        '
        Me.BordeTotal.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Me.BordeTotal.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dash
        Me.BordeTotal.Location = New System.Drawing.Point(400, 47)
        Me.BordeTotal.Name = "RectangleShape2"
        Me.BordeTotal.Size = New System.Drawing.Size(198, 48)
        '
        'bordeOpcionesAvanzadas
        '
        Me.bordeOpcionesAvanzadas.BorderColor = System.Drawing.Color.Gray
        Me.bordeOpcionesAvanzadas.BorderStyle = System.Drawing.Drawing2D.DashStyle.DashDot
        Me.bordeOpcionesAvanzadas.FillColor = System.Drawing.Color.LightGray
        Me.bordeOpcionesAvanzadas.Location = New System.Drawing.Point(8, 2)
        Me.bordeOpcionesAvanzadas.Name = "RectangleShape1"
        Me.bordeOpcionesAvanzadas.Size = New System.Drawing.Size(593, 191)
        '
        'bordeBaseImponible
        '
        Me.bordeBaseImponible.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Me.bordeBaseImponible.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dash
        Me.bordeBaseImponible.Location = New System.Drawing.Point(10, 47)
        Me.bordeBaseImponible.Name = "RectangleShape2"
        Me.bordeBaseImponible.Size = New System.Drawing.Size(192, 48)
        '
        'BordeImporteIva
        '
        Me.BordeImporteIva.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Me.BordeImporteIva.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dash
        Me.BordeImporteIva.Location = New System.Drawing.Point(206, 47)
        Me.BordeImporteIva.Name = "RectangleShape3"
        Me.BordeImporteIva.Size = New System.Drawing.Size(190, 48)
        '
        'lbTipoIva
        '
        Me.lbTipoIva.AutoSize = True
        Me.lbTipoIva.BackColor = System.Drawing.Color.Transparent
        Me.lbTipoIva.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbTipoIva.Location = New System.Drawing.Point(518, 5)
        Me.lbTipoIva.Name = "lbTipoIva"
        Me.lbTipoIva.Size = New System.Drawing.Size(78, 14)
        Me.lbTipoIva.TabIndex = 48
        Me.lbTipoIva.Text = "Tipo de IVA"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(203, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(118, 14)
        Me.Label2.TabIndex = 42
        Me.Label2.Text = "Período Tributario"
        '
        'pctDetenerBusqueda
        '
        Me.pctDetenerBusqueda.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pctDetenerBusqueda.Image = CType(resources.GetObject("pctDetenerBusqueda.Image"), System.Drawing.Image)
        Me.pctDetenerBusqueda.Location = New System.Drawing.Point(579, 556)
        Me.pctDetenerBusqueda.Name = "pctDetenerBusqueda"
        Me.pctDetenerBusqueda.Size = New System.Drawing.Size(16, 16)
        Me.pctDetenerBusqueda.TabIndex = 91
        Me.pctDetenerBusqueda.TabStop = False
        Me.pctDetenerBusqueda.Visible = False
        '
        'pnDisplay
        '
        Me.pnDisplay.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnDisplay.Controls.Add(Me.btnEnviarPlug)
        Me.pnDisplay.Controls.Add(Me.btnMostrarCSV)
        Me.pnDisplay.Controls.Add(Me.btnNombreNif)
        Me.pnDisplay.Controls.Add(Me.lbNombreNif)
        Me.pnDisplay.Controls.Add(Me.pctDetenerBusqueda)
        Me.pnDisplay.Controls.Add(Me.pnOpcionesAv)
        Me.pnDisplay.Controls.Add(Me.btnEliminar)
        Me.pnDisplay.Controls.Add(Me.btnAbrir)
        Me.pnDisplay.Controls.Add(Me.lbCoincidencias)
        Me.pnDisplay.Controls.Add(Me.lbNuResult)
        Me.pnDisplay.Controls.Add(Me.OpcionesAv)
        Me.pnDisplay.Controls.Add(Me.PctAyuda)
        Me.pnDisplay.Controls.Add(Me.btnLimpiarTipoDoc)
        Me.pnDisplay.Controls.Add(Me.btnLimpiarProveedor)
        Me.pnDisplay.Controls.Add(Me.ComboTipoDocumento)
        Me.pnDisplay.Controls.Add(Me.Label7)
        Me.pnDisplay.Controls.Add(Me.btnLimpiarCExplotacion)
        Me.pnDisplay.Controls.Add(Me.txtNumeroFactura)
        Me.pnDisplay.Controls.Add(Me.Label8)
        Me.pnDisplay.Controls.Add(Me.ComboProveedor)
        Me.pnDisplay.Controls.Add(Me.cmbCuentasExplotacion)
        Me.pnDisplay.Controls.Add(Me.lbCuentasExplotacon)
        Me.pnDisplay.Controls.Add(Me.ShapeContainer3)
        Me.pnDisplay.Controls.Add(Me.pnResultados)
        Me.pnDisplay.Controls.Add(Me.comboProveedorNombre)
        Me.pnDisplay.Controls.Add(Me.Label3)
        Me.pnDisplay.Location = New System.Drawing.Point(174, 0)
        Me.pnDisplay.Name = "pnDisplay"
        Me.pnDisplay.Size = New System.Drawing.Size(607, 577)
        Me.pnDisplay.TabIndex = 107
        '
        'btnEnviarPlug
        '
        Me.btnEnviarPlug.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEnviarPlug.Enabled = False
        Me.btnEnviarPlug.Image = Global.PriviTix.My.Resources.Resources.dpprjui14
        Me.btnEnviarPlug.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnEnviarPlug.Location = New System.Drawing.Point(416, 517)
        Me.btnEnviarPlug.Margin = New System.Windows.Forms.Padding(0)
        Me.btnEnviarPlug.Name = "btnEnviarPlug"
        Me.btnEnviarPlug.Size = New System.Drawing.Size(175, 26)
        Me.btnEnviarPlug.TabIndex = 111
        Me.btnEnviarPlug.Text = "Enviar a Plugins"
        Me.btnEnviarPlug.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEnviarPlug.UseVisualStyleBackColor = True
        '
        'btnMostrarCSV
        '
        Me.btnMostrarCSV.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMostrarCSV.Enabled = False
        Me.btnMostrarCSV.Image = Global.PriviTix.My.Resources.Resources.excel
        Me.btnMostrarCSV.Location = New System.Drawing.Point(6, 493)
        Me.btnMostrarCSV.Name = "btnMostrarCSV"
        Me.btnMostrarCSV.Size = New System.Drawing.Size(203, 47)
        Me.btnMostrarCSV.TabIndex = 110
        Me.btnMostrarCSV.Text = "Exportar Resultados a CSV"
        Me.btnMostrarCSV.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnMostrarCSV.UseVisualStyleBackColor = True
        '
        'btnNombreNif
        '
        Me.btnNombreNif.BackgroundImage = Global.PriviTix.My.Resources.Resources.bullet_arrow_down
        Me.btnNombreNif.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnNombreNif.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnNombreNif.Location = New System.Drawing.Point(103, 83)
        Me.btnNombreNif.Name = "btnNombreNif"
        Me.btnNombreNif.Size = New System.Drawing.Size(14, 17)
        Me.btnNombreNif.TabIndex = 109
        Me.btnNombreNif.UseVisualStyleBackColor = True
        '
        'lbNombreNif
        '
        Me.lbNombreNif.AutoSize = True
        Me.lbNombreNif.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbNombreNif.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbNombreNif.Location = New System.Drawing.Point(52, 85)
        Me.lbNombreNif.Name = "lbNombreNif"
        Me.lbNombreNif.Size = New System.Drawing.Size(26, 13)
        Me.lbNombreNif.TabIndex = 108
        Me.lbNombreNif.Text = "NIF"
        '
        'ShapeContainer3
        '
        Me.ShapeContainer3.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer3.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer3.Name = "ShapeContainer3"
        Me.ShapeContainer3.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.rctNombreNif, Me.lnSeparacion})
        Me.ShapeContainer3.Size = New System.Drawing.Size(607, 577)
        Me.ShapeContainer3.TabIndex = 84
        Me.ShapeContainer3.TabStop = False
        '
        'rctNombreNif
        '
        Me.rctNombreNif.BorderColor = System.Drawing.Color.Silver
        Me.rctNombreNif.BorderStyle = System.Drawing.Drawing2D.DashStyle.DashDot
        Me.rctNombreNif.Location = New System.Drawing.Point(51, 81)
        Me.rctNombreNif.Name = "RectangleShape1"
        Me.rctNombreNif.Size = New System.Drawing.Size(69, 22)
        '
        'lnSeparacion
        '
        Me.lnSeparacion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnSeparacion.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Me.lnSeparacion.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dash
        Me.lnSeparacion.Name = "LineShape1"
        Me.lnSeparacion.X1 = 9
        Me.lnSeparacion.X2 = 570
        Me.lnSeparacion.Y1 = 42
        Me.lnSeparacion.Y2 = 42
        '
        'ctMenuXNif
        '
        Me.ctMenuXNif.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmnPorNombre})
        Me.ctMenuXNif.Name = "ctMenuXNif"
        Me.ctMenuXNif.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ctMenuXNif.ShowImageMargin = False
        Me.ctMenuXNif.Size = New System.Drawing.Size(115, 26)
        '
        'tsmnPorNombre
        '
        Me.tsmnPorNombre.Name = "tsmnPorNombre"
        Me.tsmnPorNombre.Size = New System.Drawing.Size(114, 22)
        Me.tsmnPorNombre.Text = "Por Nombre"
        '
        'FrmBusquedaAvanzada
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(782, 580)
        Me.Controls.Add(Me.btnDesplazamiento)
        Me.Controls.Add(Me.rtBInfo)
        Me.Controls.Add(Me.pnDisplay)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MinimumSize = New System.Drawing.Size(790, 607)
        Me.Name = "FrmBusquedaAvanzada"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DigiFactIn Búsqueda Documentos"
        Me.pnResultados.ResumeLayout(False)
        CType(Me.dgvResultados, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnOpcionesAv.ResumeLayout(False)
        Me.pnOpcionesAv.PerformLayout()
        CType(Me.pctDetenerBusqueda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnDisplay.ResumeLayout(False)
        Me.pnDisplay.PerformLayout()
        Me.ctMenuXNif.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rtBInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents btnDesplazamiento As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comboProveedorNombre As System.Windows.Forms.ComboBox
    Friend WithEvents pnResultados As System.Windows.Forms.Panel
    Friend WithEvents dgvResultados As System.Windows.Forms.DataGridView
    Friend WithEvents CuentaExplotacion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents periodo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents estado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents proveedor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TipoDocumento As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NumeroDocumento As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FechaFactura As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmAsignacion As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents bpgrBusqueda As System.Windows.Forms.ProgressBar
    Friend WithEvents btnBuscar As System.Windows.Forms.Button
    Friend WithEvents lbCuentasExplotacon As System.Windows.Forms.Label
    Friend WithEvents cmbCuentasExplotacion As System.Windows.Forms.ComboBox
    Friend WithEvents ComboProveedor As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtNumeroFactura As System.Windows.Forms.TextBox
    Friend WithEvents btnLimpiarCExplotacion As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ComboTipoDocumento As System.Windows.Forms.ComboBox
    Friend WithEvents btnLimpiarProveedor As System.Windows.Forms.Button
    Friend WithEvents btnLimpiarTipoDoc As System.Windows.Forms.Button
    Friend WithEvents PctAyuda As System.Windows.Forms.PictureBox
    Friend WithEvents OpcionesAv As System.Windows.Forms.Button
    Friend WithEvents lbNuResult As System.Windows.Forms.Label
    Friend WithEvents lbCoincidencias As System.Windows.Forms.Label
    Friend WithEvents btnAbrir As System.Windows.Forms.Button
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Friend WithEvents pnOpcionesAv As System.Windows.Forms.Panel
    Friend WithEvents txtNRegistroIVA As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtHastaTotal As System.Windows.Forms.TextBox
    Friend WithEvents txtDesdeTotal As System.Windows.Forms.TextBox
    Friend WithEvents ChkTotal As System.Windows.Forms.CheckBox
    Friend WithEvents dtpHastaFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpDesdeFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkFecha As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtHastaBI As System.Windows.Forms.TextBox
    Friend WithEvents txtDesdeBI As System.Windows.Forms.TextBox
    Friend WithEvents chkBaseImponible As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtHastaIVA As System.Windows.Forms.TextBox
    Friend WithEvents txtDesdeIVA As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmbPeriodoTributario As System.Windows.Forms.ComboBox
    Friend WithEvents chkImporteIVA As System.Windows.Forms.CheckBox
    Friend WithEvents lbTipoIva As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pctDetenerBusqueda As System.Windows.Forms.PictureBox
    Friend WithEvents pnDisplay As System.Windows.Forms.Panel
    Friend WithEvents btnNombreNif As System.Windows.Forms.Button
    Friend WithEvents lbNombreNif As System.Windows.Forms.Label
    Friend WithEvents ctMenuXNif As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmnPorNombre As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnMostrarCSV As System.Windows.Forms.Button
    Friend WithEvents tbTipoIva As System.Windows.Forms.TextBox
    Friend WithEvents btnEnviarPlug As System.Windows.Forms.Button
    Friend WithEvents lbCentroAdm As System.Windows.Forms.Label
    Friend WithEvents cmbCentroAdm As System.Windows.Forms.ComboBox
    Friend WithEvents btnLimpiarCentroAdm As System.Windows.Forms.Button
    Friend WithEvents chkNoRecargarBusqueda As System.Windows.Forms.CheckBox
    Private WithEvents bordeInfo As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents bordeFecha As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents BordeTotal As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents bordeOpcionesAvanzadas As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents bordeBaseImponible As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents BordeImporteIva As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents lnSeparacion As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents rctNombreNif As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents RectangleShape1 As Microsoft.VisualBasic.PowerPacks.RectangleShape
End Class
