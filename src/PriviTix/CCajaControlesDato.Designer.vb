Partial Class CCajaControlesDato
    Inherits System.Windows.Forms.UserControl

    Private WithEvents lbZona As System.Windows.Forms.Label
    Private WithEvents edZona As System.Windows.Forms.Button
    Private WithEvents cnMenuZona As System.Windows.Forms.ContextMenuStrip
    Private components As System.ComponentModel.IContainer
    Private WithEvents tsmnCambiarZona As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmnCalcular As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmnReLeerCampo As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmnAmpliarZona As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmnBorrar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnModificarTipo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnFormato As System.Windows.Forms.ToolStripMenuItem

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cnMenuZona = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmnCambiarZona = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnCalcular = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnReLeerCampo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnAmpliarZona = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnBorrar = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnModificarTipo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnFormato = New System.Windows.Forms.ToolStripMenuItem()
        Me.lbZona = New System.Windows.Forms.Label()
        Me.edZona = New System.Windows.Forms.Button()
        Me.cnMenuZona.SuspendLayout()
        Me.SuspendLayout()
        '
        'cnMenuZona
        '
        Me.cnMenuZona.DropShadowEnabled = False
        Me.cnMenuZona.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.cnMenuZona.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmnCambiarZona, Me.tsmnCalcular, Me.tsmnReLeerCampo, Me.tsmnAmpliarZona, Me.tsmnBorrar, Me.tsmnModificarTipo, Me.tsmnFormato})
        Me.cnMenuZona.Name = "cnMenuZona"
        Me.cnMenuZona.ShowImageMargin = False
        Me.cnMenuZona.Size = New System.Drawing.Size(154, 158)
        '
        'tsmnCambiarZona
        '
        Me.tsmnCambiarZona.Name = "tsmnCambiarZona"
        Me.tsmnCambiarZona.Size = New System.Drawing.Size(153, 22)
        Me.tsmnCambiarZona.Text = "Cambiar Zona"
        Me.tsmnCambiarZona.Visible = False
        '
        'tsmnCalcular
        '
        Me.tsmnCalcular.Name = "tsmnCalcular"
        Me.tsmnCalcular.Size = New System.Drawing.Size(153, 22)
        Me.tsmnCalcular.Text = "Calcular"
        Me.tsmnCalcular.Visible = False
        '
        'tsmnReLeerCampo
        '
        Me.tsmnReLeerCampo.Name = "tsmnReLeerCampo"
        Me.tsmnReLeerCampo.Size = New System.Drawing.Size(153, 22)
        Me.tsmnReLeerCampo.Text = "ReLeer Campo"
        Me.tsmnReLeerCampo.Visible = False
        '
        'tsmnAmpliarZona
        '
        Me.tsmnAmpliarZona.Name = "tsmnAmpliarZona"
        Me.tsmnAmpliarZona.Size = New System.Drawing.Size(153, 22)
        Me.tsmnAmpliarZona.Text = "Ampliar"
        Me.tsmnAmpliarZona.Visible = False
        '
        'tsmnBorrar
        '
        Me.tsmnBorrar.Name = "tsmnBorrar"
        Me.tsmnBorrar.Size = New System.Drawing.Size(153, 22)
        Me.tsmnBorrar.Text = "Borrar"
        Me.tsmnBorrar.Visible = False
        '
        'tsmnModificarTipo
        '
        Me.tsmnModificarTipo.Name = "tsmnModificarTipo"
        Me.tsmnModificarTipo.Size = New System.Drawing.Size(153, 22)
        Me.tsmnModificarTipo.Text = "Modificar Tipo"
        Me.tsmnModificarTipo.Visible = False
        '
        'tsmnFormato
        '
        Me.tsmnFormato.Name = "tsmnFormato"
        Me.tsmnFormato.Size = New System.Drawing.Size(153, 22)
        Me.tsmnFormato.Text = "Formato"
        Me.tsmnFormato.Visible = False
        '
        'lbZona
        '
        Me.lbZona.BackColor = System.Drawing.Color.Transparent
        Me.lbZona.Location = New System.Drawing.Point(0, 1)
        Me.lbZona.Name = "lbZona"
        Me.lbZona.Size = New System.Drawing.Size(107, 22)
        Me.lbZona.TabIndex = 1
        Me.lbZona.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'edZona
        '
        Me.edZona.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.edZona.BackColor = System.Drawing.SystemColors.Control
        Me.edZona.Image = My.Resources.Resources.bullet_arrow_down
        Me.edZona.Location = New System.Drawing.Point(252, 1)
        Me.edZona.Name = "edZona"
        Me.edZona.Size = New System.Drawing.Size(15, 22)
        Me.edZona.TabIndex = 2
        Me.edZona.TabStop = False
        Me.edZona.UseVisualStyleBackColor = False
        '
        'CCajaControlesDato
        '
        Me.Controls.Add(Me.lbZona)
        Me.Controls.Add(Me.edZona)
        Me.Name = "CCajaControlesDato"
        Me.Size = New System.Drawing.Size(267, 25)
        Me.cnMenuZona.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
