<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmGestUsuarios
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmGestUsuarios))
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.grpGestionUsuarios = New System.Windows.Forms.GroupBox()
        Me.grpUsuario = New System.Windows.Forms.GroupBox()
        Me.grpPluginUsuario = New System.Windows.Forms.GroupBox()
        Me.btnModificar = New System.Windows.Forms.Button()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtDominio = New System.Windows.Forms.TextBox()
        Me.txtNombre = New System.Windows.Forms.TextBox()
        Me.lbPwd = New System.Windows.Forms.Label()
        Me.lbDominio = New System.Windows.Forms.Label()
        Me.lbNombre = New System.Windows.Forms.Label()
        Me.lbPluginUusuario = New System.Windows.Forms.Label()
        Me.cmbPluginUsuario = New System.Windows.Forms.ComboBox()
        Me.lbCodUsuario = New System.Windows.Forms.Label()
        Me.txtCodUsuario = New System.Windows.Forms.TextBox()
        Me.btnEliminarUsuario = New System.Windows.Forms.Button()
        Me.btnAddUsuario = New System.Windows.Forms.Button()
        Me.lbUsuarios = New System.Windows.Forms.Label()
        Me.cmbCodUsuarios = New System.Windows.Forms.ComboBox()
        Me.txtConsumidor = New System.Windows.Forms.TextBox()
        Me.lbConsumidor = New System.Windows.Forms.Label()
        Me.btnAyuda = New System.Windows.Forms.Button()
        Me.grpGestionUsuarios.SuspendLayout()
        Me.grpUsuario.SuspendLayout()
        Me.grpPluginUsuario.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnAceptar
        '
        Me.btnAceptar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnAceptar.Location = New System.Drawing.Point(229, 336)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(77, 23)
        Me.btnAceptar.TabIndex = 1
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Location = New System.Drawing.Point(312, 336)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(77, 23)
        Me.btnCancelar.TabIndex = 2
        Me.btnCancelar.Text = "&Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'grpGestionUsuarios
        '
        Me.grpGestionUsuarios.Controls.Add(Me.grpUsuario)
        Me.grpGestionUsuarios.Controls.Add(Me.btnEliminarUsuario)
        Me.grpGestionUsuarios.Controls.Add(Me.btnAddUsuario)
        Me.grpGestionUsuarios.Controls.Add(Me.lbUsuarios)
        Me.grpGestionUsuarios.Controls.Add(Me.cmbCodUsuarios)
        Me.grpGestionUsuarios.Controls.Add(Me.txtConsumidor)
        Me.grpGestionUsuarios.Controls.Add(Me.lbConsumidor)
        Me.grpGestionUsuarios.Location = New System.Drawing.Point(14, 12)
        Me.grpGestionUsuarios.Name = "grpGestionUsuarios"
        Me.grpGestionUsuarios.Size = New System.Drawing.Size(381, 318)
        Me.grpGestionUsuarios.TabIndex = 0
        Me.grpGestionUsuarios.TabStop = False
        Me.grpGestionUsuarios.Text = "Gestión de Usuarios"
        '
        'grpUsuario
        '
        Me.grpUsuario.Controls.Add(Me.grpPluginUsuario)
        Me.grpUsuario.Controls.Add(Me.lbPluginUusuario)
        Me.grpUsuario.Controls.Add(Me.cmbPluginUsuario)
        Me.grpUsuario.Controls.Add(Me.lbCodUsuario)
        Me.grpUsuario.Controls.Add(Me.txtCodUsuario)
        Me.grpUsuario.Enabled = False
        Me.grpUsuario.Location = New System.Drawing.Point(13, 101)
        Me.grpUsuario.Name = "grpUsuario"
        Me.grpUsuario.Size = New System.Drawing.Size(353, 211)
        Me.grpUsuario.TabIndex = 3
        Me.grpUsuario.TabStop = False
        Me.grpUsuario.Text = "Usuario"
        '
        'grpPluginUsuario
        '
        Me.grpPluginUsuario.Controls.Add(Me.btnModificar)
        Me.grpPluginUsuario.Controls.Add(Me.txtPassword)
        Me.grpPluginUsuario.Controls.Add(Me.txtDominio)
        Me.grpPluginUsuario.Controls.Add(Me.txtNombre)
        Me.grpPluginUsuario.Controls.Add(Me.lbPwd)
        Me.grpPluginUsuario.Controls.Add(Me.lbDominio)
        Me.grpPluginUsuario.Controls.Add(Me.lbNombre)
        Me.grpPluginUsuario.Location = New System.Drawing.Point(6, 83)
        Me.grpPluginUsuario.Name = "grpPluginUsuario"
        Me.grpPluginUsuario.Size = New System.Drawing.Size(341, 122)
        Me.grpPluginUsuario.TabIndex = 1
        Me.grpPluginUsuario.TabStop = False
        Me.grpPluginUsuario.Text = "Datos Usuario en Plugin"
        '
        'btnModificar
        '
        Me.btnModificar.Location = New System.Drawing.Point(214, 93)
        Me.btnModificar.Name = "btnModificar"
        Me.btnModificar.Size = New System.Drawing.Size(118, 23)
        Me.btnModificar.TabIndex = 3
        Me.btnModificar.Text = "Modificar"
        Me.btnModificar.UseVisualStyleBackColor = True
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(118, 69)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(214, 20)
        Me.txtPassword.TabIndex = 2
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'txtDominio
        '
        Me.txtDominio.Location = New System.Drawing.Point(118, 46)
        Me.txtDominio.Name = "txtDominio"
        Me.txtDominio.Size = New System.Drawing.Size(214, 20)
        Me.txtDominio.TabIndex = 1
        '
        'txtNombre
        '
        Me.txtNombre.Location = New System.Drawing.Point(118, 23)
        Me.txtNombre.Name = "txtNombre"
        Me.txtNombre.Size = New System.Drawing.Size(214, 20)
        Me.txtNombre.TabIndex = 0
        '
        'lbPwd
        '
        Me.lbPwd.AutoSize = True
        Me.lbPwd.Location = New System.Drawing.Point(17, 72)
        Me.lbPwd.Name = "lbPwd"
        Me.lbPwd.Size = New System.Drawing.Size(61, 13)
        Me.lbPwd.TabIndex = 3
        Me.lbPwd.Text = "Password"
        '
        'lbDominio
        '
        Me.lbDominio.AutoSize = True
        Me.lbDominio.Location = New System.Drawing.Point(17, 49)
        Me.lbDominio.Name = "lbDominio"
        Me.lbDominio.Size = New System.Drawing.Size(54, 13)
        Me.lbDominio.TabIndex = 2
        Me.lbDominio.Text = "Dominio"
        '
        'lbNombre
        '
        Me.lbNombre.AutoSize = True
        Me.lbNombre.Location = New System.Drawing.Point(17, 26)
        Me.lbNombre.Name = "lbNombre"
        Me.lbNombre.Size = New System.Drawing.Size(52, 13)
        Me.lbNombre.TabIndex = 1
        Me.lbNombre.Text = "Nombre"
        '
        'lbPluginUusuario
        '
        Me.lbPluginUusuario.AutoSize = True
        Me.lbPluginUusuario.Location = New System.Drawing.Point(24, 57)
        Me.lbPluginUusuario.Name = "lbPluginUusuario"
        Me.lbPluginUusuario.Size = New System.Drawing.Size(41, 13)
        Me.lbPluginUusuario.TabIndex = 10
        Me.lbPluginUusuario.Text = "Plugin"
        '
        'cmbPluginUsuario
        '
        Me.cmbPluginUsuario.FormattingEnabled = True
        Me.cmbPluginUsuario.Location = New System.Drawing.Point(124, 57)
        Me.cmbPluginUsuario.Name = "cmbPluginUsuario"
        Me.cmbPluginUsuario.Size = New System.Drawing.Size(214, 21)
        Me.cmbPluginUsuario.TabIndex = 0
        '
        'lbCodUsuario
        '
        Me.lbCodUsuario.AutoSize = True
        Me.lbCodUsuario.Location = New System.Drawing.Point(24, 34)
        Me.lbCodUsuario.Name = "lbCodUsuario"
        Me.lbCodUsuario.Size = New System.Drawing.Size(94, 13)
        Me.lbCodUsuario.TabIndex = 7
        Me.lbCodUsuario.Text = "Codigo Usuario"
        '
        'txtCodUsuario
        '
        Me.txtCodUsuario.Location = New System.Drawing.Point(124, 31)
        Me.txtCodUsuario.Name = "txtCodUsuario"
        Me.txtCodUsuario.ReadOnly = True
        Me.txtCodUsuario.Size = New System.Drawing.Size(214, 20)
        Me.txtCodUsuario.TabIndex = 4
        '
        'btnEliminarUsuario
        '
        Me.btnEliminarUsuario.Location = New System.Drawing.Point(248, 72)
        Me.btnEliminarUsuario.Name = "btnEliminarUsuario"
        Me.btnEliminarUsuario.Size = New System.Drawing.Size(118, 23)
        Me.btnEliminarUsuario.TabIndex = 2
        Me.btnEliminarUsuario.Text = "Eliminar Usuario"
        Me.btnEliminarUsuario.UseVisualStyleBackColor = True
        '
        'btnAddUsuario
        '
        Me.btnAddUsuario.Location = New System.Drawing.Point(124, 72)
        Me.btnAddUsuario.Name = "btnAddUsuario"
        Me.btnAddUsuario.Size = New System.Drawing.Size(118, 23)
        Me.btnAddUsuario.TabIndex = 1
        Me.btnAddUsuario.Text = "Nuevo Usuario"
        Me.btnAddUsuario.UseVisualStyleBackColor = True
        '
        'lbUsuarios
        '
        Me.lbUsuarios.AutoSize = True
        Me.lbUsuarios.Location = New System.Drawing.Point(9, 48)
        Me.lbUsuarios.Name = "lbUsuarios"
        Me.lbUsuarios.Size = New System.Drawing.Size(56, 13)
        Me.lbUsuarios.TabIndex = 5
        Me.lbUsuarios.Text = "Usuarios"
        '
        'cmbCodUsuarios
        '
        Me.cmbCodUsuarios.FormattingEnabled = True
        Me.cmbCodUsuarios.Location = New System.Drawing.Point(100, 45)
        Me.cmbCodUsuarios.Name = "cmbCodUsuarios"
        Me.cmbCodUsuarios.Size = New System.Drawing.Size(266, 21)
        Me.cmbCodUsuarios.TabIndex = 0
        '
        'txtConsumidor
        '
        Me.txtConsumidor.Location = New System.Drawing.Point(100, 19)
        Me.txtConsumidor.Name = "txtConsumidor"
        Me.txtConsumidor.ReadOnly = True
        Me.txtConsumidor.Size = New System.Drawing.Size(266, 20)
        Me.txtConsumidor.TabIndex = 0
        '
        'lbConsumidor
        '
        Me.lbConsumidor.AutoSize = True
        Me.lbConsumidor.Location = New System.Drawing.Point(9, 22)
        Me.lbConsumidor.Name = "lbConsumidor"
        Me.lbConsumidor.Size = New System.Drawing.Size(76, 13)
        Me.lbConsumidor.TabIndex = 2
        Me.lbConsumidor.Text = "Consumidor"
        '
        'btnAyuda
        '
        Me.btnAyuda.Image = CType(resources.GetObject("btnAyuda.Image"), System.Drawing.Image)
        Me.btnAyuda.Location = New System.Drawing.Point(14, 336)
        Me.btnAyuda.Name = "btnAyuda"
        Me.btnAyuda.Size = New System.Drawing.Size(100, 23)
        Me.btnAyuda.TabIndex = 3
        Me.btnAyuda.Text = "A&yuda (F1)"
        Me.btnAyuda.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAyuda.UseVisualStyleBackColor = True
        '
        'FrmGestUsuarios
        '
        Me.AcceptButton = Me.btnAceptar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(407, 371)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnAyuda)
        Me.Controls.Add(Me.grpGestionUsuarios)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.btnCancelar)
        Me.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FrmGestUsuarios"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Gestión Usuarios"
        Me.grpGestionUsuarios.ResumeLayout(False)
        Me.grpGestionUsuarios.PerformLayout()
        Me.grpUsuario.ResumeLayout(False)
        Me.grpUsuario.PerformLayout()
        Me.grpPluginUsuario.ResumeLayout(False)
        Me.grpPluginUsuario.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents grpGestionUsuarios As System.Windows.Forms.GroupBox
    Friend WithEvents txtConsumidor As System.Windows.Forms.TextBox
    Friend WithEvents lbConsumidor As System.Windows.Forms.Label
    Friend WithEvents grpUsuario As System.Windows.Forms.GroupBox
    Friend WithEvents btnEliminarUsuario As System.Windows.Forms.Button
    Friend WithEvents btnAddUsuario As System.Windows.Forms.Button
    Friend WithEvents lbUsuarios As System.Windows.Forms.Label
    Friend WithEvents cmbCodUsuarios As System.Windows.Forms.ComboBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lbCodUsuario As System.Windows.Forms.Label
    Friend WithEvents txtDominio As System.Windows.Forms.TextBox
    Friend WithEvents txtNombre As System.Windows.Forms.TextBox
    Friend WithEvents txtCodUsuario As System.Windows.Forms.TextBox
    Friend WithEvents lbPwd As System.Windows.Forms.Label
    Friend WithEvents lbDominio As System.Windows.Forms.Label
    Friend WithEvents lbNombre As System.Windows.Forms.Label
    Friend WithEvents grpPluginUsuario As System.Windows.Forms.GroupBox
    Friend WithEvents lbPluginUusuario As System.Windows.Forms.Label
    Friend WithEvents cmbPluginUsuario As System.Windows.Forms.ComboBox
    Friend WithEvents btnModificar As System.Windows.Forms.Button
    Friend WithEvents btnAyuda As System.Windows.Forms.Button
End Class
