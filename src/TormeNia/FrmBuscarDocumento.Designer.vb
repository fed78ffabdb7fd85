<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmBuscarDocumento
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBuscarDocumento))
        Me.rbBuscarID = New System.Windows.Forms.RadioButton()
        Me.rbBuscarFecha = New System.Windows.Forms.RadioButton()
        Me.rbBusqAvanzada = New System.Windows.Forms.RadioButton()
        Me.grpOpcionesBusqueda = New System.Windows.Forms.GroupBox()
        Me.txtValor = New System.Windows.Forms.TextBox()
        Me.lbValor = New System.Windows.Forms.Label()
        Me.btnOpciones = New System.Windows.Forms.Button()
        Me.lbOpciones = New System.Windows.Forms.Label()
        Me.lstOpciones = New System.Windows.Forms.ListBox()
        Me.lbPluginUusuario = New System.Windows.Forms.Label()
        Me.cmbPluginUsuario = New System.Windows.Forms.ComboBox()
        Me.dtpFechaSeleccionada = New System.Windows.Forms.DateTimePicker()
        Me.LbFechaDoc = New System.Windows.Forms.Label()
        Me.txtIDDoc = New System.Windows.Forms.TextBox()
        Me.lbIdDoc = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape6 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnBusqueda = New System.Windows.Forms.Button()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.btnQuitarPlugins = New System.Windows.Forms.Button()
        Me.btnAddPlugins = New System.Windows.Forms.Button()
        Me.BtnAddUsuarios = New System.Windows.Forms.Button()
        Me.lbUsuarios = New System.Windows.Forms.Label()
        Me.lstUsuarios = New System.Windows.Forms.ListBox()
        Me.lbPlugins = New System.Windows.Forms.Label()
        Me.lstPlugins = New System.Windows.Forms.ListBox()
        Me.txtConsumidor = New System.Windows.Forms.TextBox()
        Me.lbConsumidor = New System.Windows.Forms.Label()
        Me.grpPluginsUsuarios = New System.Windows.Forms.GroupBox()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnAyuda = New System.Windows.Forms.Button()
        Me.grpOpcionesBusqueda.SuspendLayout()
        Me.grpPluginsUsuarios.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbBuscarID
        '
        Me.rbBuscarID.AutoSize = True
        Me.rbBuscarID.Checked = True
        Me.rbBuscarID.Location = New System.Drawing.Point(24, 20)
        Me.rbBuscarID.Name = "rbBuscarID"
        Me.rbBuscarID.Size = New System.Drawing.Size(227, 17)
        Me.rbBuscarID.TabIndex = 0
        Me.rbBuscarID.TabStop = True
        Me.rbBuscarID.Text = "Busqueda A través de Identificador"
        Me.rbBuscarID.UseVisualStyleBackColor = True
        '
        'rbBuscarFecha
        '
        Me.rbBuscarFecha.AutoSize = True
        Me.rbBuscarFecha.Location = New System.Drawing.Point(24, 81)
        Me.rbBuscarFecha.Name = "rbBuscarFecha"
        Me.rbBuscarFecha.Size = New System.Drawing.Size(187, 17)
        Me.rbBuscarFecha.TabIndex = 1
        Me.rbBuscarFecha.Text = "Búsqueda a través de Fecha"
        Me.rbBuscarFecha.UseVisualStyleBackColor = True
        '
        'rbBusqAvanzada
        '
        Me.rbBusqAvanzada.AutoSize = True
        Me.rbBusqAvanzada.Location = New System.Drawing.Point(24, 146)
        Me.rbBusqAvanzada.Name = "rbBusqAvanzada"
        Me.rbBusqAvanzada.Size = New System.Drawing.Size(140, 17)
        Me.rbBusqAvanzada.TabIndex = 2
        Me.rbBusqAvanzada.Text = "Búsqueda avanzada"
        Me.rbBusqAvanzada.UseVisualStyleBackColor = True
        '
        'grpOpcionesBusqueda
        '
        Me.grpOpcionesBusqueda.Controls.Add(Me.txtValor)
        Me.grpOpcionesBusqueda.Controls.Add(Me.lbValor)
        Me.grpOpcionesBusqueda.Controls.Add(Me.btnOpciones)
        Me.grpOpcionesBusqueda.Controls.Add(Me.lbOpciones)
        Me.grpOpcionesBusqueda.Controls.Add(Me.lstOpciones)
        Me.grpOpcionesBusqueda.Controls.Add(Me.lbPluginUusuario)
        Me.grpOpcionesBusqueda.Controls.Add(Me.cmbPluginUsuario)
        Me.grpOpcionesBusqueda.Controls.Add(Me.dtpFechaSeleccionada)
        Me.grpOpcionesBusqueda.Controls.Add(Me.LbFechaDoc)
        Me.grpOpcionesBusqueda.Controls.Add(Me.txtIDDoc)
        Me.grpOpcionesBusqueda.Controls.Add(Me.lbIdDoc)
        Me.grpOpcionesBusqueda.Controls.Add(Me.rbBusqAvanzada)
        Me.grpOpcionesBusqueda.Controls.Add(Me.rbBuscarFecha)
        Me.grpOpcionesBusqueda.Controls.Add(Me.rbBuscarID)
        Me.grpOpcionesBusqueda.Controls.Add(Me.ShapeContainer1)
        Me.grpOpcionesBusqueda.Location = New System.Drawing.Point(381, 12)
        Me.grpOpcionesBusqueda.Name = "grpOpcionesBusqueda"
        Me.grpOpcionesBusqueda.Size = New System.Drawing.Size(360, 313)
        Me.grpOpcionesBusqueda.TabIndex = 1
        Me.grpOpcionesBusqueda.TabStop = False
        Me.grpOpcionesBusqueda.Text = "Opciones de Búsqueda"
        '
        'txtValor
        '
        Me.txtValor.Enabled = False
        Me.txtValor.Location = New System.Drawing.Point(127, 279)
        Me.txtValor.Name = "txtValor"
        Me.txtValor.Size = New System.Drawing.Size(205, 20)
        Me.txtValor.TabIndex = 8
        '
        'lbValor
        '
        Me.lbValor.AutoSize = True
        Me.lbValor.Location = New System.Drawing.Point(55, 282)
        Me.lbValor.Name = "lbValor"
        Me.lbValor.Size = New System.Drawing.Size(41, 13)
        Me.lbValor.TabIndex = 38
        Me.lbValor.Text = "Valor "
        '
        'btnOpciones
        '
        Me.btnOpciones.Enabled = False
        Me.btnOpciones.Font = New System.Drawing.Font("Verdana", 7.0!)
        Me.btnOpciones.Location = New System.Drawing.Point(54, 220)
        Me.btnOpciones.Name = "btnOpciones"
        Me.btnOpciones.Size = New System.Drawing.Size(67, 39)
        Me.btnOpciones.TabIndex = 7
        Me.btnOpciones.Text = "Cargar Opciones"
        Me.btnOpciones.UseVisualStyleBackColor = True
        '
        'lbOpciones
        '
        Me.lbOpciones.AutoSize = True
        Me.lbOpciones.Location = New System.Drawing.Point(55, 204)
        Me.lbOpciones.Name = "lbOpciones"
        Me.lbOpciones.Size = New System.Drawing.Size(59, 13)
        Me.lbOpciones.TabIndex = 14
        Me.lbOpciones.Text = "Opciones"
        '
        'lstOpciones
        '
        Me.lstOpciones.Enabled = False
        Me.lstOpciones.FormattingEnabled = True
        Me.lstOpciones.Location = New System.Drawing.Point(127, 204)
        Me.lstOpciones.Name = "lstOpciones"
        Me.lstOpciones.Size = New System.Drawing.Size(205, 69)
        Me.lstOpciones.TabIndex = 6
        '
        'lbPluginUusuario
        '
        Me.lbPluginUusuario.AutoSize = True
        Me.lbPluginUusuario.Location = New System.Drawing.Point(55, 177)
        Me.lbPluginUusuario.Name = "lbPluginUusuario"
        Me.lbPluginUusuario.Size = New System.Drawing.Size(41, 13)
        Me.lbPluginUusuario.TabIndex = 12
        Me.lbPluginUusuario.Text = "Plugin"
        '
        'cmbPluginUsuario
        '
        Me.cmbPluginUsuario.Enabled = False
        Me.cmbPluginUsuario.FormattingEnabled = True
        Me.cmbPluginUsuario.Location = New System.Drawing.Point(127, 177)
        Me.cmbPluginUsuario.Name = "cmbPluginUsuario"
        Me.cmbPluginUsuario.Size = New System.Drawing.Size(205, 21)
        Me.cmbPluginUsuario.TabIndex = 5
        '
        'dtpFechaSeleccionada
        '
        Me.dtpFechaSeleccionada.Enabled = False
        Me.dtpFechaSeleccionada.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaSeleccionada.Location = New System.Drawing.Point(127, 110)
        Me.dtpFechaSeleccionada.Name = "dtpFechaSeleccionada"
        Me.dtpFechaSeleccionada.Size = New System.Drawing.Size(205, 20)
        Me.dtpFechaSeleccionada.TabIndex = 4
        '
        'LbFechaDoc
        '
        Me.LbFechaDoc.AutoSize = True
        Me.LbFechaDoc.Location = New System.Drawing.Point(51, 114)
        Me.LbFechaDoc.Name = "LbFechaDoc"
        Me.LbFechaDoc.Size = New System.Drawing.Size(70, 13)
        Me.LbFechaDoc.TabIndex = 5
        Me.LbFechaDoc.Text = "Fecha Doc."
        '
        'txtIDDoc
        '
        Me.txtIDDoc.Location = New System.Drawing.Point(127, 47)
        Me.txtIDDoc.Name = "txtIDDoc"
        Me.txtIDDoc.Size = New System.Drawing.Size(205, 20)
        Me.txtIDDoc.TabIndex = 3
        '
        'lbIdDoc
        '
        Me.lbIdDoc.AutoSize = True
        Me.lbIdDoc.Location = New System.Drawing.Point(51, 50)
        Me.lbIdDoc.Name = "lbIdDoc"
        Me.lbIdDoc.Size = New System.Drawing.Size(51, 13)
        Me.lbIdDoc.TabIndex = 3
        Me.lbIdDoc.Text = "ID Doc."
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(3, 16)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1, Me.LineShape6})
        Me.ShapeContainer1.Size = New System.Drawing.Size(354, 294)
        Me.ShapeContainer1.TabIndex = 41
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        Me.LineShape1.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.LineShape1.Name = "LineShape1"
        Me.LineShape1.X1 = 16
        Me.LineShape1.X2 = 340
        Me.LineShape1.Y1 = 123
        Me.LineShape1.Y2 = 123
        '
        'LineShape6
        '
        Me.LineShape6.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.LineShape6.Name = "LineShape6"
        Me.LineShape6.X1 = 16
        Me.LineShape6.X2 = 340
        Me.LineShape6.Y1 = 58
        Me.LineShape6.Y2 = 58
        '
        'btnBusqueda
        '
        Me.btnBusqueda.Image = CType(resources.GetObject("btnBusqueda.Image"), System.Drawing.Image)
        Me.btnBusqueda.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnBusqueda.Location = New System.Drawing.Point(499, 331)
        Me.btnBusqueda.Name = "btnBusqueda"
        Me.btnBusqueda.Size = New System.Drawing.Size(242, 42)
        Me.btnBusqueda.TabIndex = 2
        Me.btnBusqueda.Text = "Iniciar Búsqueda"
        Me.btnBusqueda.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBusqueda.UseVisualStyleBackColor = True
        '
        'btnSalir
        '
        Me.btnSalir.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Location = New System.Drawing.Point(654, 376)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(87, 23)
        Me.btnSalir.TabIndex = 4
        Me.btnSalir.Text = "&Salir"
        Me.btnSalir.UseVisualStyleBackColor = True
        '
        'btnQuitarPlugins
        '
        Me.btnQuitarPlugins.Font = New System.Drawing.Font("Verdana", 7.0!)
        Me.btnQuitarPlugins.Location = New System.Drawing.Point(11, 65)
        Me.btnQuitarPlugins.Name = "btnQuitarPlugins"
        Me.btnQuitarPlugins.Size = New System.Drawing.Size(104, 24)
        Me.btnQuitarPlugins.TabIndex = 2
        Me.btnQuitarPlugins.Text = "Quitar Plugins"
        Me.btnQuitarPlugins.UseVisualStyleBackColor = True
        '
        'btnAddPlugins
        '
        Me.btnAddPlugins.Font = New System.Drawing.Font("Verdana", 7.0!)
        Me.btnAddPlugins.Location = New System.Drawing.Point(11, 38)
        Me.btnAddPlugins.Name = "btnAddPlugins"
        Me.btnAddPlugins.Size = New System.Drawing.Size(104, 24)
        Me.btnAddPlugins.TabIndex = 1
        Me.btnAddPlugins.Text = "Añadir Plugins"
        Me.btnAddPlugins.UseVisualStyleBackColor = True
        '
        'BtnAddUsuarios
        '
        Me.BtnAddUsuarios.Font = New System.Drawing.Font("Verdana", 7.0!)
        Me.BtnAddUsuarios.Location = New System.Drawing.Point(11, 159)
        Me.BtnAddUsuarios.Name = "BtnAddUsuarios"
        Me.BtnAddUsuarios.Size = New System.Drawing.Size(104, 50)
        Me.BtnAddUsuarios.TabIndex = 4
        Me.BtnAddUsuarios.Text = "Gestión  Usuarios"
        Me.BtnAddUsuarios.UseVisualStyleBackColor = True
        '
        'lbUsuarios
        '
        Me.lbUsuarios.AutoSize = True
        Me.lbUsuarios.Location = New System.Drawing.Point(15, 143)
        Me.lbUsuarios.Name = "lbUsuarios"
        Me.lbUsuarios.Size = New System.Drawing.Size(56, 13)
        Me.lbUsuarios.TabIndex = 46
        Me.lbUsuarios.Text = "Usuarios"
        '
        'lstUsuarios
        '
        Me.lstUsuarios.FormattingEnabled = True
        Me.lstUsuarios.Location = New System.Drawing.Point(121, 156)
        Me.lstUsuarios.Name = "lstUsuarios"
        Me.lstUsuarios.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstUsuarios.Size = New System.Drawing.Size(220, 108)
        Me.lstUsuarios.TabIndex = 3
        '
        'lbPlugins
        '
        Me.lbPlugins.AutoSize = True
        Me.lbPlugins.Location = New System.Drawing.Point(14, 20)
        Me.lbPlugins.Name = "lbPlugins"
        Me.lbPlugins.Size = New System.Drawing.Size(47, 13)
        Me.lbPlugins.TabIndex = 44
        Me.lbPlugins.Text = "Plugins"
        '
        'lstPlugins
        '
        Me.lstPlugins.FormattingEnabled = True
        Me.lstPlugins.Location = New System.Drawing.Point(121, 37)
        Me.lstPlugins.Name = "lstPlugins"
        Me.lstPlugins.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstPlugins.Size = New System.Drawing.Size(220, 108)
        Me.lstPlugins.TabIndex = 0
        '
        'txtConsumidor
        '
        Me.txtConsumidor.Location = New System.Drawing.Point(125, 21)
        Me.txtConsumidor.Name = "txtConsumidor"
        Me.txtConsumidor.ReadOnly = True
        Me.txtConsumidor.Size = New System.Drawing.Size(250, 20)
        Me.txtConsumidor.TabIndex = 42
        '
        'lbConsumidor
        '
        Me.lbConsumidor.AutoSize = True
        Me.lbConsumidor.Location = New System.Drawing.Point(30, 24)
        Me.lbConsumidor.Name = "lbConsumidor"
        Me.lbConsumidor.Size = New System.Drawing.Size(76, 13)
        Me.lbConsumidor.TabIndex = 41
        Me.lbConsumidor.Text = "Consumidor"
        '
        'grpPluginsUsuarios
        '
        Me.grpPluginsUsuarios.Controls.Add(Me.btnQuitarPlugins)
        Me.grpPluginsUsuarios.Controls.Add(Me.btnAddPlugins)
        Me.grpPluginsUsuarios.Controls.Add(Me.BtnAddUsuarios)
        Me.grpPluginsUsuarios.Controls.Add(Me.lbUsuarios)
        Me.grpPluginsUsuarios.Controls.Add(Me.lstUsuarios)
        Me.grpPluginsUsuarios.Controls.Add(Me.lbPlugins)
        Me.grpPluginsUsuarios.Controls.Add(Me.lstPlugins)
        Me.grpPluginsUsuarios.Controls.Add(Me.ShapeContainer2)
        Me.grpPluginsUsuarios.Location = New System.Drawing.Point(15, 47)
        Me.grpPluginsUsuarios.Name = "grpPluginsUsuarios"
        Me.grpPluginsUsuarios.Size = New System.Drawing.Size(360, 278)
        Me.grpPluginsUsuarios.TabIndex = 0
        Me.grpPluginsUsuarios.TabStop = False
        Me.grpPluginsUsuarios.Text = "Plugins y Usuarios"
        '
        'ShapeContainer2
        '
        Me.ShapeContainer2.Location = New System.Drawing.Point(3, 16)
        Me.ShapeContainer2.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape2})
        Me.ShapeContainer2.Size = New System.Drawing.Size(354, 259)
        Me.ShapeContainer2.TabIndex = 50
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape2
        '
        Me.LineShape2.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.LineShape2.Name = "LineShape2"
        Me.LineShape2.X1 = 13
        Me.LineShape2.X2 = 337
        Me.LineShape2.Y1 = 121
        Me.LineShape2.Y2 = 121
        '
        'btnAyuda
        '
        Me.btnAyuda.Image = CType(resources.GetObject("btnAyuda.Image"), System.Drawing.Image)
        Me.btnAyuda.Location = New System.Drawing.Point(15, 331)
        Me.btnAyuda.Name = "btnAyuda"
        Me.btnAyuda.Size = New System.Drawing.Size(100, 23)
        Me.btnAyuda.TabIndex = 3
        Me.btnAyuda.Text = "A&yuda (F1)"
        Me.btnAyuda.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAyuda.UseVisualStyleBackColor = True
        '
        'FrmBuscarDocumento
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(754, 402)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnAyuda)
        Me.Controls.Add(Me.grpPluginsUsuarios)
        Me.Controls.Add(Me.txtConsumidor)
        Me.Controls.Add(Me.lbConsumidor)
        Me.Controls.Add(Me.btnBusqueda)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.grpOpcionesBusqueda)
        Me.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.Name = "FrmBuscarDocumento"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Buscar Documentos"
        Me.grpOpcionesBusqueda.ResumeLayout(False)
        Me.grpOpcionesBusqueda.PerformLayout()
        Me.grpPluginsUsuarios.ResumeLayout(False)
        Me.grpPluginsUsuarios.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rbBuscarID As System.Windows.Forms.RadioButton
    Friend WithEvents rbBuscarFecha As System.Windows.Forms.RadioButton
    Friend WithEvents rbBusqAvanzada As System.Windows.Forms.RadioButton
    Friend WithEvents grpOpcionesBusqueda As System.Windows.Forms.GroupBox
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents dtpFechaSeleccionada As System.Windows.Forms.DateTimePicker
    Friend WithEvents LbFechaDoc As System.Windows.Forms.Label
    Friend WithEvents txtIDDoc As System.Windows.Forms.TextBox
    Friend WithEvents lbIdDoc As System.Windows.Forms.Label
    Friend WithEvents lbOpciones As System.Windows.Forms.Label
    Friend WithEvents lstOpciones As System.Windows.Forms.ListBox
    Friend WithEvents lbPluginUusuario As System.Windows.Forms.Label
    Friend WithEvents cmbPluginUsuario As System.Windows.Forms.ComboBox
    Friend WithEvents btnOpciones As System.Windows.Forms.Button
    Friend WithEvents txtValor As System.Windows.Forms.TextBox
    Friend WithEvents lbValor As System.Windows.Forms.Label
    Friend WithEvents btnBusqueda As System.Windows.Forms.Button
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape6 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents btnQuitarPlugins As System.Windows.Forms.Button
    Friend WithEvents btnAddPlugins As System.Windows.Forms.Button
    Friend WithEvents BtnAddUsuarios As System.Windows.Forms.Button
    Friend WithEvents lbUsuarios As System.Windows.Forms.Label
    Friend WithEvents lstUsuarios As System.Windows.Forms.ListBox
    Friend WithEvents lbPlugins As System.Windows.Forms.Label
    Friend WithEvents lstPlugins As System.Windows.Forms.ListBox
    Friend WithEvents txtConsumidor As System.Windows.Forms.TextBox
    Friend WithEvents lbConsumidor As System.Windows.Forms.Label
    Friend WithEvents grpPluginsUsuarios As System.Windows.Forms.GroupBox
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents btnAyuda As System.Windows.Forms.Button
End Class
