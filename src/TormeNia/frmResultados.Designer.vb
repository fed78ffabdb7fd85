<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmResultados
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmResultados))
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.pnResultados = New System.Windows.Forms.Panel()
        Me.lbFiltro = New System.Windows.Forms.Label()
        Me.txtFiltro = New System.Windows.Forms.TextBox()
        Me.btnAyuda = New System.Windows.Forms.Button()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.rctResultados = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.lbPlugin = New System.Windows.Forms.Label()
        Me.lbNombreDocumento = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnSalir
        '
        Me.btnSalir.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Location = New System.Drawing.Point(640, 377)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(101, 23)
        Me.btnSalir.TabIndex = 5
        Me.btnSalir.Text = "&Salir"
        Me.btnSalir.UseVisualStyleBackColor = True
        '
        'pnResultados
        '
        Me.pnResultados.AutoScroll = True
        Me.pnResultados.Location = New System.Drawing.Point(12, 71)
        Me.pnResultados.Name = "pnResultados"
        Me.pnResultados.Size = New System.Drawing.Size(730, 300)
        Me.pnResultados.TabIndex = 6
        '
        'lbFiltro
        '
        Me.lbFiltro.AutoSize = True
        Me.lbFiltro.Location = New System.Drawing.Point(12, 9)
        Me.lbFiltro.Name = "lbFiltro"
        Me.lbFiltro.Size = New System.Drawing.Size(113, 13)
        Me.lbFiltro.TabIndex = 7
        Me.lbFiltro.Text = "Filtro de Búsqueda"
        '
        'txtFiltro
        '
        Me.txtFiltro.Location = New System.Drawing.Point(131, 6)
        Me.txtFiltro.Multiline = True
        Me.txtFiltro.Name = "txtFiltro"
        Me.txtFiltro.ReadOnly = True
        Me.txtFiltro.Size = New System.Drawing.Size(609, 36)
        Me.txtFiltro.TabIndex = 8
        '
        'btnAyuda
        '
        Me.btnAyuda.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAyuda.Image = CType(resources.GetObject("btnAyuda.Image"), System.Drawing.Image)
        Me.btnAyuda.Location = New System.Drawing.Point(12, 377)
        Me.btnAyuda.Name = "btnAyuda"
        Me.btnAyuda.Size = New System.Drawing.Size(100, 23)
        Me.btnAyuda.TabIndex = 9
        Me.btnAyuda.Text = "A&yuda (F1)"
        Me.btnAyuda.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAyuda.UseVisualStyleBackColor = True
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.rctResultados})
        Me.ShapeContainer1.Size = New System.Drawing.Size(754, 402)
        Me.ShapeContainer1.TabIndex = 10
        Me.ShapeContainer1.TabStop = False
        '
        'rctResultados
        '
        Me.rctResultados.BorderStyle = System.Drawing.Drawing2D.DashStyle.DashDot
        Me.rctResultados.Location = New System.Drawing.Point(11, 70)
        Me.rctResultados.Name = "rctResultados"
        Me.rctResultados.Size = New System.Drawing.Size(731, 301)
        '
        'lbPlugin
        '
        Me.lbPlugin.AutoSize = True
        Me.lbPlugin.Location = New System.Drawing.Point(65, 54)
        Me.lbPlugin.Name = "lbPlugin"
        Me.lbPlugin.Size = New System.Drawing.Size(41, 13)
        Me.lbPlugin.TabIndex = 11
        Me.lbPlugin.Text = "Plugin"
        '
        'lbNombreDocumento
        '
        Me.lbNombreDocumento.AutoSize = True
        Me.lbNombreDocumento.Location = New System.Drawing.Point(183, 54)
        Me.lbNombreDocumento.Name = "lbNombreDocumento"
        Me.lbNombreDocumento.Size = New System.Drawing.Size(121, 13)
        Me.lbNombreDocumento.TabIndex = 12
        Me.lbNombreDocumento.Text = "Nombre Documento"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(431, 54)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(127, 13)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Acceso a Documento"
        '
        'FrmResultados
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnSalir
        Me.ClientSize = New System.Drawing.Size(754, 402)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lbNombreDocumento)
        Me.Controls.Add(Me.lbPlugin)
        Me.Controls.Add(Me.btnAyuda)
        Me.Controls.Add(Me.txtFiltro)
        Me.Controls.Add(Me.lbFiltro)
        Me.Controls.Add(Me.pnResultados)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.Name = "FrmResultados"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Resultados"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents pnResultados As System.Windows.Forms.Panel
    Friend WithEvents lbFiltro As System.Windows.Forms.Label
    Friend WithEvents txtFiltro As System.Windows.Forms.TextBox
    Friend WithEvents btnAyuda As System.Windows.Forms.Button
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents rctResultados As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents lbPlugin As System.Windows.Forms.Label
    Friend WithEvents lbNombreDocumento As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
