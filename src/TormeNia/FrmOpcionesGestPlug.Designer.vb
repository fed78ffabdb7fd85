<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmOpcionesGestPlug
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOpcionesGestPlug))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtConsumidor = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lstPlugins = New System.Windows.Forms.ListBox()
        Me.btnAddPlug = New System.Windows.Forms.Button()
        Me.btnQuitarPlug = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnConfPlugin = New System.Windows.Forms.Button()
        Me.btnSelectCarpeta = New System.Windows.Forms.Button()
        Me.txtCarpetaPlugins = New System.Windows.Forms.TextBox()
        Me.lbCarpPlugins = New System.Windows.Forms.Label()
        Me.btnGestPlug = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAyuda = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Consumidor"
        '
        'txtConsumidor
        '
        Me.txtConsumidor.Location = New System.Drawing.Point(116, 27)
        Me.txtConsumidor.Name = "txtConsumidor"
        Me.txtConsumidor.ReadOnly = True
        Me.txtConsumidor.Size = New System.Drawing.Size(258, 20)
        Me.txtConsumidor.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 79)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(106, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Plugins Cargados"
        '
        'lstPlugins
        '
        Me.lstPlugins.FormattingEnabled = True
        Me.lstPlugins.Location = New System.Drawing.Point(116, 85)
        Me.lstPlugins.Name = "lstPlugins"
        Me.lstPlugins.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstPlugins.Size = New System.Drawing.Size(258, 173)
        Me.lstPlugins.TabIndex = 4
        '
        'btnAddPlug
        '
        Me.btnAddPlug.Location = New System.Drawing.Point(13, 95)
        Me.btnAddPlug.Name = "btnAddPlug"
        Me.btnAddPlug.Size = New System.Drawing.Size(97, 23)
        Me.btnAddPlug.TabIndex = 1
        Me.btnAddPlug.Text = "Añadir Plugin"
        Me.btnAddPlug.UseVisualStyleBackColor = True
        '
        'btnQuitarPlug
        '
        Me.btnQuitarPlug.Location = New System.Drawing.Point(13, 124)
        Me.btnQuitarPlug.Name = "btnQuitarPlug"
        Me.btnQuitarPlug.Size = New System.Drawing.Size(97, 23)
        Me.btnQuitarPlug.TabIndex = 2
        Me.btnQuitarPlug.Text = "Quitar Plugin"
        Me.btnQuitarPlug.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnConfPlugin)
        Me.GroupBox1.Controls.Add(Me.btnSelectCarpeta)
        Me.GroupBox1.Controls.Add(Me.txtCarpetaPlugins)
        Me.GroupBox1.Controls.Add(Me.lbCarpPlugins)
        Me.GroupBox1.Controls.Add(Me.btnGestPlug)
        Me.GroupBox1.Controls.Add(Me.btnQuitarPlug)
        Me.GroupBox1.Controls.Add(Me.btnAddPlug)
        Me.GroupBox1.Controls.Add(Me.lstPlugins)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtConsumidor)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(385, 264)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Opciones de Configuración de Plugins"
        '
        'btnConfPlugin
        '
        Me.btnConfPlugin.Location = New System.Drawing.Point(13, 214)
        Me.btnConfPlugin.Name = "btnConfPlugin"
        Me.btnConfPlugin.Size = New System.Drawing.Size(97, 23)
        Me.btnConfPlugin.TabIndex = 9
        Me.btnConfPlugin.Text = "Conf. plugin"
        Me.btnConfPlugin.UseVisualStyleBackColor = True
        Me.btnConfPlugin.Visible = False
        '
        'btnSelectCarpeta
        '
        Me.btnSelectCarpeta.Font = New System.Drawing.Font("Verdana", 5.0!)
        Me.btnSelectCarpeta.Location = New System.Drawing.Point(355, 53)
        Me.btnSelectCarpeta.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSelectCarpeta.Name = "btnSelectCarpeta"
        Me.btnSelectCarpeta.Size = New System.Drawing.Size(19, 20)
        Me.btnSelectCarpeta.TabIndex = 0
        Me.btnSelectCarpeta.Text = "..."
        Me.btnSelectCarpeta.UseVisualStyleBackColor = True
        '
        'txtCarpetaPlugins
        '
        Me.txtCarpetaPlugins.Location = New System.Drawing.Point(116, 53)
        Me.txtCarpetaPlugins.Margin = New System.Windows.Forms.Padding(0)
        Me.txtCarpetaPlugins.Name = "txtCarpetaPlugins"
        Me.txtCarpetaPlugins.ReadOnly = True
        Me.txtCarpetaPlugins.Size = New System.Drawing.Size(239, 20)
        Me.txtCarpetaPlugins.TabIndex = 0
        '
        'lbCarpPlugins
        '
        Me.lbCarpPlugins.AutoSize = True
        Me.lbCarpPlugins.Location = New System.Drawing.Point(10, 56)
        Me.lbCarpPlugins.Name = "lbCarpPlugins"
        Me.lbCarpPlugins.Size = New System.Drawing.Size(97, 13)
        Me.lbCarpPlugins.TabIndex = 8
        Me.lbCarpPlugins.Text = "Carpeta Plugins"
        '
        'btnGestPlug
        '
        Me.btnGestPlug.Location = New System.Drawing.Point(13, 153)
        Me.btnGestPlug.Name = "btnGestPlug"
        Me.btnGestPlug.Size = New System.Drawing.Size(97, 55)
        Me.btnGestPlug.TabIndex = 3
        Me.btnGestPlug.Text = "Gestión Usuarios"
        Me.btnGestPlug.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAceptar.Location = New System.Drawing.Point(241, 282)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(75, 23)
        Me.btnAceptar.TabIndex = 1
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Location = New System.Drawing.Point(322, 282)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelar.TabIndex = 2
        Me.btnCancelar.Text = "&Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnAyuda
        '
        Me.btnAyuda.Image = CType(resources.GetObject("btnAyuda.Image"), System.Drawing.Image)
        Me.btnAyuda.Location = New System.Drawing.Point(12, 282)
        Me.btnAyuda.Name = "btnAyuda"
        Me.btnAyuda.Size = New System.Drawing.Size(100, 23)
        Me.btnAyuda.TabIndex = 3
        Me.btnAyuda.Text = "A&yuda (F1)"
        Me.btnAyuda.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAyuda.UseVisualStyleBackColor = True
        '
        'FrmOpcionesGestPlug
        '
        Me.AcceptButton = Me.btnAceptar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(409, 312)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnAyuda)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FrmOpcionesGestPlug"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Opciones"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents txtConsumidor As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents lstPlugins As ListBox
    Friend WithEvents btnAddPlug As Button
    Friend WithEvents btnQuitarPlug As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents btnGestPlug As Button
    Friend WithEvents btnCancelar As Button
    Friend WithEvents btnAceptar As Button
    Friend WithEvents txtCarpetaPlugins As TextBox
    Friend WithEvents lbCarpPlugins As Label
    Friend WithEvents btnSelectCarpeta As Button
    Friend WithEvents btnAyuda As Button
    Friend WithEvents btnConfPlugin As Button
End Class
