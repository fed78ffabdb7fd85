<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFormato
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
    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer)
        If AShapeContainer IsNot Nothing Then
            If AShapeContainer.Shapes IsNot Nothing Then
                Dim lstAux As New List(Of Microsoft.VisualBasic.PowerPacks.Shape)
                For Each shp In AShapeContainer.Shapes
                    lstAux.Add(shp)
                Next
                AShapeContainer.Shapes.Clear()
                AShapeContainer.Shapes.Dispose()
                For Each sp In lstAux
                    sp.Dispose()
                Next
                lstAux.Clear()
                lstAux.TrimExcess()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFormato))
        Me.PctAyuda = New System.Windows.Forms.PictureBox()
        Me.lbTitulo = New System.Windows.Forms.Label()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.bordeDatos = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.lbNombreCampo = New System.Windows.Forms.Label()
        Me.lbTipoCampo = New System.Windows.Forms.Label()
        Me.txtNombreCampo = New System.Windows.Forms.TextBox()
        Me.txtFormato = New System.Windows.Forms.TextBox()
        Me.btnFormato = New System.Windows.Forms.Button()
        Me.cnInsercionFormato = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SoloNúmerosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AñadirNumeroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AñadirLetraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FechadosCifrasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FechacuatroCifrasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LimpiarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LimpiarTodoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cnInsercionFormato.SuspendLayout()
        Me.SuspendLayout()
        '
        'PctAyuda
        '
        Me.PctAyuda.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PctAyuda.Image = My.Resources.Resources.Ayuda
        Me.PctAyuda.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PctAyuda.Location = New System.Drawing.Point(416, 4)
        Me.PctAyuda.Margin = New System.Windows.Forms.Padding(0)
        Me.PctAyuda.Name = "PctAyuda"
        Me.PctAyuda.Size = New System.Drawing.Size(25, 24)
        Me.PctAyuda.TabIndex = 100
        Me.PctAyuda.TabStop = False
        '
        'lbTitulo
        '
        Me.lbTitulo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbTitulo.AutoSize = True
        Me.lbTitulo.BackColor = System.Drawing.Color.Transparent
        Me.lbTitulo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbTitulo.Location = New System.Drawing.Point(20, 17)
        Me.lbTitulo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbTitulo.Name = "lbTitulo"
        Me.lbTitulo.Size = New System.Drawing.Size(250, 14)
        Me.lbTitulo.TabIndex = 99
        Me.lbTitulo.Text = "Inserte Formato que tiene este campo"
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnAceptar.Image = My.Resources.Resources.aceptar
        Me.btnAceptar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAceptar.Location = New System.Drawing.Point(263, 155)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(82, 27)
        Me.btnAceptar.TabIndex = 9
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeDatos})
        Me.ShapeContainer1.Size = New System.Drawing.Size(445, 190)
        Me.ShapeContainer1.TabIndex = 12
        Me.ShapeContainer1.TabStop = False
        '
        'bordeDatos
        '
        Me.bordeDatos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bordeDatos.BorderColor = System.Drawing.Color.Silver
        Me.bordeDatos.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dot
        Me.bordeDatos.Location = New System.Drawing.Point(8, 50)
        Me.bordeDatos.Name = "bordeDatos"
        Me.bordeDatos.Size = New System.Drawing.Size(424, 95)
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnCancelar.Image = My.Resources.Resources.cancelar
        Me.btnCancelar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancelar.Location = New System.Drawing.Point(351, 155)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(82, 27)
        Me.btnCancelar.TabIndex = 10
        Me.btnCancelar.Text = "&Cancelar"
        Me.btnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'lbNombreCampo
        '
        Me.lbNombreCampo.Location = New System.Drawing.Point(15, 68)
        Me.lbNombreCampo.Name = "lbNombreCampo"
        Me.lbNombreCampo.Size = New System.Drawing.Size(129, 29)
        Me.lbNombreCampo.TabIndex = 0
        Me.lbNombreCampo.Text = "Nombre del Campo"
        '
        'lbTipoCampo
        '
        Me.lbTipoCampo.Location = New System.Drawing.Point(15, 108)
        Me.lbTipoCampo.Name = "lbTipoCampo"
        Me.lbTipoCampo.Size = New System.Drawing.Size(129, 19)
        Me.lbTipoCampo.TabIndex = 111
        Me.lbTipoCampo.Text = "Formato"
        '
        'txtNombreCampo
        '
        Me.txtNombreCampo.Location = New System.Drawing.Point(147, 65)
        Me.txtNombreCampo.Name = "txtNombreCampo"
        Me.txtNombreCampo.ReadOnly = True
        Me.txtNombreCampo.Size = New System.Drawing.Size(276, 22)
        Me.txtNombreCampo.TabIndex = 0
        '
        'txtFormato
        '
        Me.txtFormato.Location = New System.Drawing.Point(147, 105)
        Me.txtFormato.Name = "txtFormato"
        Me.txtFormato.Size = New System.Drawing.Size(238, 22)
        Me.txtFormato.TabIndex = 112
        '
        'btnFormato
        '
        Me.btnFormato.Image = My.Resources.Resources.bullet_arrow_down
        Me.btnFormato.Location = New System.Drawing.Point(391, 105)
        Me.btnFormato.Name = "btnFormato"
        Me.btnFormato.Size = New System.Drawing.Size(32, 24)
        Me.btnFormato.TabIndex = 113
        Me.btnFormato.UseVisualStyleBackColor = True
        '
        'cnInsercionFormato
        '
        Me.cnInsercionFormato.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SoloNúmerosToolStripMenuItem, Me.AñadirNumeroToolStripMenuItem, Me.AñadirLetraToolStripMenuItem, Me.FechadosCifrasToolStripMenuItem, Me.FechacuatroCifrasToolStripMenuItem, Me.InsertarToolStripMenuItem, Me.LimpiarToolStripMenuItem, Me.LimpiarTodoToolStripMenuItem})
        Me.cnInsercionFormato.Name = "cntInsercionFormato"
        Me.cnInsercionFormato.ShowImageMargin = False
        Me.cnInsercionFormato.Size = New System.Drawing.Size(214, 180)
        '
        'SoloNúmerosToolStripMenuItem
        '
        Me.SoloNúmerosToolStripMenuItem.Name = "SoloNúmerosToolStripMenuItem"
        Me.SoloNúmerosToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.SoloNúmerosToolStripMenuItem.Text = "Solo Números"
        '
        'AñadirNumeroToolStripMenuItem
        '
        Me.AñadirNumeroToolStripMenuItem.Name = "AñadirNumeroToolStripMenuItem"
        Me.AñadirNumeroToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.AñadirNumeroToolStripMenuItem.Text = "Insertar Numero/s"
        '
        'AñadirLetraToolStripMenuItem
        '
        Me.AñadirLetraToolStripMenuItem.Name = "AñadirLetraToolStripMenuItem"
        Me.AñadirLetraToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.AñadirLetraToolStripMenuItem.Text = "Insertar Letra/s"
        '
        'FechadosCifrasToolStripMenuItem
        '
        Me.FechadosCifrasToolStripMenuItem.Name = "FechadosCifrasToolStripMenuItem"
        Me.FechadosCifrasToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.FechadosCifrasToolStripMenuItem.Text = "Insertar Fecha con dos cifras"
        '
        'FechacuatroCifrasToolStripMenuItem
        '
        Me.FechacuatroCifrasToolStripMenuItem.Name = "FechacuatroCifrasToolStripMenuItem"
        Me.FechacuatroCifrasToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.FechacuatroCifrasToolStripMenuItem.Text = "Insertar Fecha con cuatro cifras"
        '
        'InsertarToolStripMenuItem
        '
        Me.InsertarToolStripMenuItem.Name = "InsertarToolStripMenuItem"
        Me.InsertarToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.InsertarToolStripMenuItem.Text = "Insertar ..."
        '
        'LimpiarToolStripMenuItem
        '
        Me.LimpiarToolStripMenuItem.Name = "LimpiarToolStripMenuItem"
        Me.LimpiarToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.LimpiarToolStripMenuItem.Text = "Limpiar"
        '
        'LimpiarTodoToolStripMenuItem
        '
        Me.LimpiarTodoToolStripMenuItem.Name = "LimpiarTodoToolStripMenuItem"
        Me.LimpiarTodoToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.LimpiarTodoToolStripMenuItem.Text = "Limpiar Todo"
        '
        'FrmFormato
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(445, 190)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnFormato)
        Me.Controls.Add(Me.txtFormato)
        Me.Controls.Add(Me.lbTipoCampo)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.PctAyuda)
        Me.Controls.Add(Me.lbTitulo)
        Me.Controls.Add(Me.txtNombreCampo)
        Me.Controls.Add(Me.lbNombreCampo)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmFormato"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DigiFactIn Añadir Campo"
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cnInsercionFormato.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PctAyuda As System.Windows.Forms.PictureBox
    Friend WithEvents lbTitulo As System.Windows.Forms.Label
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents bordeDatos As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents lbNombreCampo As System.Windows.Forms.Label
    Friend WithEvents lbTipoCampo As System.Windows.Forms.Label
    Friend WithEvents txtNombreCampo As System.Windows.Forms.TextBox
    Friend WithEvents txtFormato As System.Windows.Forms.TextBox
    Friend WithEvents btnFormato As System.Windows.Forms.Button
    Friend WithEvents cnInsercionFormato As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SoloNúmerosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AñadirNumeroToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AñadirLetraToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FechadosCifrasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FechacuatroCifrasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LimpiarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LimpiarTodoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
