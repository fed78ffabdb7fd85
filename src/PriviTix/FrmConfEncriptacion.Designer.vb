<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfEncriptacion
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmConfEncriptacion))
        btnGuardar = New Button()
        lbDescripcion = New Label()
        txtPasswordPropietario = New TextBox()
        lbPassword = New Label()
        txtPasswordUsuario = New TextBox()
        Label1 = New Label()
        txtConfirmacionPasswordPropietario = New TextBox()
        Label2 = New Label()
        Label3 = New Label()
        Label4 = New Label()
        txtConfirmacionPasswordUsuario = New TextBox()
        Label5 = New Label()
        SuspendLayout()
        ' 
        ' btnGuardar
        ' 
        btnGuardar.Location = New Point(176, 235)
        btnGuardar.Name = "btnGuardar"
        btnGuardar.Size = New Size(105, 45)
        btnGuardar.TabIndex = 14
        btnGuardar.Text = "Guardar"
        btnGuardar.UseVisualStyleBackColor = True
        ' 
        ' lbDescripcion
        ' 
        lbDescripcion.AutoSize = True
        lbDescripcion.Font = New Font("Microsoft Sans Serif", 9.75F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        lbDescripcion.Location = New Point(121, 25)
        lbDescripcion.Name = "lbDescripcion"
        lbDescripcion.Size = New Size(207, 16)
        lbDescripcion.TabIndex = 14
        lbDescripcion.Text = "Configure la encriptación del PDF"
        lbDescripcion.TextAlign = ContentAlignment.MiddleCenter
        ' 
        ' txtPasswordPropietario
        ' 
        txtPasswordPropietario.Location = New Point(125, 66)
        txtPasswordPropietario.Name = "txtPasswordPropietario"
        txtPasswordPropietario.PasswordChar = "*"c
        txtPasswordPropietario.Size = New Size(321, 20)
        txtPasswordPropietario.TabIndex = 10
        ' 
        ' lbPassword
        ' 
        lbPassword.AutoSize = True
        lbPassword.Location = New Point(5, 69)
        lbPassword.Name = "lbPassword"
        lbPassword.Size = New Size(117, 13)
        lbPassword.TabIndex = 13
        lbPassword.Text = "Contraseña Propietario:"
        ' 
        ' txtPasswordUsuario
        ' 
        txtPasswordUsuario.Location = New Point(125, 151)
        txtPasswordUsuario.Name = "txtPasswordUsuario"
        txtPasswordUsuario.PasswordChar = "*"c
        txtPasswordUsuario.Size = New Size(321, 20)
        txtPasswordUsuario.TabIndex = 12
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(5, 154)
        Label1.Name = "Label1"
        Label1.Size = New Size(103, 13)
        Label1.TabIndex = 17
        Label1.Text = "Contraseña Usuario:"
        ' 
        ' txtConfirmacionPasswordPropietario
        ' 
        txtConfirmacionPasswordPropietario.Location = New Point(125, 107)
        txtConfirmacionPasswordPropietario.Name = "txtConfirmacionPasswordPropietario"
        txtConfirmacionPasswordPropietario.PasswordChar = "*"c
        txtConfirmacionPasswordPropietario.Size = New Size(321, 20)
        txtConfirmacionPasswordPropietario.TabIndex = 11
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Location = New Point(5, 110)
        Label2.Name = "Label2"
        Label2.Size = New Size(116, 13)
        Label2.TabIndex = 19
        Label2.Text = "contraseña Propietario:"
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Location = New Point(5, 92)
        Label3.Name = "Label3"
        Label3.Size = New Size(86, 13)
        Label3.TabIndex = 20
        Label3.Text = "Confirmación de "
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Location = New Point(5, 175)
        Label4.Name = "Label4"
        Label4.Size = New Size(86, 13)
        Label4.TabIndex = 23
        Label4.Text = "Confirmación de "
        ' 
        ' txtConfirmacionPasswordUsuario
        ' 
        txtConfirmacionPasswordUsuario.Location = New Point(125, 190)
        txtConfirmacionPasswordUsuario.Name = "txtConfirmacionPasswordUsuario"
        txtConfirmacionPasswordUsuario.PasswordChar = "*"c
        txtConfirmacionPasswordUsuario.Size = New Size(321, 20)
        txtConfirmacionPasswordUsuario.TabIndex = 13
        ' 
        ' Label5
        ' 
        Label5.AutoSize = True
        Label5.Location = New Point(5, 193)
        Label5.Name = "Label5"
        Label5.Size = New Size(102, 13)
        Label5.TabIndex = 22
        Label5.Text = "contraseña Usuario:"
        ' 
        ' FrmConfEncriptacion
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(457, 305)
        Controls.Add(Label4)
        Controls.Add(txtConfirmacionPasswordUsuario)
        Controls.Add(Label5)
        Controls.Add(Label3)
        Controls.Add(txtConfirmacionPasswordPropietario)
        Controls.Add(Label2)
        Controls.Add(txtPasswordUsuario)
        Controls.Add(Label1)
        Controls.Add(btnGuardar)
        Controls.Add(lbDescripcion)
        Controls.Add(txtPasswordPropietario)
        Controls.Add(lbPassword)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        Location = New Point(69, 94)
        MaximizeBox = False
        MinimizeBox = False
        Name = "FrmConfEncriptacion"
        Text = "Configuración de Encriptación"
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents lbDescripcion As System.Windows.Forms.Label
    Friend WithEvents txtPasswordPropietario As System.Windows.Forms.TextBox
    Friend WithEvents lbPassword As System.Windows.Forms.Label
    Friend WithEvents txtPasswordUsuario As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtConfirmacionPasswordPropietario As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents txtConfirmacionPasswordUsuario As TextBox
    Friend WithEvents Label5 As Label
End Class
