<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmAddCampo
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer)
        If AShapeContainer Is Nothing Then
            Exit Sub
        End If
        If AShapeContainer.Shapes IsNot Nothing Then
            Dim shapes = New List(Of Microsoft.VisualBasic.PowerPacks.Shape)()
            For Each elemento As Microsoft.VisualBasic.PowerPacks.Shape In AShapeContainer.Shapes
                shapes.Add(elemento)
            Next
            AShapeContainer.Shapes.Clear()
            AShapeContainer.Shapes.Dispose()
            For Each elemento As Microsoft.VisualBasic.PowerPacks.Shape In shapes
                elemento.Dispose()
            Next
        End If
        AShapeContainer.Dispose()
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAddCampo))
        Me.lbNombreCampo = New System.Windows.Forms.Label()
        Me.lbInterfiereTotal = New System.Windows.Forms.Label()
        Me.txtNombreCampo = New System.Windows.Forms.TextBox()
        Me.cmbInterfiereTotal = New System.Windows.Forms.ComboBox()
        Me.PctAyuda = New System.Windows.Forms.PictureBox()
        Me.lbTitulo = New System.Windows.Forms.Label()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.cmbTipoCampo = New System.Windows.Forms.ComboBox()
        Me.lbTipoCampo = New System.Windows.Forms.Label()
        Me.txtAbreviatura = New System.Windows.Forms.TextBox()
        Me.lbAbreviatura = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.bordeDatos = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lbNombreCampo
        '
        Me.lbNombreCampo.Location = New System.Drawing.Point(15, 68)
        Me.lbNombreCampo.Name = "lbNombreCampo"
        Me.lbNombreCampo.Size = New System.Drawing.Size(129, 29)
        Me.lbNombreCampo.TabIndex = 0
        Me.lbNombreCampo.Text = "Nombre del Campo"
        '
        'lbInterfiereTotal
        '
        Me.lbInterfiereTotal.Location = New System.Drawing.Point(15, 152)
        Me.lbInterfiereTotal.Name = "lbInterfiereTotal"
        Me.lbInterfiereTotal.Size = New System.Drawing.Size(129, 29)
        Me.lbInterfiereTotal.TabIndex = 1
        Me.lbInterfiereTotal.Text = "Relación con el Total"
        '
        'txtNombreCampo
        '
        Me.txtNombreCampo.Location = New System.Drawing.Point(147, 65)
        Me.txtNombreCampo.Name = "txtNombreCampo"
        Me.txtNombreCampo.Size = New System.Drawing.Size(276, 22)
        Me.txtNombreCampo.TabIndex = 0
        '
        'cmbInterfiereTotal
        '
        Me.cmbInterfiereTotal.Enabled = False
        Me.cmbInterfiereTotal.FormattingEnabled = True
        Me.cmbInterfiereTotal.Location = New System.Drawing.Point(148, 152)
        Me.cmbInterfiereTotal.Name = "cmbInterfiereTotal"
        Me.cmbInterfiereTotal.Size = New System.Drawing.Size(275, 22)
        Me.cmbInterfiereTotal.TabIndex = 3
        '
        'PctAyuda
        '
        Me.PctAyuda.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PctAyuda.Image = Global.PriviTix.My.Resources.Resources.Ayuda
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
        Me.lbTitulo.Size = New System.Drawing.Size(293, 14)
        Me.lbTitulo.TabIndex = 99
        Me.lbTitulo.Text = "Inserte los datos del Campo que desea crear"
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnCancelar.Image = Global.PriviTix.My.Resources.Resources.cancelar
        Me.btnCancelar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancelar.Location = New System.Drawing.Point(351, 203)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(82, 27)
        Me.btnCancelar.TabIndex = 10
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
        Me.btnAceptar.Location = New System.Drawing.Point(263, 203)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(82, 27)
        Me.btnAceptar.TabIndex = 9
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'cmbTipoCampo
        '
        Me.cmbTipoCampo.FormattingEnabled = True
        Me.cmbTipoCampo.Location = New System.Drawing.Point(147, 123)
        Me.cmbTipoCampo.Name = "cmbTipoCampo"
        Me.cmbTipoCampo.Size = New System.Drawing.Size(275, 22)
        Me.cmbTipoCampo.TabIndex = 2
        '
        'lbTipoCampo
        '
        Me.lbTipoCampo.Location = New System.Drawing.Point(15, 126)
        Me.lbTipoCampo.Name = "lbTipoCampo"
        Me.lbTipoCampo.Size = New System.Drawing.Size(129, 29)
        Me.lbTipoCampo.TabIndex = 111
        Me.lbTipoCampo.Text = "Tipo de Campo"
        '
        'txtAbreviatura
        '
        Me.txtAbreviatura.Location = New System.Drawing.Point(147, 94)
        Me.txtAbreviatura.MaxLength = 12
        Me.txtAbreviatura.Name = "txtAbreviatura"
        Me.txtAbreviatura.Size = New System.Drawing.Size(276, 22)
        Me.txtAbreviatura.TabIndex = 1
        '
        'lbAbreviatura
        '
        Me.lbAbreviatura.Location = New System.Drawing.Point(15, 97)
        Me.lbAbreviatura.Name = "lbAbreviatura"
        Me.lbAbreviatura.Size = New System.Drawing.Size(129, 29)
        Me.lbAbreviatura.TabIndex = 113
        Me.lbAbreviatura.Text = "Abreviatura"
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeDatos})
        Me.ShapeContainer1.Size = New System.Drawing.Size(445, 238)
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
        Me.bordeDatos.Size = New System.Drawing.Size(424, 143)
        '
        'FrmAddCampo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(445, 238)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbAbreviatura)
        Me.Controls.Add(Me.txtAbreviatura)
        Me.Controls.Add(Me.cmbTipoCampo)
        Me.Controls.Add(Me.lbTipoCampo)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.PctAyuda)
        Me.Controls.Add(Me.lbTitulo)
        Me.Controls.Add(Me.cmbInterfiereTotal)
        Me.Controls.Add(Me.txtNombreCampo)
        Me.Controls.Add(Me.lbInterfiereTotal)
        Me.Controls.Add(Me.lbNombreCampo)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAddCampo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DigiFactIn Añadir Campo"
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbNombreCampo As System.Windows.Forms.Label
    Friend WithEvents lbInterfiereTotal As System.Windows.Forms.Label
    Friend WithEvents txtNombreCampo As System.Windows.Forms.TextBox
    Friend WithEvents cmbInterfiereTotal As System.Windows.Forms.ComboBox
    Friend WithEvents PctAyuda As System.Windows.Forms.PictureBox
    Friend WithEvents lbTitulo As System.Windows.Forms.Label
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents cmbTipoCampo As System.Windows.Forms.ComboBox
    Friend WithEvents lbTipoCampo As System.Windows.Forms.Label
    Friend WithEvents txtAbreviatura As System.Windows.Forms.TextBox
    Friend WithEvents lbAbreviatura As System.Windows.Forms.Label
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents bordeDatos As Microsoft.VisualBasic.PowerPacks.RectangleShape
End Class
