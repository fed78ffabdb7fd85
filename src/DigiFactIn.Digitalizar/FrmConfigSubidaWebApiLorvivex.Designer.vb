<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigSubidaWebApiLorvivex
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmConfigSubidaWebApiLorvivex))
        Me.cbEnvio = New System.Windows.Forms.CheckBox()
        Me.txtUrlServicio = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtUsuarioServicio = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtPassServicio = New System.Windows.Forms.MaskedTextBox()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.cbEliminarArchivo = New System.Windows.Forms.CheckBox()
        Me.cbFirmarServidor = New System.Windows.Forms.CheckBox()
        Me.cbCrearTif = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbCertificado = New System.Windows.Forms.ComboBox()
        Me.loginWebApi = New System.Windows.Forms.Button()
        Me.cbNoMostrarProgreso = New System.Windows.Forms.CheckBox()
        Me.tbNumReintentos = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tbRetardo = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbEnvio
        '
        Me.cbEnvio.AutoSize = True
        Me.cbEnvio.Font = New System.Drawing.Font("MS Reference Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbEnvio.Location = New System.Drawing.Point(6, 29)
        Me.cbEnvio.Name = "cbEnvio"
        Me.cbEnvio.Size = New System.Drawing.Size(293, 20)
        Me.cbEnvio.TabIndex = 0
        Me.cbEnvio.Text = "Firmar en local y subir el archivo firmado"
        Me.cbEnvio.UseVisualStyleBackColor = True
        '
        'txtUrlServicio
        '
        Me.txtUrlServicio.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUrlServicio.Location = New System.Drawing.Point(16, 35)
        Me.txtUrlServicio.Name = "txtUrlServicio"
        Me.txtUrlServicio.Size = New System.Drawing.Size(343, 20)
        Me.txtUrlServicio.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS Reference Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(137, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Url del servicio Web"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS Reference Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(16, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Usuario"
        '
        'txtUsuarioServicio
        '
        Me.txtUsuarioServicio.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUsuarioServicio.Location = New System.Drawing.Point(16, 77)
        Me.txtUsuarioServicio.Name = "txtUsuarioServicio"
        Me.txtUsuarioServicio.Size = New System.Drawing.Size(187, 20)
        Me.txtUsuarioServicio.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("MS Reference Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(209, 58)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(82, 16)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Contraseña"
        '
        'txtPassServicio
        '
        Me.txtPassServicio.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPassServicio.Location = New System.Drawing.Point(209, 77)
        Me.txtPassServicio.Name = "txtPassServicio"
        Me.txtPassServicio.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassServicio.Size = New System.Drawing.Size(187, 20)
        Me.txtPassServicio.TabIndex = 7
        '
        'btnAceptar
        '
        Me.btnAceptar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAceptar.Image = My.Resources.Resources.aceptar
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(339, 395)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(75, 23)
        Me.btnAceptar.TabIndex = 8
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.Image = My.Resources.Resources.prohibitivo
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(258, 395)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelar.TabIndex = 9
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'cbEliminarArchivo
        '
        Me.cbEliminarArchivo.AutoSize = True
        Me.cbEliminarArchivo.Font = New System.Drawing.Font("MS Reference Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbEliminarArchivo.Location = New System.Drawing.Point(24, 372)
        Me.cbEliminarArchivo.Name = "cbEliminarArchivo"
        Me.cbEliminarArchivo.Size = New System.Drawing.Size(197, 20)
        Me.cbEliminarArchivo.TabIndex = 10
        Me.cbEliminarArchivo.Text = "Eliminar originales en local"
        Me.cbEliminarArchivo.UseVisualStyleBackColor = True
        '
        'cbFirmarServidor
        '
        Me.cbFirmarServidor.AutoSize = True
        Me.cbFirmarServidor.Font = New System.Drawing.Font("MS Reference Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbFirmarServidor.Location = New System.Drawing.Point(6, 58)
        Me.cbFirmarServidor.Name = "cbFirmarServidor"
        Me.cbFirmarServidor.Size = New System.Drawing.Size(213, 20)
        Me.cbFirmarServidor.TabIndex = 11
        Me.cbFirmarServidor.Text = "Firmar archivo en el servidor"
        Me.cbFirmarServidor.UseVisualStyleBackColor = True
        '
        'cbCrearTif
        '
        Me.cbCrearTif.AutoSize = True
        Me.cbCrearTif.Font = New System.Drawing.Font("MS Reference Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbCrearTif.Location = New System.Drawing.Point(24, 346)
        Me.cbCrearTif.Name = "cbCrearTif"
        Me.cbCrearTif.Size = New System.Drawing.Size(174, 20)
        Me.cbCrearTif.TabIndex = 12
        Me.cbCrearTif.Text = "Crear tif en el servidor"
        Me.cbCrearTif.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbEnvio)
        Me.GroupBox1.Controls.Add(Me.cbFirmarServidor)
        Me.GroupBox1.Location = New System.Drawing.Point(18, 251)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(376, 89)
        Me.GroupBox1.TabIndex = 13
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Configuración de la firma del documento"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.cbCertificado)
        Me.GroupBox2.Controls.Add(Me.loginWebApi)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.txtUrlServicio)
        Me.GroupBox2.Controls.Add(Me.txtUsuarioServicio)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.txtPassServicio)
        Me.GroupBox2.Location = New System.Drawing.Point(18, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(406, 172)
        Me.GroupBox2.TabIndex = 14
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Configuración del servidor"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("MS Reference Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(16, 100)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(78, 16)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Certificado"
        '
        'cbCertificado
        '
        Me.cbCertificado.Enabled = False
        Me.cbCertificado.FormattingEnabled = True
        Me.cbCertificado.Location = New System.Drawing.Point(13, 119)
        Me.cbCertificado.Name = "cbCertificado"
        Me.cbCertificado.Size = New System.Drawing.Size(285, 21)
        Me.cbCertificado.TabIndex = 16
        '
        'loginWebApi
        '
        Me.loginWebApi.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.loginWebApi.Image = My.Resources.Resources.aceptar
        Me.loginWebApi.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.loginWebApi.Location = New System.Drawing.Point(306, 143)
        Me.loginWebApi.Name = "loginWebApi"
        Me.loginWebApi.Size = New System.Drawing.Size(90, 23)
        Me.loginWebApi.TabIndex = 15
        Me.loginWebApi.Text = "Comprobar"
        Me.loginWebApi.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.loginWebApi.UseVisualStyleBackColor = True
        '
        'cbNoMostrarProgreso
        '
        Me.cbNoMostrarProgreso.AutoSize = True
        Me.cbNoMostrarProgreso.Font = New System.Drawing.Font("MS Reference Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbNoMostrarProgreso.Location = New System.Drawing.Point(18, 234)
        Me.cbNoMostrarProgreso.Name = "cbNoMostrarProgreso"
        Me.cbNoMostrarProgreso.Size = New System.Drawing.Size(315, 20)
        Me.cbNoMostrarProgreso.TabIndex = 15
        Me.cbNoMostrarProgreso.Text = "No mostrar mensajes de progreso de subida"
        Me.cbNoMostrarProgreso.UseVisualStyleBackColor = True
        Me.cbNoMostrarProgreso.Visible = False
        '
        'tbNumReintentos
        '
        Me.tbNumReintentos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbNumReintentos.Location = New System.Drawing.Point(279, 186)
        Me.tbNumReintentos.Name = "tbNumReintentos"
        Me.tbNumReintentos.Size = New System.Drawing.Size(39, 20)
        Me.tbNumReintentos.TabIndex = 16
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("MS Reference Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(21, 190)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(229, 16)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Nº de reintentos de subida (1-5)."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("MS Reference Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(21, 212)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(246, 16)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "Retardo en milisegundos (500-5000)"
        '
        'tbRetardo
        '
        Me.tbRetardo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbRetardo.Location = New System.Drawing.Point(279, 208)
        Me.tbRetardo.Name = "tbRetardo"
        Me.tbRetardo.Size = New System.Drawing.Size(39, 20)
        Me.tbRetardo.TabIndex = 19
        '
        'FrmConfigSubidaWebApiLorvivex
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(431, 427)
        Me.Controls.Add(Me.tbRetardo)
        Me.Controls.Add(Me.tbNumReintentos)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cbNoMostrarProgreso)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cbCrearTif)
        Me.Controls.Add(Me.cbEliminarArchivo)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmConfigSubidaWebApiLorvivex"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configuracion del servicio de subida a la webapi"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbEnvio As System.Windows.Forms.CheckBox
    Friend WithEvents txtUrlServicio As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtUsuarioServicio As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPassServicio As System.Windows.Forms.MaskedTextBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents cbEliminarArchivo As System.Windows.Forms.CheckBox
    Friend WithEvents cbFirmarServidor As System.Windows.Forms.CheckBox
    Friend WithEvents cbCrearTif As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cbCertificado As System.Windows.Forms.ComboBox
    Friend WithEvents loginWebApi As System.Windows.Forms.Button
    Friend WithEvents cbNoMostrarProgreso As System.Windows.Forms.CheckBox
    Friend WithEvents tbNumReintentos As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tbRetardo As System.Windows.Forms.TextBox
End Class
