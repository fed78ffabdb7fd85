<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEnviaraPlugins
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEnviaraPlugins))
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.pnDocEnviados = New System.Windows.Forms.Panel()
        Me.bpgrEnvio = New System.Windows.Forms.ProgressBar()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lbInfo = New System.Windows.Forms.Label()
        Me.ntfIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.BackColor = System.Drawing.Color.Transparent
        Me.btnAceptar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAceptar.Location = New System.Drawing.Point(269, 325)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(112, 27)
        Me.btnAceptar.TabIndex = 6
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = False
        '
        'pnDocEnviados
        '
        Me.pnDocEnviados.AutoScroll = True
        Me.pnDocEnviados.BackColor = System.Drawing.Color.Transparent
        Me.pnDocEnviados.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnDocEnviados.Location = New System.Drawing.Point(14, 141)
        Me.pnDocEnviados.Name = "pnDocEnviados"
        Me.pnDocEnviados.Size = New System.Drawing.Size(367, 178)
        Me.pnDocEnviados.TabIndex = 7
        '
        'bpgrEnvio
        '
        Me.bpgrEnvio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bpgrEnvio.Location = New System.Drawing.Point(14, 128)
        Me.bpgrEnvio.Margin = New System.Windows.Forms.Padding(0)
        Me.bpgrEnvio.MarqueeAnimationSpeed = 10
        Me.bpgrEnvio.Name = "bpgrEnvio"
        Me.bpgrEnvio.Size = New System.Drawing.Size(367, 10)
        Me.bpgrEnvio.TabIndex = 63
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Location = New System.Drawing.Point(14, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(364, 100)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 64
        Me.PictureBox1.TabStop = False
        '
        'lbInfo
        '
        Me.lbInfo.BackColor = System.Drawing.Color.Transparent
        Me.lbInfo.Location = New System.Drawing.Point(14, 115)
        Me.lbInfo.Name = "lbInfo"
        Me.lbInfo.Size = New System.Drawing.Size(364, 12)
        Me.lbInfo.TabIndex = 65
        '
        'ntfIcon
        '
        Me.ntfIcon.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ntfIcon.BalloonTipText = "Enviando los  documentos en segundo Plano. Por favor, no apague el equipo mientra" & _
    "s se realiza esta tarea."
        Me.ntfIcon.BalloonTipTitle = "DigiFactIn Enviando documentos a plugins"
        Me.ntfIcon.Text = "DigiFactIn - Envío de Documentos"
        '
        'FrmEnviaraPlugins
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(390, 364)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnDocEnviados)
        Me.Controls.Add(Me.lbInfo)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.bpgrEnvio)
        Me.Controls.Add(Me.btnAceptar)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmEnviaraPlugins"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Envíos de Documento"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents pnDocEnviados As System.Windows.Forms.Panel
    Friend WithEvents bpgrEnvio As System.Windows.Forms.ProgressBar
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lbInfo As System.Windows.Forms.Label
    Friend WithEvents ntfIcon As NotifyIcon
End Class
