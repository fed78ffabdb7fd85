<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFormatoFecha
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then DisposeShapeContainer(ShapeContainer1)
            If disposing Then DisposeShapeContainer(ShapeContainer2)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer)
        If AShapeContainer Is Nothing Then Exit Sub
        If AShapeContainer.Shapes IsNot Nothing Then

            Dim lista As New List(Of Microsoft.VisualBasic.PowerPacks.Shape)()

            For Each shape As Microsoft.VisualBasic.PowerPacks.Shape In AShapeContainer.Shapes
                lista.Add(shape)
            Next

            AShapeContainer.Shapes.Clear()
            AShapeContainer.Shapes.Dispose()

            For Each shape As Microsoft.VisualBasic.PowerPacks.Shape In lista
                shape.Dispose()
            Next
        End If

        AShapeContainer.Dispose()
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFormatoFecha))
        Me.PctAyuda = New System.Windows.Forms.PictureBox()
        Me.lbTitulo = New System.Windows.Forms.Label()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.bordeDatos = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.lbTipoCampo = New System.Windows.Forms.Label()
        Me.txtFormatoDia = New System.Windows.Forms.TextBox()
        Me.btnFormatoDia = New System.Windows.Forms.Button()
        Me.cnInsercionDia = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DdToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFormatoMes = New System.Windows.Forms.Button()
        Me.txtFormatoMes = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnFormatoAnio = New System.Windows.Forms.Button()
        Me.txtFormatoAnio = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSeparador1 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.txtSeparador2 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cnInsercionMes = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MMToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MMMToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MMMMToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cnInsercionAnio = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.YyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.YyyyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnPrimerSeparador = New System.Windows.Forms.Button()
        Me.btnSegundoSeparador = New System.Windows.Forms.Button()
        Me.cnInsercionPrimerSeparador = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cnInsercionSegundoSeparador = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CBFormatosEstandar = New System.Windows.Forms.ComboBox()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cnInsercionDia.SuspendLayout()
        Me.cnInsercionMes.SuspendLayout()
        Me.cnInsercionAnio.SuspendLayout()
        Me.cnInsercionPrimerSeparador.SuspendLayout()
        Me.cnInsercionSegundoSeparador.SuspendLayout()
        Me.SuspendLayout()
        '
        'PctAyuda
        '
        Me.PctAyuda.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or  System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PctAyuda.Image = Global.PriviTix.My.Resources.Resources.Ayuda
        Me.PctAyuda.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PctAyuda.Location = New System.Drawing.Point(331, 4)
        Me.PctAyuda.Margin = New System.Windows.Forms.Padding(0)
        Me.PctAyuda.Name = "PctAyuda"
        Me.PctAyuda.Size = New System.Drawing.Size(25, 24)
        Me.PctAyuda.TabIndex = 100
        Me.PctAyuda.TabStop = False
        '
        'lbTitulo
        '
        Me.lbTitulo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or  System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbTitulo.AutoSize = True
        Me.lbTitulo.BackColor = System.Drawing.Color.Transparent
        Me.lbTitulo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbTitulo.Location = New System.Drawing.Point(16, 17)
        Me.lbTitulo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbTitulo.Name = "lbTitulo"
        Me.lbTitulo.Size = New System.Drawing.Size(271, 14)
        Me.lbTitulo.TabIndex = 99
        Me.lbTitulo.Text = "Inserte Formato que tiene el campo fecha"
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or  System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnAceptar.Image = Global.PriviTix.My.Resources.Resources.aceptar
        Me.btnAceptar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAceptar.Location = New System.Drawing.Point(178, 197)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(82, 27)
        Me.btnAceptar.TabIndex = 9
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Size = New System.Drawing.Size(360, 236)
        Me.ShapeContainer1.TabIndex = 12
        Me.ShapeContainer1.TabStop = False
        '
        'bordeDatos
        '
        Me.bordeDatos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bordeDatos.BorderColor = System.Drawing.Color.Silver
        Me.bordeDatos.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dot
        Me.bordeDatos.Location = New System.Drawing.Point(8, 50)
        Me.bordeDatos.Name = "bordeDatos"
        Me.bordeDatos.Size = New System.Drawing.Size(424, 61)
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or  System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnCancelar.Image = Global.PriviTix.My.Resources.Resources.cancelar
        Me.btnCancelar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancelar.Location = New System.Drawing.Point(266, 197)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(82, 27)
        Me.btnCancelar.TabIndex = 10
        Me.btnCancelar.Text = "&Cancelar"
        Me.btnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'lbTipoCampo
        '
        Me.lbTipoCampo.Location = New System.Drawing.Point(18, 135)
        Me.lbTipoCampo.Name = "lbTipoCampo"
        Me.lbTipoCampo.Size = New System.Drawing.Size(30, 19)
        Me.lbTipoCampo.TabIndex = 111
        Me.lbTipoCampo.Text = "Día"
        '
        'txtFormatoDia
        '
        Me.txtFormatoDia.Location = New System.Drawing.Point(13, 157)
        Me.txtFormatoDia.Name = "txtFormatoDia"
        Me.txtFormatoDia.Size = New System.Drawing.Size(35, 22)
        Me.txtFormatoDia.TabIndex = 112
        '
        'btnFormatoDia
        '
        Me.btnFormatoDia.Image = Global.PriviTix.My.Resources.Resources.bullet_arrow_down
        Me.btnFormatoDia.Location = New System.Drawing.Point(49, 156)
        Me.btnFormatoDia.Name = "btnFormatoDia"
        Me.btnFormatoDia.Size = New System.Drawing.Size(14, 24)
        Me.btnFormatoDia.TabIndex = 113
        Me.btnFormatoDia.UseVisualStyleBackColor = True
        '
        'cnInsercionDia
        '
        Me.cnInsercionDia.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DToolStripMenuItem, Me.DdToolStripMenuItem})
        Me.cnInsercionDia.Name = "cntInsercionFormato"
        Me.cnInsercionDia.ShowImageMargin = False
        Me.cnInsercionDia.Size = New System.Drawing.Size(64, 48)
        '
        'DToolStripMenuItem
        '
        Me.DToolStripMenuItem.Name = "DToolStripMenuItem"
        Me.DToolStripMenuItem.Size = New System.Drawing.Size(63, 22)
        Me.DToolStripMenuItem.Text = "d"
        '
        'DdToolStripMenuItem
        '
        Me.DdToolStripMenuItem.Name = "DdToolStripMenuItem"
        Me.DdToolStripMenuItem.Size = New System.Drawing.Size(63, 22)
        Me.DdToolStripMenuItem.Text = "dd"
        '
        'btnFormatoMes
        '
        Me.btnFormatoMes.Image = Global.PriviTix.My.Resources.Resources.bullet_arrow_down
        Me.btnFormatoMes.Location = New System.Drawing.Point(199, 155)
        Me.btnFormatoMes.Name = "btnFormatoMes"
        Me.btnFormatoMes.Size = New System.Drawing.Size(14, 24)
        Me.btnFormatoMes.TabIndex = 116
        Me.btnFormatoMes.UseVisualStyleBackColor = True
        '
        'txtFormatoMes
        '
        Me.txtFormatoMes.Location = New System.Drawing.Point(149, 156)
        Me.txtFormatoMes.Name = "txtFormatoMes"
        Me.txtFormatoMes.Size = New System.Drawing.Size(49, 22)
        Me.txtFormatoMes.TabIndex = 115
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(162, 132)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 19)
        Me.Label1.TabIndex = 114
        Me.Label1.Text = "Mes"
        '
        'btnFormatoAnio
        '
        Me.btnFormatoAnio.Image = Global.PriviTix.My.Resources.Resources.bullet_arrow_down
        Me.btnFormatoAnio.Location = New System.Drawing.Point(335, 153)
        Me.btnFormatoAnio.Name = "btnFormatoAnio"
        Me.btnFormatoAnio.Size = New System.Drawing.Size(14, 24)
        Me.btnFormatoAnio.TabIndex = 119
        Me.btnFormatoAnio.UseVisualStyleBackColor = True
        '
        'txtFormatoAnio
        '
        Me.txtFormatoAnio.Location = New System.Drawing.Point(291, 154)
        Me.txtFormatoAnio.Name = "txtFormatoAnio"
        Me.txtFormatoAnio.Size = New System.Drawing.Size(41, 22)
        Me.txtFormatoAnio.TabIndex = 118
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(298, 132)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 19)
        Me.Label2.TabIndex = 117
        Me.Label2.Text = "Año"
        '
        'txtSeparador1
        '
        Me.txtSeparador1.Location = New System.Drawing.Point(88, 156)
        Me.txtSeparador1.Name = "txtSeparador1"
        Me.txtSeparador1.Size = New System.Drawing.Size(35, 22)
        Me.txtSeparador1.TabIndex = 121
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(65, 121)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 33)
        Me.Label3.TabIndex = 120
        Me.Label3.Text = "Primer" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Separador"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ShapeContainer2
        '
        Me.ShapeContainer2.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer2.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer2.Name = "ShapeContainer1"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeDatos})
        Me.ShapeContainer2.Size = New System.Drawing.Size(445, 156)
        Me.ShapeContainer2.TabIndex = 12
        Me.ShapeContainer2.TabStop = False
        '
        'txtSeparador2
        '
        Me.txtSeparador2.Location = New System.Drawing.Point(229, 155)
        Me.txtSeparador2.Name = "txtSeparador2"
        Me.txtSeparador2.Size = New System.Drawing.Size(35, 22)
        Me.txtSeparador2.TabIndex = 123
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(210, 119)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 33)
        Me.Label4.TabIndex = 122
        Me.Label4.Text = "Segundo" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Separador"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cnInsercionMes
        '
        Me.cnInsercionMes.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MToolStripMenuItem, Me.MMToolStripMenuItem, Me.MMMToolStripMenuItem, Me.MMMMToolStripMenuItem})
        Me.cnInsercionMes.Name = "cnInsercionMes"
        Me.cnInsercionMes.Size = New System.Drawing.Size(160, 92)
        '
        'MToolStripMenuItem
        '
        Me.MToolStripMenuItem.Name = "MToolStripMenuItem"
        Me.MToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.MToolStripMenuItem.Text = "M"
        '
        'MMToolStripMenuItem
        '
        Me.MMToolStripMenuItem.Name = "MMToolStripMenuItem"
        Me.MMToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.MMToolStripMenuItem.Text = "MM"
        '
        'MMMToolStripMenuItem
        '
        Me.MMMToolStripMenuItem.Name = "MMMToolStripMenuItem"
        Me.MMMToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.MMMToolStripMenuItem.Text = "MMM - ene"
        '
        'MMMMToolStripMenuItem
        '
        Me.MMMMToolStripMenuItem.Name = "MMMMToolStripMenuItem"
        Me.MMMMToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.MMMMToolStripMenuItem.Text = "MMMM - Enero"
        '
        'cnInsercionAnio
        '
        Me.cnInsercionAnio.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.YyToolStripMenuItem, Me.YyyyToolStripMenuItem})
        Me.cnInsercionAnio.Name = "cnInsercionAnio"
        Me.cnInsercionAnio.Size = New System.Drawing.Size(99, 48)
        '
        'YyToolStripMenuItem
        '
        Me.YyToolStripMenuItem.Name = "YyToolStripMenuItem"
        Me.YyToolStripMenuItem.Size = New System.Drawing.Size(98, 22)
        Me.YyToolStripMenuItem.Text = "aa"
        '
        'YyyyToolStripMenuItem
        '
        Me.YyyyToolStripMenuItem.Name = "YyyyToolStripMenuItem"
        Me.YyyyToolStripMenuItem.Size = New System.Drawing.Size(98, 22)
        Me.YyyyToolStripMenuItem.Text = "aaaa"
        '
        'btnPrimerSeparador
        '
        Me.btnPrimerSeparador.Image = Global.PriviTix.My.Resources.Resources.bullet_arrow_down
        Me.btnPrimerSeparador.Location = New System.Drawing.Point(124, 155)
        Me.btnPrimerSeparador.Name = "btnPrimerSeparador"
        Me.btnPrimerSeparador.Size = New System.Drawing.Size(14, 24)
        Me.btnPrimerSeparador.TabIndex = 124
        Me.btnPrimerSeparador.UseVisualStyleBackColor = True
        '
        'btnSegundoSeparador
        '
        Me.btnSegundoSeparador.Image = Global.PriviTix.My.Resources.Resources.bullet_arrow_down
        Me.btnSegundoSeparador.Location = New System.Drawing.Point(266, 154)
        Me.btnSegundoSeparador.Name = "btnSegundoSeparador"
        Me.btnSegundoSeparador.Size = New System.Drawing.Size(14, 24)
        Me.btnSegundoSeparador.TabIndex = 125
        Me.btnSegundoSeparador.UseVisualStyleBackColor = True
        '
        'cnInsercionPrimerSeparador
        '
        Me.cnInsercionPrimerSeparador.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2, Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.DeToolStripMenuItem})
        Me.cnInsercionPrimerSeparador.Name = "cnInsercionPrimerSeparador"
        Me.cnInsercionPrimerSeparador.Size = New System.Drawing.Size(94, 92)
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(93, 22)
        Me.ToolStripMenuItem2.Text = "/"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(93, 22)
        Me.ToolStripMenuItem3.Text = "."
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(93, 22)
        Me.ToolStripMenuItem4.Text = "-"
        '
        'DeToolStripMenuItem
        '
        Me.DeToolStripMenuItem.Name = "DeToolStripMenuItem"
        Me.DeToolStripMenuItem.Size = New System.Drawing.Size(93, 22)
        Me.DeToolStripMenuItem.Text = " de "
        '
        'cnInsercionSegundoSeparador
        '
        Me.cnInsercionSegundoSeparador.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem5, Me.ToolStripMenuItem6, Me.ToolStripMenuItem7, Me.DeToolStripMenuItem1})
        Me.cnInsercionSegundoSeparador.Name = "cnInsercionSegundoSeparador"
        Me.cnInsercionSegundoSeparador.Size = New System.Drawing.Size(94, 92)
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(93, 22)
        Me.ToolStripMenuItem5.Text = "/"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(93, 22)
        Me.ToolStripMenuItem6.Text = "."
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(93, 22)
        Me.ToolStripMenuItem7.Text = "-"
        '
        'DeToolStripMenuItem1
        '
        Me.DeToolStripMenuItem1.Name = "DeToolStripMenuItem1"
        Me.DeToolStripMenuItem1.Size = New System.Drawing.Size(93, 22)
        Me.DeToolStripMenuItem1.Text = " de "
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(18, 52)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(127, 14)
        Me.Label5.TabIndex = 126
        Me.Label5.Text = "Formatos estandar"
        '
        'CBFormatosEstandar
        '
        Me.CBFormatosEstandar.FormattingEnabled = True
        Me.CBFormatosEstandar.Items.AddRange(New Object() {"Otro formato", "dd/MM/aa", "dd/MM/aaaa", "dd.MM.aa", "dd.MM.aaaa", "dd-MM-aa", "dd-MM-aaaa", "dd MM aa", "dd MM aaaa"})
        Me.CBFormatosEstandar.Location = New System.Drawing.Point(21, 82)
        Me.CBFormatosEstandar.Name = "CBFormatosEstandar"
        Me.CBFormatosEstandar.Size = New System.Drawing.Size(310, 22)
        Me.CBFormatosEstandar.TabIndex = 127
        '
        'FrmFormatoFecha
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(360, 236)
        Me.ControlBox = False
        Me.Controls.Add(Me.CBFormatosEstandar)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnSegundoSeparador)
        Me.Controls.Add(Me.btnPrimerSeparador)
        Me.Controls.Add(Me.txtSeparador2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtSeparador1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnFormatoAnio)
        Me.Controls.Add(Me.txtFormatoAnio)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnFormatoMes)
        Me.Controls.Add(Me.txtFormatoMes)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnFormatoDia)
        Me.Controls.Add(Me.txtFormatoDia)
        Me.Controls.Add(Me.lbTipoCampo)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.PctAyuda)
        Me.Controls.Add(Me.lbTitulo)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmFormatoFecha"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DigiFactIn Añadir Formato"
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cnInsercionDia.ResumeLayout(False)
        Me.cnInsercionMes.ResumeLayout(False)
        Me.cnInsercionAnio.ResumeLayout(False)
        Me.cnInsercionPrimerSeparador.ResumeLayout(False)
        Me.cnInsercionSegundoSeparador.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PctAyuda As System.Windows.Forms.PictureBox
    Friend WithEvents lbTitulo As System.Windows.Forms.Label
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents lbTipoCampo As System.Windows.Forms.Label
    Friend WithEvents txtFormatoDia As System.Windows.Forms.TextBox
    Friend WithEvents btnFormatoDia As System.Windows.Forms.Button
    Friend WithEvents cnInsercionDia As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents bordeDatos As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents btnFormatoMes As System.Windows.Forms.Button
    Friend WithEvents txtFormatoMes As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnFormatoAnio As System.Windows.Forms.Button
    Friend WithEvents txtFormatoAnio As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSeparador1 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents txtSeparador2 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents DdToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cnInsercionMes As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MMToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MMMToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MMMMToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cnInsercionAnio As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents YyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents YyyyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnPrimerSeparador As System.Windows.Forms.Button
    Friend WithEvents btnSegundoSeparador As System.Windows.Forms.Button
    Friend WithEvents cnInsercionPrimerSeparador As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cnInsercionSegundoSeparador As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CBFormatosEstandar As System.Windows.Forms.ComboBox
End Class
