<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMensajesError
    Inherits System.Windows.Forms.Form

    'Form se reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMensajesError))
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.btnContinuar = New System.Windows.Forms.Button()
        Me.btnRevisar = New System.Windows.Forms.Button()
        Me.lbinfo = New System.Windows.Forms.Label()
        Me.btnValidar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.BackColor = System.Drawing.Color.White
        Me.TextBox1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.ForeColor = System.Drawing.Color.Red
        Me.TextBox1.Location = New System.Drawing.Point(16, 12)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(603, 362)
        Me.TextBox1.TabIndex = 2
        '
        'btnContinuar
        '
        Me.btnContinuar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnContinuar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnContinuar.Image = My.Resources.Resources.cancelar
        Me.btnContinuar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnContinuar.Location = New System.Drawing.Point(517, 442)
        Me.btnContinuar.Name = "btnContinuar"
        Me.btnContinuar.Size = New System.Drawing.Size(99, 27)
        Me.btnContinuar.TabIndex = 1
        Me.btnContinuar.Text = "&Continuar"
        Me.btnContinuar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnContinuar.UseVisualStyleBackColor = True
        Me.btnContinuar.Visible = False
        '
        'btnRevisar
        '
        Me.btnRevisar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRevisar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnRevisar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnRevisar.Image = My.Resources.Resources.aceptar
        Me.btnRevisar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRevisar.Location = New System.Drawing.Point(371, 442)
        Me.btnRevisar.Name = "btnRevisar"
        Me.btnRevisar.Size = New System.Drawing.Size(140, 27)
        Me.btnRevisar.TabIndex = 0
        Me.btnRevisar.Text = "&Revisar los datos"
        Me.btnRevisar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnRevisar.UseVisualStyleBackColor = True
        Me.btnRevisar.Visible = False
        '
        'lbinfo
        '
        Me.lbinfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbinfo.Location = New System.Drawing.Point(13, 388)
        Me.lbinfo.Name = "lbinfo"
        Me.lbinfo.Size = New System.Drawing.Size(610, 66)
        Me.lbinfo.TabIndex = 3
        Me.lbinfo.Text = resources.GetString("lbinfo.Text")
        Me.lbinfo.Visible = False
        '
        'btnValidar
        '
        Me.btnValidar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnValidar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnValidar.Image = My.Resources.Resources.aceptar
        Me.btnValidar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnValidar.Location = New System.Drawing.Point(225, 442)
        Me.btnValidar.Name = "btnValidar"
        Me.btnValidar.Size = New System.Drawing.Size(140, 27)
        Me.btnValidar.TabIndex = 4
        Me.btnValidar.Text = "&Validar los datos"
        Me.btnValidar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnValidar.UseVisualStyleBackColor = True
        Me.btnValidar.Visible = False
        '
        'FrmMensajesError
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(632, 490)
        Me.Controls.Add(Me.btnValidar)
        Me.Controls.Add(Me.btnContinuar)
        Me.Controls.Add(Me.btnRevisar)
        Me.Controls.Add(Me.lbinfo)
        Me.Controls.Add(Me.TextBox1)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MinimumSize = New System.Drawing.Size(640, 480)
        Me.Name = "FrmMensajesError"
        Me.Text = "Advertencias"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents btnContinuar As System.Windows.Forms.Button
    Friend WithEvents btnRevisar As System.Windows.Forms.Button
    Friend WithEvents lbinfo As System.Windows.Forms.Label
    Friend WithEvents btnValidar As System.Windows.Forms.Button
End Class
