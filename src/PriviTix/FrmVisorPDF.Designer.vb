<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmVisorPDF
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

                Dim shapes = New List(Of PowerPacks.Shape)

                For Each shape In AShapeContainer.Shapes
                    shapes.Add(shape)
                Next

                AShapeContainer.Shapes.Clear()
                AShapeContainer.Shapes.Dispose()

                For Each shape In shapes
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmVisorPDF))
        Me.btnEdCuentas = New System.Windows.Forms.Button()
        Me.cmbCuentasExplotacion = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnEdProveedor = New System.Windows.Forms.Button()
        Me.ComboProveedor = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pnZonas = New System.Windows.Forms.Panel()
        Me.RectangleShape2 = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.bordeInfo = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.cnMenuDato = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmnAmpliar = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnBorrar = New System.Windows.Forms.ToolStripMenuItem()
        Me.rtBInfo = New System.Windows.Forms.RichTextBox()
        Me.btnDesplazamiento = New System.Windows.Forms.Button()
        Me.pnDisplay = New System.Windows.Forms.Panel()
        Me.pdfViewerNew = New System.Windows.Forms.WebBrowser()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.bordeCntrlEdit = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.barraEstado = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PctAyuda = New System.Windows.Forms.PictureBox()
        Me.lbRefHomologación = New System.Windows.Forms.Label()
        Me.btnMetadatos = New System.Windows.Forms.Button()
        Me.btnRegistroPlugins = New System.Windows.Forms.Button()
        Me.cnMenuProveedor = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmnMostrarPorNIF = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnMasProv = New System.Windows.Forms.Button()
        Me.cmbCuentasExplotacionNIF = New System.Windows.Forms.ComboBox()
        Me.cmbProveedorNIF = New System.Windows.Forms.ComboBox()
        Me.cnMenuDato.SuspendLayout()
        Me.pnDisplay.SuspendLayout()
        Me.barraEstado.SuspendLayout()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cnMenuProveedor.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnEdCuentas
        '
        Me.btnEdCuentas.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdCuentas.Image = CType(resources.GetObject("btnEdCuentas.Image"), System.Drawing.Image)
        Me.btnEdCuentas.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnEdCuentas.Location = New System.Drawing.Point(749, 50)
        Me.btnEdCuentas.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnEdCuentas.Name = "btnEdCuentas"
        Me.btnEdCuentas.Size = New System.Drawing.Size(25, 25)
        Me.btnEdCuentas.TabIndex = 26
        Me.btnEdCuentas.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEdCuentas.UseVisualStyleBackColor = True
        '
        'cmbCuentasExplotacion
        '
        Me.cmbCuentasExplotacion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCuentasExplotacion.BackColor = System.Drawing.SystemColors.Window
        Me.cmbCuentasExplotacion.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbCuentasExplotacion.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbCuentasExplotacion.Location = New System.Drawing.Point(508, 52)
        Me.cmbCuentasExplotacion.Margin = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.cmbCuentasExplotacion.Name = "cmbCuentasExplotacion"
        Me.cmbCuentasExplotacion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbCuentasExplotacion.Size = New System.Drawing.Size(237, 22)
        Me.cmbCuentasExplotacion.Sorted = True
        Me.cmbCuentasExplotacion.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(510, 35)
        Me.Label4.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(129, 14)
        Me.Label4.TabIndex = C_TOP_PNZONAS
        Me.Label4.Text = "Cuenta E&xplotación"
        '
        'btnEdProveedor
        '
        Me.btnEdProveedor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdProveedor.Image = CType(resources.GetObject("btnEdProveedor.Image"), System.Drawing.Image)
        Me.btnEdProveedor.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnEdProveedor.Location = New System.Drawing.Point(749, 92)
        Me.btnEdProveedor.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnEdProveedor.Name = "btnEdProveedor"
        Me.btnEdProveedor.Size = New System.Drawing.Size(25, 25)
        Me.btnEdProveedor.TabIndex = 28
        Me.btnEdProveedor.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEdProveedor.UseVisualStyleBackColor = True
        '
        'ComboProveedor
        '
        Me.ComboProveedor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboProveedor.BackColor = System.Drawing.SystemColors.Window
        Me.ComboProveedor.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboProveedor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboProveedor.Location = New System.Drawing.Point(508, 94)
        Me.ComboProveedor.Margin = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.ComboProveedor.Name = "ComboProveedor"
        Me.ComboProveedor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboProveedor.Size = New System.Drawing.Size(237, 22)
        Me.ComboProveedor.Sorted = True
        Me.ComboProveedor.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(510, 77)
        Me.Label2.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 14)
        Me.Label2.TabIndex = 32
        Me.Label2.Text = "Pro&veedor"
        '
        'pnZonas
        '
        Me.pnZonas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnZonas.AutoScroll = True
        Me.pnZonas.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnZonas.Location = New System.Drawing.Point(508, 122)
        Me.pnZonas.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.pnZonas.Name = "pnZonas"
        Me.pnZonas.Size = New System.Drawing.Size(267, 338)
        Me.pnZonas.TabIndex = 2
        '
        'RectangleShape2
        '
        Me.RectangleShape2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RectangleShape2.BorderStyle = System.Drawing.Drawing2D.DashStyle.DashDot
        Me.RectangleShape2.Location = New System.Drawing.Point(507, 121)
        Me.RectangleShape2.Name = "RectangleShape2"
        Me.RectangleShape2.Size = New System.Drawing.Size(268, 339)
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeInfo, Me.RectangleShape2})
        Me.ShapeContainer1.Size = New System.Drawing.Size(780, 575)
        Me.ShapeContainer1.TabIndex = 34
        Me.ShapeContainer1.TabStop = False
        '
        'bordeInfo
        '
        Me.bordeInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bordeInfo.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Me.bordeInfo.BorderStyle = System.Drawing.Drawing2D.DashStyle.DashDot
        Me.bordeInfo.Location = New System.Drawing.Point(4, 13)
        Me.bordeInfo.Name = "bordeInfo"
        Me.bordeInfo.Size = New System.Drawing.Size(156, 535)
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnCancelar.Image = Global.PriviTix.My.Resources.Resources.cancelar
        Me.btnCancelar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancelar.Location = New System.Drawing.Point(690, 523)
        Me.btnCancelar.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(85, 27)
        Me.btnCancelar.TabIndex = 5
        Me.btnCancelar.Text = "&Cancelar"
        Me.btnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnAceptar.Image = Global.PriviTix.My.Resources.Resources.aceptar
        Me.btnAceptar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAceptar.Location = New System.Drawing.Point(603, 523)
        Me.btnAceptar.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(82, 27)
        Me.btnAceptar.TabIndex = 4
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'cnMenuDato
        '
        Me.cnMenuDato.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cnMenuDato.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmnAmpliar, Me.tsmnBorrar})
        Me.cnMenuDato.Name = "cnMenuDato"
        Me.cnMenuDato.Size = New System.Drawing.Size(121, 48)
        '
        'tsmnAmpliar
        '
        Me.tsmnAmpliar.Name = "tsmnAmpliar"
        Me.tsmnAmpliar.Size = New System.Drawing.Size(120, 22)
        Me.tsmnAmpliar.Text = "Ampliar"
        '
        'tsmnBorrar
        '
        Me.tsmnBorrar.Name = "tsmnBorrar"
        Me.tsmnBorrar.Size = New System.Drawing.Size(120, 22)
        Me.tsmnBorrar.Text = "Borrar"
        '
        'rtBInfo
        '
        Me.rtBInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rtBInfo.BackColor = System.Drawing.SystemColors.Info
        Me.rtBInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtBInfo.Location = New System.Drawing.Point(6, 15)
        Me.rtBInfo.Name = "rtBInfo"
        Me.rtBInfo.ReadOnly = True
        Me.rtBInfo.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtBInfo.ShowSelectionMargin = True
        Me.rtBInfo.Size = New System.Drawing.Size(154, 532)
        Me.rtBInfo.TabIndex = 37
        Me.rtBInfo.Text = ""
        '
        'btnDesplazamiento
        '
        Me.btnDesplazamiento.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDesplazamiento.Cursor = System.Windows.Forms.Cursors.VSplit
        Me.btnDesplazamiento.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDesplazamiento.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.btnDesplazamiento.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnDesplazamiento.Location = New System.Drawing.Point(161, 12)
        Me.btnDesplazamiento.Margin = New System.Windows.Forms.Padding(0)
        Me.btnDesplazamiento.Name = "btnDesplazamiento"
        Me.btnDesplazamiento.Size = New System.Drawing.Size(7, 541)
        Me.btnDesplazamiento.TabIndex = 6
        Me.btnDesplazamiento.UseVisualStyleBackColor = True
        '
        'pnDisplay
        '
        Me.pnDisplay.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnDisplay.Controls.Add(Me.pdfViewerNew)
        Me.pnDisplay.Controls.Add(Me.ShapeContainer2)
        Me.pnDisplay.Location = New System.Drawing.Point(167, 12)
        Me.pnDisplay.Name = "pnDisplay"
        Me.pnDisplay.Size = New System.Drawing.Size(335, 538)
        Me.pnDisplay.TabIndex = 39
        '
        'pdfViewerNew
        '
        Me.pdfViewerNew.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pdfViewerNew.Location = New System.Drawing.Point(0, 0)
        Me.pdfViewerNew.MinimumSize = New System.Drawing.Size(20, 20)
        Me.pdfViewerNew.Name = "pdfViewerNew"
        Me.pdfViewerNew.Size = New System.Drawing.Size(335, 538)
        Me.pdfViewerNew.TabIndex = 2
        '
        'ShapeContainer2
        '
        Me.ShapeContainer2.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer2.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeCntrlEdit})
        Me.ShapeContainer2.Size = New System.Drawing.Size(335, 538)
        Me.ShapeContainer2.TabIndex = 1
        Me.ShapeContainer2.TabStop = False
        '
        'bordeCntrlEdit
        '
        Me.bordeCntrlEdit.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bordeCntrlEdit.BorderColor = System.Drawing.Color.DimGray
        Me.bordeCntrlEdit.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dash
        Me.bordeCntrlEdit.FillColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.bordeCntrlEdit.FillGradientColor = System.Drawing.Color.White
        Me.bordeCntrlEdit.FillGradientStyle = Microsoft.VisualBasic.PowerPacks.FillGradientStyle.Horizontal
        Me.bordeCntrlEdit.Location = New System.Drawing.Point(1, 1)
        Me.bordeCntrlEdit.Name = "bordeCntrlEdit"
        Me.bordeCntrlEdit.Size = New System.Drawing.Size(331, 533)
        '
        'barraEstado
        '
        Me.barraEstado.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.barraEstado.Location = New System.Drawing.Point(0, 553)
        Me.barraEstado.Name = "barraEstado"
        Me.barraEstado.Size = New System.Drawing.Size(780, 22)
        Me.barraEstado.TabIndex = 40
        Me.barraEstado.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.BackColor = System.Drawing.Color.Transparent
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
        '
        'PctAyuda
        '
        Me.PctAyuda.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PctAyuda.Image = Global.PriviTix.My.Resources.Resources.Ayuda
        Me.PctAyuda.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PctAyuda.Location = New System.Drawing.Point(748, 6)
        Me.PctAyuda.Name = "PctAyuda"
        Me.PctAyuda.Size = New System.Drawing.Size(25, 25)
        Me.PctAyuda.TabIndex = 101
        Me.PctAyuda.TabStop = False
        '
        'lbRefHomologación
        '
        Me.lbRefHomologación.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbRefHomologación.AutoSize = True
        Me.lbRefHomologación.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbRefHomologación.Location = New System.Drawing.Point(510, 463)
        Me.lbRefHomologación.Name = "lbRefHomologación"
        Me.lbRefHomologación.Size = New System.Drawing.Size(256, 13)
        Me.lbRefHomologación.TabIndex = 102
        Me.lbRefHomologación.Text = "Ref. de Homologación: 0520A319F218D85C" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'btnMetadatos
        '
        Me.btnMetadatos.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMetadatos.Image = Global.PriviTix.My.Resources.Resources.info
        Me.btnMetadatos.Location = New System.Drawing.Point(603, 479)
        Me.btnMetadatos.Name = "btnMetadatos"
        Me.btnMetadatos.Size = New System.Drawing.Size(174, 38)
        Me.btnMetadatos.TabIndex = 3
        Me.btnMetadatos.Text = "Ver Metadatos"
        Me.btnMetadatos.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnMetadatos.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnMetadatos.UseVisualStyleBackColor = True
        '
        'btnRegistroPlugins
        '
        Me.btnRegistroPlugins.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRegistroPlugins.Location = New System.Drawing.Point(508, 479)
        Me.btnRegistroPlugins.Name = "btnRegistroPlugins"
        Me.btnRegistroPlugins.Size = New System.Drawing.Size(89, 70)
        Me.btnRegistroPlugins.TabIndex = 103
        Me.btnRegistroPlugins.Text = "Registro Envío Documento"
        Me.btnRegistroPlugins.UseVisualStyleBackColor = True
        Me.btnRegistroPlugins.Visible = False
        '
        'cnMenuProveedor
        '
        Me.cnMenuProveedor.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.cnMenuProveedor.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmnMostrarPorNIF})
        Me.cnMenuProveedor.Name = "cnMenuZona"
        Me.cnMenuProveedor.ShowCheckMargin = True
        Me.cnMenuProveedor.ShowImageMargin = False
        Me.cnMenuProveedor.Size = New System.Drawing.Size(151, 26)
        '
        'tsmnMostrarPorNIF
        '
        Me.tsmnMostrarPorNIF.CheckOnClick = True
        Me.tsmnMostrarPorNIF.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.tsmnMostrarPorNIF.Name = "tsmnMostrarPorNIF"
        Me.tsmnMostrarPorNIF.Size = New System.Drawing.Size(150, 22)
        Me.tsmnMostrarPorNIF.Text = "Mostrar por NIF"
        '
        'btnMasProv
        '
        Me.btnMasProv.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMasProv.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMasProv.Image = Global.PriviTix.My.Resources.Resources.bullet_arrow_down
        Me.btnMasProv.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnMasProv.Location = New System.Drawing.Point(586, 74)
        Me.btnMasProv.Name = "btnMasProv"
        Me.btnMasProv.Size = New System.Drawing.Size(12, 20)
        Me.btnMasProv.TabIndex = 50
        Me.btnMasProv.UseVisualStyleBackColor = True
        '
        'cmbCuentasExplotacionNIF
        '
        Me.cmbCuentasExplotacionNIF.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCuentasExplotacionNIF.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbCuentasExplotacionNIF.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbCuentasExplotacionNIF.BackColor = System.Drawing.SystemColors.Window
        Me.cmbCuentasExplotacionNIF.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbCuentasExplotacionNIF.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbCuentasExplotacionNIF.Location = New System.Drawing.Point(508, 52)
        Me.cmbCuentasExplotacionNIF.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmbCuentasExplotacionNIF.Name = "cmbCuentasExplotacionNIF"
        Me.cmbCuentasExplotacionNIF.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbCuentasExplotacionNIF.Size = New System.Drawing.Size(237, 22)
        Me.cmbCuentasExplotacionNIF.Sorted = True
        Me.cmbCuentasExplotacionNIF.TabIndex = 113
        '
        'cmbProveedorNIF
        '
        Me.cmbProveedorNIF.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbProveedorNIF.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbProveedorNIF.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbProveedorNIF.BackColor = System.Drawing.SystemColors.Window
        Me.cmbProveedorNIF.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbProveedorNIF.DropDownHeight = 550
        Me.cmbProveedorNIF.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbProveedorNIF.IntegralHeight = False
        Me.cmbProveedorNIF.Location = New System.Drawing.Point(508, 94)
        Me.cmbProveedorNIF.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmbProveedorNIF.Name = "cmbProveedorNIF"
        Me.cmbProveedorNIF.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbProveedorNIF.Size = New System.Drawing.Size(237, 22)
        Me.cmbProveedorNIF.Sorted = True
        Me.cmbProveedorNIF.TabIndex = 114
        '
        'FrmVisorPDF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(780, 575)
        Me.Controls.Add(Me.cmbProveedorNIF)
        Me.Controls.Add(Me.cmbCuentasExplotacionNIF)
        Me.Controls.Add(Me.btnMasProv)
        Me.Controls.Add(Me.btnRegistroPlugins)
        Me.Controls.Add(Me.btnMetadatos)
        Me.Controls.Add(Me.lbRefHomologación)
        Me.Controls.Add(Me.pnZonas)
        Me.Controls.Add(Me.PctAyuda)
        Me.Controls.Add(Me.barraEstado)
        Me.Controls.Add(Me.pnDisplay)
        Me.Controls.Add(Me.btnDesplazamiento)
        Me.Controls.Add(Me.rtBInfo)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.btnEdCuentas)
        Me.Controls.Add(Me.cmbCuentasExplotacion)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnEdProveedor)
        Me.Controls.Add(Me.ComboProveedor)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "FrmVisorPDF"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DigiFactIn Visor de Documentos Certificados"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.cnMenuDato.ResumeLayout(False)
        Me.pnDisplay.ResumeLayout(False)
        Me.barraEstado.ResumeLayout(False)
        Me.barraEstado.PerformLayout()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cnMenuProveedor.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnEdCuentas As System.Windows.Forms.Button
    Public WithEvents cmbCuentasExplotacion As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnEdProveedor As System.Windows.Forms.Button
    Public WithEvents ComboProveedor As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnZonas As Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents cnMenuDato As ContextMenuStrip
    Friend WithEvents tsmnBorrar As ToolStripMenuItem
    Friend WithEvents tsmnAmpliar As ToolStripMenuItem
    Friend WithEvents rtBInfo As RichTextBox
    Friend WithEvents btnDesplazamiento As System.Windows.Forms.Button
    Friend WithEvents pnDisplay As Panel
    Friend WithEvents barraEstado As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents PctAyuda As PictureBox
    Friend WithEvents lbRefHomologación As System.Windows.Forms.Label
    Friend WithEvents btnMetadatos As System.Windows.Forms.Button
    Friend WithEvents btnRegistroPlugins As System.Windows.Forms.Button
    Friend WithEvents cnMenuProveedor As ContextMenuStrip
    Friend WithEvents tsmnMostrarPorNIF As ToolStripMenuItem
    Friend WithEvents btnMasProv As System.Windows.Forms.Button
    Public WithEvents cmbCuentasExplotacionNIF As ComboBox
    Public WithEvents cmbProveedorNIF As ComboBox
    Private WithEvents RectangleShape2 As PowerPacks.RectangleShape
    Private WithEvents ShapeContainer1 As PowerPacks.ShapeContainer
    Private WithEvents bordeInfo As PowerPacks.RectangleShape
    Private WithEvents ShapeContainer2 As PowerPacks.ShapeContainer
    Private WithEvents bordeCntrlEdit As PowerPacks.RectangleShape
    Friend WithEvents pdfViewerNew As WebBrowser
End Class
