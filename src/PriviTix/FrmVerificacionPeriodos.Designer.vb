<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmVerificacionPeriodos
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmVerificacionPeriodos))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.bpgrBusqueda = New System.Windows.Forms.ProgressBar()
        Me.dgvPeriodosVerificados = New System.Windows.Forms.DataGridView()
        Me.dgvcPeriodo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvcVerificado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmbCuentasExplotacion = New System.Windows.Forms.ComboBox()
        Me.lbCuentasExplotacon = New System.Windows.Forms.Label()
        CType(Me.dgvPeriodosVerificados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.Button1.Image = Global.PriviTix.My.Resources.Resources.aceptar
        Me.Button1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Button1.Location = New System.Drawing.Point(421, 415)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(82, 27)
        Me.Button1.TabIndex = 93
        Me.Button1.Text = "&Aceptar"
        Me.Button1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button1.UseVisualStyleBackColor = True
        '
        'bpgrBusqueda
        '
        Me.bpgrBusqueda.Location = New System.Drawing.Point(20, 404)
        Me.bpgrBusqueda.Margin = New System.Windows.Forms.Padding(0)
        Me.bpgrBusqueda.MarqueeAnimationSpeed = 10
        Me.bpgrBusqueda.Maximum = 0
        Me.bpgrBusqueda.Name = "bpgrBusqueda"
        Me.bpgrBusqueda.Size = New System.Drawing.Size(475, 10)
        Me.bpgrBusqueda.TabIndex = 97
        '
        'dgvPeriodosVerificados
        '
        Me.dgvPeriodosVerificados.AllowUserToAddRows = False
        Me.dgvPeriodosVerificados.AllowUserToDeleteRows = False
        Me.dgvPeriodosVerificados.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvPeriodosVerificados.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPeriodosVerificados.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgvcPeriodo, Me.dgvcVerificado})
        Me.dgvPeriodosVerificados.Location = New System.Drawing.Point(20, 41)
        Me.dgvPeriodosVerificados.Name = "dgvPeriodosVerificados"
        Me.dgvPeriodosVerificados.ReadOnly = True
        Me.dgvPeriodosVerificados.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvPeriodosVerificados.RowHeadersVisible = False
        Me.dgvPeriodosVerificados.Size = New System.Drawing.Size(475, 360)
        Me.dgvPeriodosVerificados.TabIndex = 96
        '
        'dgvcPeriodo
        '
        Me.dgvcPeriodo.HeaderText = "Periodo Liquidación"
        Me.dgvcPeriodo.Name = "dgvcPeriodo"
        Me.dgvcPeriodo.ReadOnly = True
        '
        'dgvcVerificado
        '
        Me.dgvcVerificado.HeaderText = "Verificado"
        Me.dgvcVerificado.Name = "dgvcVerificado"
        Me.dgvcVerificado.ReadOnly = True
        '
        'cmbCuentasExplotacion
        '
        Me.cmbCuentasExplotacion.FormattingEnabled = True
        Me.cmbCuentasExplotacion.Location = New System.Drawing.Point(168, 13)
        Me.cmbCuentasExplotacion.Name = "cmbCuentasExplotacion"
        Me.cmbCuentasExplotacion.Size = New System.Drawing.Size(323, 22)
        Me.cmbCuentasExplotacion.Sorted = True
        Me.cmbCuentasExplotacion.TabIndex = 95
        '
        'lbCuentasExplotacon
        '
        Me.lbCuentasExplotacon.AutoSize = True
        Me.lbCuentasExplotacon.BackColor = System.Drawing.Color.Transparent
        Me.lbCuentasExplotacon.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbCuentasExplotacon.Location = New System.Drawing.Point(19, 16)
        Me.lbCuentasExplotacon.Name = "lbCuentasExplotacon"
        Me.lbCuentasExplotacon.Size = New System.Drawing.Size(149, 14)
        Me.lbCuentasExplotacon.TabIndex = 94
        Me.lbCuentasExplotacon.Text = "Cuenta de Explotación"
        '
        'FrmVerificacionPeriodos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(514, 445)
        Me.Controls.Add(Me.bpgrBusqueda)
        Me.Controls.Add(Me.dgvPeriodosVerificados)
        Me.Controls.Add(Me.cmbCuentasExplotacion)
        Me.Controls.Add(Me.lbCuentasExplotacon)
        Me.Controls.Add(Me.Button1)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmVerificacionPeriodos"
        Me.Text = "Verificar Períodos Cerrados"
        CType(Me.dgvPeriodosVerificados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As Windows.Forms.Button
    Friend WithEvents bpgrBusqueda As Windows.Forms.ProgressBar
    Friend WithEvents dgvPeriodosVerificados As Windows.Forms.DataGridView
    Friend WithEvents dgvcPeriodo As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvcVerificado As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmbCuentasExplotacion As Windows.Forms.ComboBox
    Friend WithEvents lbCuentasExplotacon As Windows.Forms.Label
End Class
