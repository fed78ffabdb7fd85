<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPanel
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                DisposeShapeContainer(Me.ShapeContainer1)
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
                Dim lShapes = New Generic.List(Of PowerPacks.Shape)
                For Each lShape As PowerPacks.Shape In AShapeContainer.Shapes
                    lShapes.Add(lShape)
                Next
                AShapeContainer.Shapes.Clear()
                AShapeContainer.Shapes.Dispose()
                For Each lShape In lShapes
                    lShape.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPanel))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.llbAcercaDe = New System.Windows.Forms.LinkLabel()
        Me.btnPeriodosTributarios = New System.Windows.Forms.Button()
        Me.CmdBuscar = New System.Windows.Forms.Button()
        Me.CmdProcesarFact = New System.Windows.Forms.Button()
        Me.CmdAbrirConfigurador = New System.Windows.Forms.Button()
        Me.pctProcesarFact = New System.Windows.Forms.PictureBox()
        Me.pctBusquedaDocumentos = New System.Windows.Forms.PictureBox()
        Me.pctCerrarPeriodos = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pctMinimizar = New System.Windows.Forms.PictureBox()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.bordeMenu = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.ntfIco = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.cmsMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmnProcesar = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnBusqueda = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnPeriodos = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnConfiguracion = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnMostrar = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnSalir = New System.Windows.Forms.ToolStripMenuItem()
        Me.pLogoApp = New System.Windows.Forms.PictureBox()
        Me.pbHeader = New System.Windows.Forms.PictureBox()
        Me.pctSalir = New System.Windows.Forms.Button()
        Me.pctOpciones = New System.Windows.Forms.Button()
        Me.APPname = New System.Windows.Forms.Label()
        Me.pctAyuda = New System.Windows.Forms.Button()
        Me.lGestionPer = New System.Windows.Forms.Label()
        CType(Me.pctProcesarFact, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctBusquedaDocumentos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctCerrarPeriodos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctMinimizar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsMenu.SuspendLayout()
        CType(Me.pLogoApp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.ForeColor = System.Drawing.Color.Gray
        Me.Label1.Location = New System.Drawing.Point(385, 479)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(110, 14)
        Me.Label1.TabIndex = 58
        Me.Label1.Text = "© Lorvivex, S.L."
        '
        'llbAcercaDe
        '
        Me.llbAcercaDe.AutoSize = True
        Me.llbAcercaDe.BackColor = System.Drawing.Color.Transparent
        Me.llbAcercaDe.LinkColor = System.Drawing.Color.Maroon
        Me.llbAcercaDe.Location = New System.Drawing.Point(12, 479)
        Me.llbAcercaDe.Name = "llbAcercaDe"
        Me.llbAcercaDe.Size = New System.Drawing.Size(80, 14)
        Me.llbAcercaDe.TabIndex = 59
        Me.llbAcercaDe.TabStop = True
        Me.llbAcercaDe.Text = "&Acerca de..."
        '
        'btnPeriodosTributarios
        '
        Me.btnPeriodosTributarios.BackColor = System.Drawing.Color.Transparent
        Me.btnPeriodosTributarios.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnPeriodosTributarios.Enabled = False
        Me.btnPeriodosTributarios.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed
        Me.btnPeriodosTributarios.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPeriodosTributarios.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPeriodosTributarios.Image = My.Resources.Resources.PeriodosLiq
        Me.btnPeriodosTributarios.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnPeriodosTributarios.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnPeriodosTributarios.Location = New System.Drawing.Point(12, 287)
        Me.btnPeriodosTributarios.Name = "btnPeriodosTributarios"
        Me.btnPeriodosTributarios.Size = New System.Drawing.Size(242, 85)
        Me.btnPeriodosTributarios.TabIndex = 2
        Me.btnPeriodosTributarios.Text = "P&eríodos de Liquidación Tributaria"
        Me.btnPeriodosTributarios.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnPeriodosTributarios.UseVisualStyleBackColor = False
        '
        'CmdBuscar
        '
        Me.CmdBuscar.BackColor = System.Drawing.Color.Transparent
        Me.CmdBuscar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmdBuscar.Enabled = False
        Me.CmdBuscar.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed
        Me.CmdBuscar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdBuscar.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdBuscar.Image = My.Resources.Resources.buscarDoc
        Me.CmdBuscar.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CmdBuscar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CmdBuscar.Location = New System.Drawing.Point(260, 287)
        Me.CmdBuscar.Name = "CmdBuscar"
        Me.CmdBuscar.Size = New System.Drawing.Size(242, 85)
        Me.CmdBuscar.TabIndex = 1
        Me.CmdBuscar.Text = "&Búsqueda de Documentos "
        Me.CmdBuscar.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdBuscar.UseVisualStyleBackColor = False
        '
        'CmdProcesarFact
        '
        Me.CmdProcesarFact.BackColor = System.Drawing.Color.Transparent
        Me.CmdProcesarFact.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.CmdProcesarFact.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmdProcesarFact.Enabled = False
        Me.CmdProcesarFact.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed
        Me.CmdProcesarFact.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdProcesarFact.Font = New System.Drawing.Font("Segoe UI", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdProcesarFact.Image = My.Resources.Resources.procesarDocN
        Me.CmdProcesarFact.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdProcesarFact.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CmdProcesarFact.Location = New System.Drawing.Point(12, 201)
        Me.CmdProcesarFact.Name = "CmdProcesarFact"
        Me.CmdProcesarFact.Size = New System.Drawing.Size(490, 80)
        Me.CmdProcesarFact.TabIndex = 0
        Me.CmdProcesarFact.Text = "&Procesar Documentos"
        Me.CmdProcesarFact.UseVisualStyleBackColor = False
        '
        'CmdAbrirConfigurador
        '
        Me.CmdAbrirConfigurador.BackColor = System.Drawing.Color.Transparent
        Me.CmdAbrirConfigurador.Enabled = False
        Me.CmdAbrirConfigurador.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlLight
        Me.CmdAbrirConfigurador.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdAbrirConfigurador.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.CmdAbrirConfigurador.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdAbrirConfigurador.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CmdAbrirConfigurador.Location = New System.Drawing.Point(150, 471)
        Me.CmdAbrirConfigurador.Name = "CmdAbrirConfigurador"
        Me.CmdAbrirConfigurador.Size = New System.Drawing.Size(27, 31)
        Me.CmdAbrirConfigurador.TabIndex = 3
        Me.CmdAbrirConfigurador.Text = "&Opciones de Configuración "
        Me.CmdAbrirConfigurador.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdAbrirConfigurador.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CmdAbrirConfigurador.UseVisualStyleBackColor = False
        Me.CmdAbrirConfigurador.Visible = False
        '
        'pctProcesarFact
        '
        Me.pctProcesarFact.BackColor = System.Drawing.Color.Transparent
        Me.pctProcesarFact.Enabled = False
        Me.pctProcesarFact.Location = New System.Drawing.Point(185, 471)
        Me.pctProcesarFact.Name = "pctProcesarFact"
        Me.pctProcesarFact.Size = New System.Drawing.Size(41, 24)
        Me.pctProcesarFact.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pctProcesarFact.TabIndex = 60
        Me.pctProcesarFact.TabStop = False
        Me.pctProcesarFact.Visible = False
        '
        'pctBusquedaDocumentos
        '
        Me.pctBusquedaDocumentos.BackColor = System.Drawing.Color.Transparent
        Me.pctBusquedaDocumentos.Enabled = False
        Me.pctBusquedaDocumentos.Location = New System.Drawing.Point(276, 471)
        Me.pctBusquedaDocumentos.Name = "pctBusquedaDocumentos"
        Me.pctBusquedaDocumentos.Size = New System.Drawing.Size(46, 26)
        Me.pctBusquedaDocumentos.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pctBusquedaDocumentos.TabIndex = 61
        Me.pctBusquedaDocumentos.TabStop = False
        Me.pctBusquedaDocumentos.Visible = False
        '
        'pctCerrarPeriodos
        '
        Me.pctCerrarPeriodos.BackColor = System.Drawing.Color.Transparent
        Me.pctCerrarPeriodos.Enabled = False
        Me.pctCerrarPeriodos.Location = New System.Drawing.Point(232, 471)
        Me.pctCerrarPeriodos.Name = "pctCerrarPeriodos"
        Me.pctCerrarPeriodos.Size = New System.Drawing.Size(38, 26)
        Me.pctCerrarPeriodos.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pctCerrarPeriodos.TabIndex = 62
        Me.pctCerrarPeriodos.TabStop = False
        Me.pctCerrarPeriodos.Visible = False
        '
        'pctMinimizar
        '
        Me.pctMinimizar.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(43, Byte), Integer))
        Me.pctMinimizar.Image = My.Resources.Resources.minimizar
        Me.pctMinimizar.Location = New System.Drawing.Point(483, 0)
        Me.pctMinimizar.Margin = New System.Windows.Forms.Padding(0)
        Me.pctMinimizar.Name = "pctMinimizar"
        Me.pctMinimizar.Size = New System.Drawing.Size(32, 32)
        Me.pctMinimizar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pctMinimizar.TabIndex = 66
        Me.pctMinimizar.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pctMinimizar, "Minimizar")
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Size = New System.Drawing.Size(515, 506)
        Me.ShapeContainer1.TabIndex = 72
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape4
        '
        Me.LineShape4.Name = ""
        Me.LineShape4.X1 = 0
        Me.LineShape4.X2 = 0
        Me.LineShape4.Y1 = 0
        Me.LineShape4.Y2 = 0
        '
        'LineShape3
        '
        Me.LineShape3.Name = ""
        Me.LineShape3.X1 = 0
        Me.LineShape3.X2 = 0
        Me.LineShape3.Y1 = 0
        Me.LineShape3.Y2 = 0
        '
        'LineShape2
        '
        Me.LineShape2.Name = ""
        Me.LineShape2.X1 = 0
        Me.LineShape2.X2 = 0
        Me.LineShape2.Y1 = 0
        Me.LineShape2.Y2 = 0
        '
        'bordeMenu
        '
        Me.bordeMenu.Location = New System.Drawing.Point(0, 0)
        Me.bordeMenu.Name = ""
        Me.bordeMenu.Size = New System.Drawing.Size(0, 0)
        '
        'LineShape1
        '
        Me.LineShape1.Name = ""
        Me.LineShape1.X1 = 0
        Me.LineShape1.X2 = 0
        Me.LineShape1.Y1 = 0
        Me.LineShape1.Y2 = 0
        '
        'ntfIco
        '
        Me.ntfIco.ContextMenuStrip = Me.cmsMenu
        Me.ntfIco.Icon = CType(resources.GetObject("ntfIco.Icon"), System.Drawing.Icon)
        '
        'cmsMenu
        '
        Me.cmsMenu.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmsMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmnProcesar, Me.tsmnBusqueda, Me.tsmnPeriodos, Me.tsmnConfiguracion, Me.tsmnMostrar, Me.tsmnSalir})
        Me.cmsMenu.Name = "cmsMenu"
        Me.cmsMenu.Size = New System.Drawing.Size(220, 136)
        '
        'tsmnProcesar
        '
        Me.tsmnProcesar.Enabled = False
        Me.tsmnProcesar.Name = "tsmnProcesar"
        Me.tsmnProcesar.Size = New System.Drawing.Size(219, 22)
        Me.tsmnProcesar.Text = "Procesar Documentos"
        '
        'tsmnBusqueda
        '
        Me.tsmnBusqueda.Enabled = False
        Me.tsmnBusqueda.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.tsmnBusqueda.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsmnBusqueda.Name = "tsmnBusqueda"
        Me.tsmnBusqueda.Size = New System.Drawing.Size(219, 22)
        Me.tsmnBusqueda.Text = "Busqueda Documentos"
        '
        'tsmnPeriodos
        '
        Me.tsmnPeriodos.Enabled = False
        Me.tsmnPeriodos.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsmnPeriodos.Name = "tsmnPeriodos"
        Me.tsmnPeriodos.Size = New System.Drawing.Size(219, 22)
        Me.tsmnPeriodos.Text = "Cerrar Períodos de Liquidación"
        '
        'tsmnConfiguracion
        '
        Me.tsmnConfiguracion.Enabled = False
        Me.tsmnConfiguracion.Name = "tsmnConfiguracion"
        Me.tsmnConfiguracion.Size = New System.Drawing.Size(219, 22)
        Me.tsmnConfiguracion.Text = "Configuracion"
        '
        'tsmnMostrar
        '
        Me.tsmnMostrar.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsmnMostrar.Name = "tsmnMostrar"
        Me.tsmnMostrar.Size = New System.Drawing.Size(219, 22)
        Me.tsmnMostrar.Text = "Mostrar"
        '
        'tsmnSalir
        '
        Me.tsmnSalir.Name = "tsmnSalir"
        Me.tsmnSalir.Size = New System.Drawing.Size(219, 22)
        Me.tsmnSalir.Text = "Salir"
        '
        'pLogoApp
        '
        Me.pLogoApp.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(43, Byte), Integer))
        Me.pLogoApp.Image = My.Resources.Resources.digifactin1
        Me.pLogoApp.Location = New System.Drawing.Point(0, 0)
        Me.pLogoApp.Name = "pLogoApp"
        Me.pLogoApp.Size = New System.Drawing.Size(32, 32)
        Me.pLogoApp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pLogoApp.TabIndex = 68
        Me.pLogoApp.TabStop = False
        '
        'pbHeader
        '
        Me.pbHeader.BackColor = System.Drawing.Color.Transparent
        Me.pbHeader.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbHeader.Image = CType(resources.GetObject("pbHeader.Image"), System.Drawing.Image)
        Me.pbHeader.Location = New System.Drawing.Point(3, 35)
        Me.pbHeader.Name = "pbHeader"
        Me.pbHeader.Size = New System.Drawing.Size(512, 159)
        Me.pbHeader.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbHeader.TabIndex = 69
        Me.pbHeader.TabStop = False
        '
        'pctSalir
        '
        Me.pctSalir.BackColor = System.Drawing.Color.Transparent
        Me.pctSalir.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pctSalir.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed
        Me.pctSalir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.pctSalir.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pctSalir.Image = My.Resources.Resources.logout
        Me.pctSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.pctSalir.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.pctSalir.Location = New System.Drawing.Point(360, 424)
        Me.pctSalir.Name = "pctSalir"
        Me.pctSalir.Size = New System.Drawing.Size(142, 31)
        Me.pctSalir.TabIndex = 70
        Me.pctSalir.Text = "Salir"
        Me.pctSalir.UseVisualStyleBackColor = False
        '
        'pctOpciones
        '
        Me.pctOpciones.BackColor = System.Drawing.Color.Transparent
        Me.pctOpciones.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pctOpciones.Enabled = False
        Me.pctOpciones.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed
        Me.pctOpciones.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.pctOpciones.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pctOpciones.Image = My.Resources.Resources.ajustes
        Me.pctOpciones.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.pctOpciones.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.pctOpciones.Location = New System.Drawing.Point(182, 424)
        Me.pctOpciones.Name = "pctOpciones"
        Me.pctOpciones.Size = New System.Drawing.Size(160, 31)
        Me.pctOpciones.TabIndex = 71
        Me.pctOpciones.Text = "&Opciones"
        Me.pctOpciones.UseVisualStyleBackColor = False
        '
        'APPname
        '
        Me.APPname.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(43, Byte), Integer))
        Me.APPname.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.APPname.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.APPname.Location = New System.Drawing.Point(30, 0)
        Me.APPname.Name = "APPname"
        Me.APPname.Size = New System.Drawing.Size(465, 32)
        Me.APPname.TabIndex = 72
        Me.APPname.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pctAyuda
        '
        Me.pctAyuda.BackColor = System.Drawing.Color.Transparent
        Me.pctAyuda.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pctAyuda.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed
        Me.pctAyuda.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.pctAyuda.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pctAyuda.Image = My.Resources.Resources.ayudaN
        Me.pctAyuda.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.pctAyuda.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.pctAyuda.Location = New System.Drawing.Point(12, 424)
        Me.pctAyuda.Name = "pctAyuda"
        Me.pctAyuda.Size = New System.Drawing.Size(160, 31)
        Me.pctAyuda.TabIndex = 73
        Me.pctAyuda.Text = "Ayuda"
        Me.pctAyuda.UseVisualStyleBackColor = False
        '
        'lGestionPer
        '
        Me.lGestionPer.AutoSize = True
        Me.lGestionPer.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lGestionPer.ForeColor = System.Drawing.Color.Red
        Me.lGestionPer.Location = New System.Drawing.Point(116, 255)
        Me.lGestionPer.Name = "lGestionPer"
        Me.lGestionPer.Size = New System.Drawing.Size(292, 20)
        Me.lGestionPer.TabIndex = 74
        Me.lGestionPer.Text = "Gestión de periodos impositivos activado."
        Me.lGestionPer.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.lGestionPer.Visible = False
        '
        'FrmPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ClientSize = New System.Drawing.Size(515, 506)
        Me.ControlBox = False
        Me.Controls.Add(Me.lGestionPer)
        Me.Controls.Add(Me.pctAyuda)
        Me.Controls.Add(Me.pctOpciones)
        Me.Controls.Add(Me.pctSalir)
        Me.Controls.Add(Me.pctMinimizar)
        Me.Controls.Add(Me.pLogoApp)
        Me.Controls.Add(Me.pbHeader)
        Me.Controls.Add(Me.pctCerrarPeriodos)
        Me.Controls.Add(Me.pctBusquedaDocumentos)
        Me.Controls.Add(Me.pctProcesarFact)
        Me.Controls.Add(Me.llbAcercaDe)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CmdBuscar)
        Me.Controls.Add(Me.btnPeriodosTributarios)
        Me.Controls.Add(Me.CmdAbrirConfigurador)
        Me.Controls.Add(Me.CmdProcesarFact)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Controls.Add(Me.APPname)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmPanel"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.pctProcesarFact, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctBusquedaDocumentos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctCerrarPeriodos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctMinimizar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsMenu.ResumeLayout(False)
        CType(Me.pLogoApp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents llbAcercaDe As System.Windows.Forms.LinkLabel
    Friend WithEvents btnPeriodosTributarios As System.Windows.Forms.Button
    Friend WithEvents CmdBuscar As System.Windows.Forms.Button
    Friend WithEvents CmdProcesarFact As System.Windows.Forms.Button
    Friend WithEvents CmdAbrirConfigurador As System.Windows.Forms.Button
    Friend WithEvents pctProcesarFact As System.Windows.Forms.PictureBox
    Friend WithEvents pctBusquedaDocumentos As System.Windows.Forms.PictureBox
    Friend WithEvents pctCerrarPeriodos As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ntfIco As System.Windows.Forms.NotifyIcon
    Friend WithEvents pctMinimizar As System.Windows.Forms.PictureBox
    Friend WithEvents cmsMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmnProcesar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnBusqueda As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnPeriodos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnConfiguracion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnMostrar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnSalir As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents bordeMenu As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape4 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents pLogoApp As System.Windows.Forms.PictureBox
    Friend WithEvents pbHeader As System.Windows.Forms.PictureBox
    Friend WithEvents pctSalir As System.Windows.Forms.Button
    Friend WithEvents pctOpciones As System.Windows.Forms.Button
    Friend WithEvents APPname As System.Windows.Forms.Label
    Friend WithEvents pctAyuda As System.Windows.Forms.Button
    Friend WithEvents lGestionPer As System.Windows.Forms.Label
End Class
