<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPeriodoEnviado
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPeriodoEnviado))
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.grpResultadoPlugins = New System.Windows.Forms.GroupBox()
        Me.pnDocEnviados = New System.Windows.Forms.Panel()
        Me.lbInfo = New System.Windows.Forms.Label()
        Me.grpResultadoPlugins.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.BackColor = System.Drawing.Color.Transparent
        Me.btnAceptar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnAceptar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnAceptar.Image = My.Resources.Resources.aceptar
        Me.btnAceptar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAceptar.Location = New System.Drawing.Point(231, 143)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(112, 27)
        Me.btnAceptar.TabIndex = 6
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = False
        '
        'grpResultadoPlugins
        '
        Me.grpResultadoPlugins.BackColor = System.Drawing.Color.Transparent
        Me.grpResultadoPlugins.Controls.Add(Me.pnDocEnviados)
        Me.grpResultadoPlugins.Location = New System.Drawing.Point(5, 50)
        Me.grpResultadoPlugins.Name = "grpResultadoPlugins"
        Me.grpResultadoPlugins.Size = New System.Drawing.Size(340, 86)
        Me.grpResultadoPlugins.TabIndex = 14
        Me.grpResultadoPlugins.TabStop = False
        Me.grpResultadoPlugins.Text = "Resultados en Plugins"
        '
        'pnDocEnviados
        '
        Me.pnDocEnviados.AutoScroll = True
        Me.pnDocEnviados.Location = New System.Drawing.Point(4, 19)
        Me.pnDocEnviados.Name = "pnDocEnviados"
        Me.pnDocEnviados.Size = New System.Drawing.Size(331, 65)
        Me.pnDocEnviados.TabIndex = 0
        '
        'lbInfo
        '
        Me.lbInfo.BackColor = System.Drawing.Color.Transparent
        Me.lbInfo.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbInfo.ForeColor = System.Drawing.Color.Blue
        Me.lbInfo.Location = New System.Drawing.Point(9, 9)
        Me.lbInfo.Name = "lbInfo"
        Me.lbInfo.Size = New System.Drawing.Size(336, 38)
        Me.lbInfo.TabIndex = 15
        Me.lbInfo.Text = "El Período # " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ha sido firmado con éxito."
        Me.lbInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'FrmPeriodoEnviado
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.BackgroundImage = My.Resources.Resources.DigiFactInx256primerpanel
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(352, 176)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbInfo)
        Me.Controls.Add(Me.grpResultadoPlugins)
        Me.Controls.Add(Me.btnAceptar)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmPeriodoEnviado"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Cierre de Períodos"
        Me.grpResultadoPlugins.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents grpResultadoPlugins As System.Windows.Forms.GroupBox
    Friend WithEvents pnDocEnviados As System.Windows.Forms.Panel
    Friend WithEvents lbInfo As System.Windows.Forms.Label
End Class
