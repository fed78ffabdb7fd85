<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEnviarDocumentos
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEnviarDocumentos))
        Me.btnEnviar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.grpEnviarDocumentos = New System.Windows.Forms.GroupBox()
        Me.txtPatron = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnQuitarPlugins = New System.Windows.Forms.Button()
        Me.btnAddPlugins = New System.Windows.Forms.Button()
        Me.BtnAddUsuarios = New System.Windows.Forms.Button()
        Me.btnCarpeta = New System.Windows.Forms.Button()
        Me.txtCarpeta = New System.Windows.Forms.TextBox()
        Me.lbDocumentos = New System.Windows.Forms.Label()
        Me.lbUsuarios = New System.Windows.Forms.Label()
        Me.lstUsuarios = New System.Windows.Forms.ListBox()
        Me.lbPlugins = New System.Windows.Forms.Label()
        Me.lstPlugins = New System.Windows.Forms.ListBox()
        Me.txtConsumidor = New System.Windows.Forms.TextBox()
        Me.lbConsumidor = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape8 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape7 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape6 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnAyuda = New System.Windows.Forms.Button()
        Me.cmbTipoDocumento = New System.Windows.Forms.ComboBox()
        Me.lbTipoDocumento = New System.Windows.Forms.Label()
        Me.grpEnviarDocumentos.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnEnviar
        '
        Me.btnEnviar.Location = New System.Drawing.Point(241, 307)
        Me.btnEnviar.Name = "btnEnviar"
        Me.btnEnviar.Size = New System.Drawing.Size(76, 24)
        Me.btnEnviar.TabIndex = 1
        Me.btnEnviar.Text = "&Enviar"
        Me.btnEnviar.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Location = New System.Drawing.Point(323, 307)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(72, 24)
        Me.btnCancelar.TabIndex = 2
        Me.btnCancelar.Text = "&Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'grpEnviarDocumentos
        '
        Me.grpEnviarDocumentos.Controls.Add(Me.cmbTipoDocumento)
        Me.grpEnviarDocumentos.Controls.Add(Me.lbTipoDocumento)
        Me.grpEnviarDocumentos.Controls.Add(Me.txtPatron)
        Me.grpEnviarDocumentos.Controls.Add(Me.Label1)
        Me.grpEnviarDocumentos.Controls.Add(Me.btnQuitarPlugins)
        Me.grpEnviarDocumentos.Controls.Add(Me.btnAddPlugins)
        Me.grpEnviarDocumentos.Controls.Add(Me.BtnAddUsuarios)
        Me.grpEnviarDocumentos.Controls.Add(Me.btnCarpeta)
        Me.grpEnviarDocumentos.Controls.Add(Me.txtCarpeta)
        Me.grpEnviarDocumentos.Controls.Add(Me.lbDocumentos)
        Me.grpEnviarDocumentos.Controls.Add(Me.lbUsuarios)
        Me.grpEnviarDocumentos.Controls.Add(Me.lstUsuarios)
        Me.grpEnviarDocumentos.Controls.Add(Me.lbPlugins)
        Me.grpEnviarDocumentos.Controls.Add(Me.lstPlugins)
        Me.grpEnviarDocumentos.Controls.Add(Me.txtConsumidor)
        Me.grpEnviarDocumentos.Controls.Add(Me.lbConsumidor)
        Me.grpEnviarDocumentos.Controls.Add(Me.ShapeContainer1)
        Me.grpEnviarDocumentos.Location = New System.Drawing.Point(12, 8)
        Me.grpEnviarDocumentos.Name = "grpEnviarDocumentos"
        Me.grpEnviarDocumentos.Size = New System.Drawing.Size(383, 293)
        Me.grpEnviarDocumentos.TabIndex = 0
        Me.grpEnviarDocumentos.TabStop = False
        Me.grpEnviarDocumentos.Text = "Enviar Documentos desde Carpeta"
        '
        'txtPatron
        '
        Me.txtPatron.Location = New System.Drawing.Point(122, 237)
        Me.txtPatron.Name = "txtPatron"
        Me.txtPatron.Size = New System.Drawing.Size(250, 20)
        Me.txtPatron.TabIndex = 6
        Me.txtPatron.Text = "*.*"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 240)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 13)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "Patrón"
        '
        'btnQuitarPlugins
        '
        Me.btnQuitarPlugins.Font = New System.Drawing.Font("Verdana", 7.0!)
        Me.btnQuitarPlugins.Location = New System.Drawing.Point(12, 97)
        Me.btnQuitarPlugins.Name = "btnQuitarPlugins"
        Me.btnQuitarPlugins.Size = New System.Drawing.Size(104, 24)
        Me.btnQuitarPlugins.TabIndex = 2
        Me.btnQuitarPlugins.Text = "Quitar Plugins"
        Me.btnQuitarPlugins.UseVisualStyleBackColor = True
        '
        'btnAddPlugins
        '
        Me.btnAddPlugins.Font = New System.Drawing.Font("Verdana", 7.0!)
        Me.btnAddPlugins.Location = New System.Drawing.Point(12, 70)
        Me.btnAddPlugins.Name = "btnAddPlugins"
        Me.btnAddPlugins.Size = New System.Drawing.Size(104, 24)
        Me.btnAddPlugins.TabIndex = 1
        Me.btnAddPlugins.Text = "Añadir Plugins"
        Me.btnAddPlugins.UseVisualStyleBackColor = True
        '
        'BtnAddUsuarios
        '
        Me.BtnAddUsuarios.Font = New System.Drawing.Font("Verdana", 7.0!)
        Me.BtnAddUsuarios.Location = New System.Drawing.Point(12, 150)
        Me.BtnAddUsuarios.Name = "BtnAddUsuarios"
        Me.BtnAddUsuarios.Size = New System.Drawing.Size(104, 50)
        Me.BtnAddUsuarios.TabIndex = 4
        Me.BtnAddUsuarios.Text = "Gestión Usuarios"
        Me.BtnAddUsuarios.UseVisualStyleBackColor = True
        '
        'btnCarpeta
        '
        Me.btnCarpeta.Location = New System.Drawing.Point(345, 208)
        Me.btnCarpeta.Name = "btnCarpeta"
        Me.btnCarpeta.Size = New System.Drawing.Size(27, 23)
        Me.btnCarpeta.TabIndex = 5
        Me.btnCarpeta.Text = "..."
        Me.btnCarpeta.UseVisualStyleBackColor = True
        '
        'txtCarpeta
        '
        Me.txtCarpeta.Location = New System.Drawing.Point(122, 210)
        Me.txtCarpeta.Name = "txtCarpeta"
        Me.txtCarpeta.ReadOnly = True
        Me.txtCarpeta.Size = New System.Drawing.Size(220, 20)
        Me.txtCarpeta.TabIndex = 26
        '
        'lbDocumentos
        '
        Me.lbDocumentos.AutoSize = True
        Me.lbDocumentos.Location = New System.Drawing.Point(16, 213)
        Me.lbDocumentos.Name = "lbDocumentos"
        Me.lbDocumentos.Size = New System.Drawing.Size(53, 13)
        Me.lbDocumentos.TabIndex = 25
        Me.lbDocumentos.Text = "Carpeta"
        '
        'lbUsuarios
        '
        Me.lbUsuarios.AutoSize = True
        Me.lbUsuarios.Location = New System.Drawing.Point(15, 131)
        Me.lbUsuarios.Name = "lbUsuarios"
        Me.lbUsuarios.Size = New System.Drawing.Size(56, 13)
        Me.lbUsuarios.TabIndex = 24
        Me.lbUsuarios.Text = "Usuarios"
        '
        'lstUsuarios
        '
        Me.lstUsuarios.FormattingEnabled = True
        Me.lstUsuarios.Location = New System.Drawing.Point(122, 131)
        Me.lstUsuarios.Name = "lstUsuarios"
        Me.lstUsuarios.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstUsuarios.Size = New System.Drawing.Size(250, 69)
        Me.lstUsuarios.TabIndex = 3
        '
        'lbPlugins
        '
        Me.lbPlugins.AutoSize = True
        Me.lbPlugins.Location = New System.Drawing.Point(15, 52)
        Me.lbPlugins.Name = "lbPlugins"
        Me.lbPlugins.Size = New System.Drawing.Size(47, 13)
        Me.lbPlugins.TabIndex = 22
        Me.lbPlugins.Text = "Plugins"
        '
        'lstPlugins
        '
        Me.lstPlugins.FormattingEnabled = True
        Me.lstPlugins.Location = New System.Drawing.Point(122, 52)
        Me.lstPlugins.Name = "lstPlugins"
        Me.lstPlugins.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstPlugins.Size = New System.Drawing.Size(250, 69)
        Me.lstPlugins.TabIndex = 0
        '
        'txtConsumidor
        '
        Me.txtConsumidor.Location = New System.Drawing.Point(122, 22)
        Me.txtConsumidor.Name = "txtConsumidor"
        Me.txtConsumidor.ReadOnly = True
        Me.txtConsumidor.Size = New System.Drawing.Size(250, 20)
        Me.txtConsumidor.TabIndex = 20
        '
        'lbConsumidor
        '
        Me.lbConsumidor.AutoSize = True
        Me.lbConsumidor.Location = New System.Drawing.Point(16, 25)
        Me.lbConsumidor.Name = "lbConsumidor"
        Me.lbConsumidor.Size = New System.Drawing.Size(76, 13)
        Me.lbConsumidor.TabIndex = 19
        Me.lbConsumidor.Text = "Consumidor"
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(3, 16)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape8, Me.LineShape7, Me.LineShape6})
        Me.ShapeContainer1.Size = New System.Drawing.Size(377, 274)
        Me.ShapeContainer1.TabIndex = 40
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape8
        '
        Me.LineShape8.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.LineShape8.Name = "LineShape8"
        Me.LineShape8.X1 = 13
        Me.LineShape8.X2 = 368
        Me.LineShape8.Y1 = 188
        Me.LineShape8.Y2 = 188
        '
        'LineShape7
        '
        Me.LineShape7.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.LineShape7.Name = "LineShape7"
        Me.LineShape7.X1 = 13
        Me.LineShape7.X2 = 368
        Me.LineShape7.Y1 = 110
        Me.LineShape7.Y2 = 110
        '
        'LineShape6
        '
        Me.LineShape6.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.LineShape6.Name = "LineShape6"
        Me.LineShape6.X1 = 13
        Me.LineShape6.X2 = 368
        Me.LineShape6.Y1 = 30
        Me.LineShape6.Y2 = 30
        '
        'LineShape5
        '
        Me.LineShape5.Name = ""
        Me.LineShape5.X1 = 0
        Me.LineShape5.X2 = 0
        Me.LineShape5.Y1 = 0
        Me.LineShape5.Y2 = 0
        '
        'LineShape4
        '
        Me.LineShape4.Name = ""
        Me.LineShape4.X1 = 0
        Me.LineShape4.X2 = 0
        Me.LineShape4.Y1 = 0
        Me.LineShape4.Y2 = 0
        '
        'LineShape3
        '
        Me.LineShape3.Name = ""
        Me.LineShape3.X1 = 0
        Me.LineShape3.X2 = 0
        Me.LineShape3.Y1 = 0
        Me.LineShape3.Y2 = 0
        '
        'LineShape2
        '
        Me.LineShape2.Name = ""
        Me.LineShape2.X1 = 0
        Me.LineShape2.X2 = 0
        Me.LineShape2.Y1 = 0
        Me.LineShape2.Y2 = 0
        '
        'LineShape1
        '
        Me.LineShape1.Name = ""
        Me.LineShape1.X1 = 0
        Me.LineShape1.X2 = 0
        Me.LineShape1.Y1 = 0
        Me.LineShape1.Y2 = 0
        '
        'btnAyuda
        '
        Me.btnAyuda.Image = CType(resources.GetObject("btnAyuda.Image"), System.Drawing.Image)
        Me.btnAyuda.Location = New System.Drawing.Point(12, 308)
        Me.btnAyuda.Name = "btnAyuda"
        Me.btnAyuda.Size = New System.Drawing.Size(100, 23)
        Me.btnAyuda.TabIndex = 3
        Me.btnAyuda.Text = "A&yuda (F1)"
        Me.btnAyuda.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAyuda.UseVisualStyleBackColor = True
        '
        'cmbTipoDocumento
        '
        Me.cmbTipoDocumento.FormattingEnabled = True
        Me.cmbTipoDocumento.Items.AddRange(New Object() {"Otro", "FacturaE", "XML_DigiFactIn", "PDF", "PDF_Firmado", "ZIP_PDF_XML"})
        Me.cmbTipoDocumento.Location = New System.Drawing.Point(122, 263)
        Me.cmbTipoDocumento.Name = "cmbTipoDocumento"
        Me.cmbTipoDocumento.Size = New System.Drawing.Size(250, 21)
        Me.cmbTipoDocumento.TabIndex = 41
        '
        'lbTipoDocumento
        '
        Me.lbTipoDocumento.AutoSize = True
        Me.lbTipoDocumento.Location = New System.Drawing.Point(15, 266)
        Me.lbTipoDocumento.Name = "lbTipoDocumento"
        Me.lbTipoDocumento.Size = New System.Drawing.Size(100, 13)
        Me.lbTipoDocumento.TabIndex = 42
        Me.lbTipoDocumento.Text = "Tipo Documento"
        '
        'FrmEnviarDocumentos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(407, 342)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnAyuda)
        Me.Controls.Add(Me.btnEnviar)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.grpEnviarDocumentos)
        Me.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FrmEnviarDocumentos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Enviar Documentos"
        Me.grpEnviarDocumentos.ResumeLayout(False)
        Me.grpEnviarDocumentos.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnEnviar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents grpEnviarDocumentos As System.Windows.Forms.GroupBox
    Friend WithEvents btnQuitarPlugins As System.Windows.Forms.Button
    Friend WithEvents btnAddPlugins As System.Windows.Forms.Button
    Friend WithEvents BtnAddUsuarios As System.Windows.Forms.Button
    Friend WithEvents btnCarpeta As System.Windows.Forms.Button
    Friend WithEvents txtCarpeta As System.Windows.Forms.TextBox
    Friend WithEvents lbDocumentos As System.Windows.Forms.Label
    Friend WithEvents lbUsuarios As System.Windows.Forms.Label
    Friend WithEvents lstUsuarios As System.Windows.Forms.ListBox
    Friend WithEvents lbPlugins As System.Windows.Forms.Label
    Friend WithEvents lstPlugins As System.Windows.Forms.ListBox
    Friend WithEvents txtConsumidor As System.Windows.Forms.TextBox
    Friend WithEvents lbConsumidor As System.Windows.Forms.Label
    Friend WithEvents LineShape5 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape4 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents txtPatron As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape8 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape7 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape6 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents btnAyuda As System.Windows.Forms.Button
    Friend WithEvents cmbTipoDocumento As System.Windows.Forms.ComboBox
    Friend WithEvents lbTipoDocumento As System.Windows.Forms.Label
End Class
