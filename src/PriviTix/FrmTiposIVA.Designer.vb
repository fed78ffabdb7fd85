<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTiposIVA
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                '29-5-2014: Al comprobar el buscador fugas de memoria , indicaba que no se liberaban
                '           los recursos de los shapes del shapecontainer1,
                '           para ello pude probar desde el depurador con el espia detectando que
                '           al final de la ejecucion del form aparecian shapes creados que
                '           habian sido metidos en el shapecontainer1
                '           ahora con las lineas que hay introducidas , al hacer la prueba
                '           de momento no se liberan, []
                '           si se deja de usar el shapecontainer ya no detecta objetos  , 
                '           asi pues seguimos investigando con el fin de determinar que se libera tambien
                '           al usar el shapecontainer
                DisposeShapeContainer(Me.ShapeContainer1)
            End If
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTiposIVA))
        Me.cmbTiposIva = New System.Windows.Forms.ComboBox()
        Me.lbTitulo = New System.Windows.Forms.Label()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.bordeDatos = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.btnEliminar = New System.Windows.Forms.Button()
        Me.btnAnnadir = New System.Windows.Forms.Button()
        Me.pnTipoIvas = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PctAyuda = New System.Windows.Forms.PictureBox()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmbTiposIva
        '
        Me.cmbTiposIva.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTiposIva.FormattingEnabled = True
        Me.cmbTiposIva.Location = New System.Drawing.Point(24, 40)
        Me.cmbTiposIva.Name = "cmbTiposIva"
        Me.cmbTiposIva.Size = New System.Drawing.Size(424, 22)
        Me.cmbTiposIva.TabIndex = 0
        '
        'lbTitulo
        '
        Me.lbTitulo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbTitulo.AutoSize = True
        Me.lbTitulo.BackColor = System.Drawing.Color.Transparent
        Me.lbTitulo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbTitulo.Location = New System.Drawing.Point(17, 23)
        Me.lbTitulo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbTitulo.Name = "lbTitulo"
        Me.lbTitulo.Size = New System.Drawing.Size(258, 14)
        Me.lbTitulo.TabIndex = 21
        Me.lbTitulo.Text = "Seleccione Tipo de Impuesto a Modificar"
        '
        'LineShape1
        '
        Me.LineShape1.BorderColor = System.Drawing.Color.Black
        Me.LineShape1.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dash
        Me.LineShape1.Name = "LineShape1"
        Me.LineShape1.X1 = 17
        Me.LineShape1.X2 = 450
        Me.LineShape1.Y1 = 66
        Me.LineShape1.Y2 = 66
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape2, Me.bordeDatos, Me.LineShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(468, 419)
        Me.ShapeContainer1.TabIndex = 22
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape2
        '
        Me.LineShape2.BorderColor = System.Drawing.Color.Silver
        Me.LineShape2.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dot
        Me.LineShape2.Name = "LineShape2"
        Me.LineShape2.X1 = 115
        Me.LineShape2.X2 = 115
        Me.LineShape2.Y1 = 81
        Me.LineShape2.Y2 = 373
        '
        'bordeDatos
        '
        Me.bordeDatos.BorderColor = System.Drawing.Color.Silver
        Me.bordeDatos.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dot
        Me.bordeDatos.Location = New System.Drawing.Point(16, 71)
        Me.bordeDatos.Name = "bordeDatos"
        Me.bordeDatos.Size = New System.Drawing.Size(436, 311)
        '
        'btnGuardar
        '
        Me.btnGuardar.Image = Global.PriviTix.My.Resources.Resources.Icon_084
        Me.btnGuardar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnGuardar.Location = New System.Drawing.Point(351, 385)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(106, 27)
        Me.btnGuardar.TabIndex = 23
        Me.btnGuardar.Text = "&Guardar"
        Me.btnGuardar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnGuardar.UseVisualStyleBackColor = True
        '
        'btnEliminar
        '
        Me.btnEliminar.Image = Global.PriviTix.My.Resources.Resources.prohibitivo
        Me.btnEliminar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnEliminar.Location = New System.Drawing.Point(24, 113)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(88, 27)
        Me.btnEliminar.TabIndex = 25
        Me.btnEliminar.Text = "&Eliminar"
        Me.btnEliminar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEliminar.UseVisualStyleBackColor = True
        '
        'btnAnnadir
        '
        Me.btnAnnadir.Image = Global.PriviTix.My.Resources.Resources.asterisk_green00
        Me.btnAnnadir.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAnnadir.Location = New System.Drawing.Point(24, 81)
        Me.btnAnnadir.Name = "btnAnnadir"
        Me.btnAnnadir.Size = New System.Drawing.Size(88, 27)
        Me.btnAnnadir.TabIndex = 24
        Me.btnAnnadir.Text = "&Nuevo"
        Me.btnAnnadir.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAnnadir.UseVisualStyleBackColor = True
        '
        'pnTipoIvas
        '
        Me.pnTipoIvas.AutoScroll = True
        Me.pnTipoIvas.Location = New System.Drawing.Point(118, 106)
        Me.pnTipoIvas.Name = "pnTipoIvas"
        Me.pnTipoIvas.Size = New System.Drawing.Size(330, 273)
        Me.pnTipoIvas.TabIndex = 26
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(147, 83)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 14)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "Nombre"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(270, 83)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(42, 14)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Valor"
        '
        'PctAyuda
        '
        Me.PctAyuda.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PctAyuda.Image = Global.PriviTix.My.Resources.Resources.Ayuda
        Me.PctAyuda.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PctAyuda.Location = New System.Drawing.Point(440, 3)
        Me.PctAyuda.Margin = New System.Windows.Forms.Padding(0)
        Me.PctAyuda.Name = "PctAyuda"
        Me.PctAyuda.Size = New System.Drawing.Size(25, 24)
        Me.PctAyuda.TabIndex = 99
        Me.PctAyuda.TabStop = False
        '
        'FrmTiposIVA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(468, 419)
        Me.Controls.Add(Me.PctAyuda)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pnTipoIvas)
        Me.Controls.Add(Me.btnEliminar)
        Me.Controls.Add(Me.btnAnnadir)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.cmbTiposIva)
        Me.Controls.Add(Me.lbTitulo)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmTiposIVA"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DigiFactIn Tipos de IVA"
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbTiposIva As System.Windows.Forms.ComboBox
    Friend WithEvents lbTitulo As System.Windows.Forms.Label
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Friend WithEvents btnAnnadir As System.Windows.Forms.Button
    Friend WithEvents pnTipoIvas As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PctAyuda As System.Windows.Forms.PictureBox
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents bordeDatos As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private TxtAddNombre As System.Windows.Forms.TextBox
    Private TxtAddValor As System.Windows.Forms.TextBox
    Private WithEvents btnAddNuevo As System.Windows.Forms.Button
End Class
