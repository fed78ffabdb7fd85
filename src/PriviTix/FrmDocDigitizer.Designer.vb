<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDocDigitizer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmDocDigitizer))
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCargarSeleccionados = New System.Windows.Forms.Button()
        Me.lTotalDocumentosEncontrados = New System.Windows.Forms.Label()
        Me.bBuscarDocs = New System.Windows.Forms.Button()
        Me.gbDateTimeSince = New System.Windows.Forms.GroupBox()
        Me.FechaDesde = New System.Windows.Forms.DateTimePicker()
        Me.HoraDesde = New System.Windows.Forms.DateTimePicker()
        Me.cbVerTodo = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.gbDateTimeSince.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView1.Margin = New System.Windows.Forms.Padding(10)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.ShowEditingIcon = False
        Me.DataGridView1.Size = New System.Drawing.Size(1021, 358)
        Me.DataGridView1.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnCargarSeleccionados)
        Me.Panel1.Controls.Add(Me.lTotalDocumentosEncontrados)
        Me.Panel1.Controls.Add(Me.bBuscarDocs)
        Me.Panel1.Controls.Add(Me.gbDateTimeSince)
        Me.Panel1.Controls.Add(Me.cbVerTodo)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 358)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1021, 81)
        Me.Panel1.TabIndex = 1
        '
        'btnCargarSeleccionados
        '
        Me.btnCargarSeleccionados.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCargarSeleccionados.Location = New System.Drawing.Point(872, 46)
        Me.btnCargarSeleccionados.Name = "btnCargarSeleccionados"
        Me.btnCargarSeleccionados.Size = New System.Drawing.Size(137, 23)
        Me.btnCargarSeleccionados.TabIndex = 8
        Me.btnCargarSeleccionados.Text = "Cargar seleccionados"
        Me.btnCargarSeleccionados.UseVisualStyleBackColor = True
        '
        'lTotalDocumentosEncontrados
        '
        Me.lTotalDocumentosEncontrados.AutoSize = True
        Me.lTotalDocumentosEncontrados.Dock = System.Windows.Forms.DockStyle.Right
        Me.lTotalDocumentosEncontrados.Location = New System.Drawing.Point(1021, 0)
        Me.lTotalDocumentosEncontrados.Margin = New System.Windows.Forms.Padding(10)
        Me.lTotalDocumentosEncontrados.Name = "lTotalDocumentosEncontrados"
        Me.lTotalDocumentosEncontrados.Size = New System.Drawing.Size(0, 13)
        Me.lTotalDocumentosEncontrados.TabIndex = 7
        '
        'bBuscarDocs
        '
        Me.bBuscarDocs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bBuscarDocs.Location = New System.Drawing.Point(585, 46)
        Me.bBuscarDocs.Name = "bBuscarDocs"
        Me.bBuscarDocs.Size = New System.Drawing.Size(110, 23)
        Me.bBuscarDocs.TabIndex = 6
        Me.bBuscarDocs.Text = "Buscar documentos"
        Me.bBuscarDocs.UseVisualStyleBackColor = True
        '
        'gbDateTimeSince
        '
        Me.gbDateTimeSince.Controls.Add(Me.FechaDesde)
        Me.gbDateTimeSince.Controls.Add(Me.HoraDesde)
        Me.gbDateTimeSince.Location = New System.Drawing.Point(12, 13)
        Me.gbDateTimeSince.Name = "gbDateTimeSince"
        Me.gbDateTimeSince.Size = New System.Drawing.Size(184, 56)
        Me.gbDateTimeSince.TabIndex = 5
        Me.gbDateTimeSince.TabStop = False
        Me.gbDateTimeSince.Text = "Ver desde"
        '
        'FechaDesde
        '
        Me.FechaDesde.CustomFormat = "dd/MM/yy"
        Me.FechaDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.FechaDesde.Location = New System.Drawing.Point(6, 19)
        Me.FechaDesde.Name = "FechaDesde"
        Me.FechaDesde.Size = New System.Drawing.Size(94, 20)
        Me.FechaDesde.TabIndex = 2
        '
        'HoraDesde
        '
        Me.HoraDesde.CustomFormat = "HH:mm"
        Me.HoraDesde.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.HoraDesde.Location = New System.Drawing.Point(106, 19)
        Me.HoraDesde.Name = "HoraDesde"
        Me.HoraDesde.ShowUpDown = True
        Me.HoraDesde.Size = New System.Drawing.Size(61, 20)
        Me.HoraDesde.TabIndex = 4
        '
        'cbVerTodo
        '
        Me.cbVerTodo.AutoSize = True
        Me.cbVerTodo.Location = New System.Drawing.Point(202, 46)
        Me.cbVerTodo.Name = "cbVerTodo"
        Me.cbVerTodo.Size = New System.Drawing.Size(113, 17)
        Me.cbVerTodo.TabIndex = 1
        Me.cbVerTodo.Text = "Ver desde siempre"
        Me.cbVerTodo.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(701, 46)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(165, 23)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Guardar XML seleccionados"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.DataGridView1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1021, 358)
        Me.Panel2.TabIndex = 2
        '
        'FrmDocDigitizer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(1021, 439)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmDocDigitizer"
        Me.Text = "Monitor DocDigitizer"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.gbDateTimeSince.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Button1 As Button
    Friend WithEvents FechaDesde As DateTimePicker
    Friend WithEvents cbVerTodo As CheckBox
    Friend WithEvents HoraDesde As DateTimePicker
    Friend WithEvents gbDateTimeSince As GroupBox
    Friend WithEvents bBuscarDocs As Button
    Friend WithEvents Panel2 As Panel
    Friend WithEvents lTotalDocumentosEncontrados As Label
    Friend WithEvents btnCargarSeleccionados As Button
End Class
