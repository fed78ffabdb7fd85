<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainUpdater
	Inherits System.Windows.Forms.Form

	'Form invalida a Dispose para limpiar la lista de componentes.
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
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainUpdater))
        Me.GridProductos = New System.Windows.Forms.DataGridView()
        Me.ProductoColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.InstalledVersionColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AvailableVersionColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BtnComprobarColumn = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.BtnDescargarColumn = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.BtnActualizarColumn = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.BtnRegistrarEnsambladosColumn = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.CmdCerrar = New System.Windows.Forms.Button()
        Me.CmdDescargarTodo = New System.Windows.Forms.Button()
        Me.CmdComprobarTodo = New System.Windows.Forms.Button()
        Me.CmdAuto = New System.Windows.Forms.Button()
        Me.DataGridViewImageColumn1 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.CmdLimpiarEstado = New System.Windows.Forms.Button()
        Me.GroupBoxModo = New System.Windows.Forms.GroupBox()
        Me.rbModoAvanzado = New System.Windows.Forms.RadioButton()
        Me.rbModoNormal = New System.Windows.Forms.RadioButton()
        CType(Me.GridProductos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxModo.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridProductos
        '
        Me.GridProductos.AllowUserToAddRows = False
        Me.GridProductos.AllowUserToDeleteRows = False
        Me.GridProductos.AllowUserToOrderColumns = True
        Me.GridProductos.AllowUserToResizeColumns = False
        Me.GridProductos.AllowUserToResizeRows = False
        Me.GridProductos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridProductos.BackgroundColor = System.Drawing.SystemColors.Control
        Me.GridProductos.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GridProductos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.GridProductos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridProductos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ProductoColumn, Me.InstalledVersionColumn, Me.AvailableVersionColumn, Me.BtnComprobarColumn, Me.BtnDescargarColumn, Me.BtnActualizarColumn, Me.BtnRegistrarEnsambladosColumn})
        Me.GridProductos.Location = New System.Drawing.Point(12, 50)
        Me.GridProductos.MultiSelect = False
        Me.GridProductos.Name = "GridProductos"
        Me.GridProductos.RowHeadersVisible = False
        Me.GridProductos.RowTemplate.Height = 100
        Me.GridProductos.Size = New System.Drawing.Size(744, 459)
        Me.GridProductos.TabIndex = 0
        '
        'ProductoColumn
        '
        Me.ProductoColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ProductoColumn.DefaultCellStyle = DataGridViewCellStyle2
        Me.ProductoColumn.HeaderText = "Producto"
        Me.ProductoColumn.MinimumWidth = 125
        Me.ProductoColumn.Name = "ProductoColumn"
        Me.ProductoColumn.ReadOnly = True
        '
        'InstalledVersionColumn
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.InstalledVersionColumn.DefaultCellStyle = DataGridViewCellStyle3
        Me.InstalledVersionColumn.HeaderText = "Versión instalada"
        Me.InstalledVersionColumn.Name = "InstalledVersionColumn"
        Me.InstalledVersionColumn.ReadOnly = True
        '
        'AvailableVersionColumn
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.AvailableVersionColumn.DefaultCellStyle = DataGridViewCellStyle4
        Me.AvailableVersionColumn.HeaderText = "Versión disponible"
        Me.AvailableVersionColumn.Name = "AvailableVersionColumn"
        Me.AvailableVersionColumn.ReadOnly = True
        '
        'BtnComprobarColumn
        '
        Me.BtnComprobarColumn.HeaderText = "Comprobar"
        Me.BtnComprobarColumn.Name = "BtnComprobarColumn"
        '
        'BtnDescargarColumn
        '
        Me.BtnDescargarColumn.HeaderText = "Descargar"
        Me.BtnDescargarColumn.Name = "BtnDescargarColumn"
        Me.BtnDescargarColumn.ReadOnly = True
        '
        'BtnActualizarColumn
        '
        Me.BtnActualizarColumn.HeaderText = "Actualizar"
        Me.BtnActualizarColumn.Name = "BtnActualizarColumn"
        Me.BtnActualizarColumn.ReadOnly = True
        '
        'BtnRegistrarEnsambladosColumn
        '
        Me.BtnRegistrarEnsambladosColumn.HeaderText = "Registrar Ensamblados"
        Me.BtnRegistrarEnsambladosColumn.Name = "BtnRegistrarEnsambladosColumn"
        '
        'CmdCerrar
        '
        Me.CmdCerrar.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.CmdCerrar.Image = My.Resources.Resources.exit_48x48
        Me.CmdCerrar.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CmdCerrar.Location = New System.Drawing.Point(608, 515)
        Me.CmdCerrar.Name = "CmdCerrar"
        Me.CmdCerrar.Size = New System.Drawing.Size(118, 72)
        Me.CmdCerrar.TabIndex = 27
        Me.CmdCerrar.Text = "Salir"
        Me.CmdCerrar.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdCerrar.UseVisualStyleBackColor = True
        '
        'CmdDescargarTodo
        '
        Me.CmdDescargarTodo.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.CmdDescargarTodo.Image = My.Resources.Resources.download_icon_small_48x48
        Me.CmdDescargarTodo.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CmdDescargarTodo.Location = New System.Drawing.Point(324, 515)
        Me.CmdDescargarTodo.Name = "CmdDescargarTodo"
        Me.CmdDescargarTodo.Size = New System.Drawing.Size(118, 72)
        Me.CmdDescargarTodo.TabIndex = 26
        Me.CmdDescargarTodo.Text = "Descargar todo"
        Me.CmdDescargarTodo.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdDescargarTodo.UseVisualStyleBackColor = True
        '
        'CmdComprobarTodo
        '
        Me.CmdComprobarTodo.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.CmdComprobarTodo.Image = My.Resources.Resources.globe_search_icon_48x48
        Me.CmdComprobarTodo.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CmdComprobarTodo.Location = New System.Drawing.Point(182, 515)
        Me.CmdComprobarTodo.Name = "CmdComprobarTodo"
        Me.CmdComprobarTodo.Size = New System.Drawing.Size(118, 72)
        Me.CmdComprobarTodo.TabIndex = 25
        Me.CmdComprobarTodo.Text = "Comprobar todo"
        Me.CmdComprobarTodo.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdComprobarTodo.UseVisualStyleBackColor = True
        '
        'CmdAuto
        '
        Me.CmdAuto.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.CmdAuto.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CmdAuto.Image = My.Resources.Resources.gear_icon_48x48
        Me.CmdAuto.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CmdAuto.Location = New System.Drawing.Point(40, 515)
        Me.CmdAuto.Name = "CmdAuto"
        Me.CmdAuto.Size = New System.Drawing.Size(118, 72)
        Me.CmdAuto.TabIndex = 23
        Me.CmdAuto.Text = "Automático"
        Me.CmdAuto.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdAuto.UseVisualStyleBackColor = True
        '
        'DataGridViewImageColumn1
        '
        Me.DataGridViewImageColumn1.HeaderText = "Estado"
        Me.DataGridViewImageColumn1.Image = CType(resources.GetObject("DataGridViewImageColumn1.Image"), System.Drawing.Image)
        Me.DataGridViewImageColumn1.ImageLayout = System.Windows.Forms.DataGridViewImageCellLayout.Stretch
        Me.DataGridViewImageColumn1.Name = "DataGridViewImageColumn1"
        Me.DataGridViewImageColumn1.ReadOnly = True
        '
        'CmdLimpiarEstado
        '
        Me.CmdLimpiarEstado.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.CmdLimpiarEstado.Image = CType(resources.GetObject("CmdLimpiarEstado.Image"), System.Drawing.Image)
        Me.CmdLimpiarEstado.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CmdLimpiarEstado.Location = New System.Drawing.Point(466, 515)
        Me.CmdLimpiarEstado.Name = "CmdLimpiarEstado"
        Me.CmdLimpiarEstado.Size = New System.Drawing.Size(118, 72)
        Me.CmdLimpiarEstado.TabIndex = 28
        Me.CmdLimpiarEstado.Text = "Limpiar estado"
        Me.CmdLimpiarEstado.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdLimpiarEstado.UseVisualStyleBackColor = True
        '
        'GroupBoxModo
        '
        Me.GroupBoxModo.Controls.Add(Me.rbModoAvanzado)
        Me.GroupBoxModo.Controls.Add(Me.rbModoNormal)
        Me.GroupBoxModo.Location = New System.Drawing.Point(12, 12)
        Me.GroupBoxModo.Name = "GroupBoxModo"
        Me.GroupBoxModo.Size = New System.Drawing.Size(191, 32)
        Me.GroupBoxModo.TabIndex = 29
        Me.GroupBoxModo.TabStop = False
        Me.GroupBoxModo.Text = "Modo"
        '
        'rbModoAvanzado
        '
        Me.rbModoAvanzado.AutoSize = True
        Me.rbModoAvanzado.Location = New System.Drawing.Point(110, 9)
        Me.rbModoAvanzado.Name = "rbModoAvanzado"
        Me.rbModoAvanzado.Size = New System.Drawing.Size(73, 17)
        Me.rbModoAvanzado.TabIndex = 1
        Me.rbModoAvanzado.TabStop = True
        Me.rbModoAvanzado.Text = "Avanzado"
        Me.rbModoAvanzado.UseVisualStyleBackColor = True
        '
        'rbModoNormal
        '
        Me.rbModoNormal.AutoSize = True
        Me.rbModoNormal.Location = New System.Drawing.Point(46, 9)
        Me.rbModoNormal.Name = "rbModoNormal"
        Me.rbModoNormal.Size = New System.Drawing.Size(58, 17)
        Me.rbModoNormal.TabIndex = 0
        Me.rbModoNormal.TabStop = True
        Me.rbModoNormal.Text = "Normal"
        Me.rbModoNormal.UseVisualStyleBackColor = True
        '
        'MainUpdater
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(768, 592)
        Me.Controls.Add(Me.GroupBoxModo)
        Me.Controls.Add(Me.CmdLimpiarEstado)
        Me.Controls.Add(Me.CmdCerrar)
        Me.Controls.Add(Me.CmdDescargarTodo)
        Me.Controls.Add(Me.CmdComprobarTodo)
        Me.Controls.Add(Me.CmdAuto)
        Me.Controls.Add(Me.GridProductos)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainUpdater"
        Me.Text = "Actualizador Lorvivex"
        CType(Me.GridProductos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxModo.ResumeLayout(False)
        Me.GroupBoxModo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GridProductos As System.Windows.Forms.DataGridView
    Friend WithEvents CmdAuto As System.Windows.Forms.Button
    Friend WithEvents CmdComprobarTodo As System.Windows.Forms.Button
    Friend WithEvents CmdDescargarTodo As System.Windows.Forms.Button
    Friend WithEvents CmdCerrar As System.Windows.Forms.Button
    Friend WithEvents DataGridViewImageColumn1 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents CmdLimpiarEstado As System.Windows.Forms.Button
    Friend WithEvents GroupBoxModo As System.Windows.Forms.GroupBox
    Friend WithEvents rbModoAvanzado As System.Windows.Forms.RadioButton
    Friend WithEvents rbModoNormal As System.Windows.Forms.RadioButton
    Friend WithEvents ProductoColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents InstalledVersionColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AvailableVersionColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BtnComprobarColumn As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents BtnDescargarColumn As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents BtnActualizarColumn As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents BtnRegistrarEnsambladosColumn As System.Windows.Forms.DataGridViewButtonColumn
End Class
