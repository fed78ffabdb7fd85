<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class FrmGestUsuario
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmGestUsuario))
        Me.grpAddUsuario = New System.Windows.Forms.GroupBox
        Me.cmbPlugins = New System.Windows.Forms.ComboBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnModificar = New System.Windows.Forms.Button
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtDominio = New System.Windows.Forms.TextBox
        Me.txtNombre = New System.Windows.Forms.TextBox
        Me.lbPassword = New System.Windows.Forms.Label
        Me.lbDominio = New System.Windows.Forms.Label
        Me.lbNombre = New System.Windows.Forms.Label
        Me.lbPlugins = New System.Windows.Forms.Label
        Me.lbCodUsuario = New System.Windows.Forms.Label
        Me.txtCodUsuario = New System.Windows.Forms.TextBox
        Me.txtConsumidor = New System.Windows.Forms.TextBox
        Me.lbConsumidor = New System.Windows.Forms.Label
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.btnAyuda = New System.Windows.Forms.Button
        Me.grpAddUsuario.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpAddUsuario
        '
        Me.grpAddUsuario.Controls.Add(Me.cmbPlugins)
        Me.grpAddUsuario.Controls.Add(Me.GroupBox1)
        Me.grpAddUsuario.Controls.Add(Me.lbPlugins)
        Me.grpAddUsuario.Controls.Add(Me.lbCodUsuario)
        Me.grpAddUsuario.Controls.Add(Me.txtCodUsuario)
        Me.grpAddUsuario.Controls.Add(Me.txtConsumidor)
        Me.grpAddUsuario.Controls.Add(Me.lbConsumidor)
        Me.grpAddUsuario.Location = New System.Drawing.Point(14, 12)
        Me.grpAddUsuario.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.grpAddUsuario.Name = "grpAddUsuario"
        Me.grpAddUsuario.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.grpAddUsuario.Size = New System.Drawing.Size(380, 256)
        Me.grpAddUsuario.TabIndex = 0
        Me.grpAddUsuario.TabStop = False
        Me.grpAddUsuario.Text = "Gestión Usuario"
        '
        'cmbPlugins
        '
        Me.cmbPlugins.FormattingEnabled = True
        Me.cmbPlugins.Location = New System.Drawing.Point(110, 80)
        Me.cmbPlugins.Name = "cmbPlugins"
        Me.cmbPlugins.Size = New System.Drawing.Size(252, 21)
        Me.cmbPlugins.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnModificar)
        Me.GroupBox1.Controls.Add(Me.txtPassword)
        Me.GroupBox1.Controls.Add(Me.txtDominio)
        Me.GroupBox1.Controls.Add(Me.txtNombre)
        Me.GroupBox1.Controls.Add(Me.lbPassword)
        Me.GroupBox1.Controls.Add(Me.lbDominio)
        Me.GroupBox1.Controls.Add(Me.lbNombre)
        Me.GroupBox1.Location = New System.Drawing.Point(7, 117)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(366, 133)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Usuario en Plugin"
        '
        'btnModificar
        '
        Me.btnModificar.Location = New System.Drawing.Point(195, 104)
        Me.btnModificar.Name = "btnModificar"
        Me.btnModificar.Size = New System.Drawing.Size(134, 23)
        Me.btnModificar.TabIndex = 3
        Me.btnModificar.Text = "Añadir / Modificar"
        Me.btnModificar.UseVisualStyleBackColor = True
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(97, 80)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(232, 20)
        Me.txtPassword.TabIndex = 2
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'txtDominio
        '
        Me.txtDominio.Location = New System.Drawing.Point(97, 51)
        Me.txtDominio.Name = "txtDominio"
        Me.txtDominio.Size = New System.Drawing.Size(232, 20)
        Me.txtDominio.TabIndex = 1
        '
        'txtNombre
        '
        Me.txtNombre.Location = New System.Drawing.Point(97, 22)
        Me.txtNombre.Name = "txtNombre"
        Me.txtNombre.Size = New System.Drawing.Size(232, 20)
        Me.txtNombre.TabIndex = 0
        '
        'lbPassword
        '
        Me.lbPassword.AutoSize = True
        Me.lbPassword.Location = New System.Drawing.Point(24, 83)
        Me.lbPassword.Name = "lbPassword"
        Me.lbPassword.Size = New System.Drawing.Size(61, 13)
        Me.lbPassword.TabIndex = 11
        Me.lbPassword.Text = "Password"
        '
        'lbDominio
        '
        Me.lbDominio.AutoSize = True
        Me.lbDominio.Location = New System.Drawing.Point(24, 54)
        Me.lbDominio.Name = "lbDominio"
        Me.lbDominio.Size = New System.Drawing.Size(54, 13)
        Me.lbDominio.TabIndex = 10
        Me.lbDominio.Text = "Dominio"
        '
        'lbNombre
        '
        Me.lbNombre.AutoSize = True
        Me.lbNombre.Location = New System.Drawing.Point(24, 25)
        Me.lbNombre.Name = "lbNombre"
        Me.lbNombre.Size = New System.Drawing.Size(52, 13)
        Me.lbNombre.TabIndex = 9
        Me.lbNombre.Text = "Nombre"
        '
        'lbPlugins
        '
        Me.lbPlugins.AutoSize = True
        Me.lbPlugins.Location = New System.Drawing.Point(13, 83)
        Me.lbPlugins.Name = "lbPlugins"
        Me.lbPlugins.Size = New System.Drawing.Size(47, 13)
        Me.lbPlugins.TabIndex = 17
        Me.lbPlugins.Text = "Plugins"
        '
        'lbCodUsuario
        '
        Me.lbCodUsuario.AutoSize = True
        Me.lbCodUsuario.Location = New System.Drawing.Point(13, 54)
        Me.lbCodUsuario.Name = "lbCodUsuario"
        Me.lbCodUsuario.Size = New System.Drawing.Size(94, 13)
        Me.lbCodUsuario.TabIndex = 15
        Me.lbCodUsuario.Text = "Codigo Usuario"
        '
        'txtCodUsuario
        '
        Me.txtCodUsuario.Location = New System.Drawing.Point(110, 51)
        Me.txtCodUsuario.Name = "txtCodUsuario"
        Me.txtCodUsuario.ReadOnly = True
        Me.txtCodUsuario.Size = New System.Drawing.Size(252, 20)
        Me.txtCodUsuario.TabIndex = 1
        '
        'txtConsumidor
        '
        Me.txtConsumidor.Location = New System.Drawing.Point(110, 22)
        Me.txtConsumidor.Name = "txtConsumidor"
        Me.txtConsumidor.ReadOnly = True
        Me.txtConsumidor.Size = New System.Drawing.Size(252, 20)
        Me.txtConsumidor.TabIndex = 0
        '
        'lbConsumidor
        '
        Me.lbConsumidor.AutoSize = True
        Me.lbConsumidor.Location = New System.Drawing.Point(13, 25)
        Me.lbConsumidor.Name = "lbConsumidor"
        Me.lbConsumidor.Size = New System.Drawing.Size(76, 13)
        Me.lbConsumidor.TabIndex = 4
        Me.lbConsumidor.Text = "Consumidor"
        '
        'btnAceptar
        '
        Me.btnAceptar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAceptar.Location = New System.Drawing.Point(308, 274)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(87, 23)
        Me.btnAceptar.TabIndex = 1
        Me.btnAceptar.Text = "&Salir"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnAyuda
        '
        Me.btnAyuda.Image = CType(resources.GetObject("btnAyuda.Image"), System.Drawing.Image)
        Me.btnAyuda.Location = New System.Drawing.Point(14, 274)
        Me.btnAyuda.Name = "btnAyuda"
        Me.btnAyuda.Size = New System.Drawing.Size(100, 23)
        Me.btnAyuda.TabIndex = 2
        Me.btnAyuda.Text = "A&yuda (F1)"
        Me.btnAyuda.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAyuda.UseVisualStyleBackColor = True
        '
        'FrmGestUsuario
        '
        Me.AcceptButton = Me.btnAceptar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnAceptar
        Me.ClientSize = New System.Drawing.Size(407, 301)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnAyuda)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.grpAddUsuario)
        Me.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "FrmGestUsuario"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Gestión Usuario"
        Me.grpAddUsuario.ResumeLayout(False)
        Me.grpAddUsuario.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpAddUsuario As System.Windows.Forms.GroupBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents txtConsumidor As System.Windows.Forms.TextBox
    Friend WithEvents lbConsumidor As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtDominio As System.Windows.Forms.TextBox
    Friend WithEvents txtNombre As System.Windows.Forms.TextBox
    Friend WithEvents txtCodUsuario As System.Windows.Forms.TextBox
    Friend WithEvents lbPassword As System.Windows.Forms.Label
    Friend WithEvents lbDominio As System.Windows.Forms.Label
    Friend WithEvents lbNombre As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbPlugins As System.Windows.Forms.ComboBox
    Friend WithEvents lbPlugins As System.Windows.Forms.Label
    Friend WithEvents lbCodUsuario As System.Windows.Forms.Label
    Friend WithEvents btnModificar As System.Windows.Forms.Button
    Friend WithEvents btnAyuda As System.Windows.Forms.Button
End Class
