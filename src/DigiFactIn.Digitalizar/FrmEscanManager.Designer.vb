<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmEscanManager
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEscanManager))
        Me.ComboTipoDocumento = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmdSelCarpetaSinProcesar = New System.Windows.Forms.Button()
        Me.txtCarpetaNoProcesadas = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.gbModeType = New System.Windows.Forms.GroupBox()
        Me.lCertificado = New System.Windows.Forms.Label()
        Me.cbModeType = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnSubida = New System.Windows.Forms.Button()
        Me.btnEdTipoDoc = New System.Windows.Forms.Button()
        Me.bOpciones = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnDocDigitizer = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.gbModeType.SuspendLayout()
        Me.SuspendLayout()
        '
        'ComboTipoDocumento
        '
        Me.ComboTipoDocumento.BackColor = System.Drawing.SystemColors.Window
        Me.ComboTipoDocumento.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboTipoDocumento.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboTipoDocumento.Location = New System.Drawing.Point(6, 41)
        Me.ComboTipoDocumento.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ComboTipoDocumento.Name = "ComboTipoDocumento"
        Me.ComboTipoDocumento.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboTipoDocumento.Size = New System.Drawing.Size(296, 21)
        Me.ComboTipoDocumento.Sorted = True
        Me.ComboTipoDocumento.TabIndex = 25
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(6, 24)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(118, 13)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "Tipo de Documento"
        '
        'CmdSelCarpetaSinProcesar
        '
        Me.CmdSelCarpetaSinProcesar.Location = New System.Drawing.Point(508, 91)
        Me.CmdSelCarpetaSinProcesar.Name = "CmdSelCarpetaSinProcesar"
        Me.CmdSelCarpetaSinProcesar.Size = New System.Drawing.Size(29, 21)
        Me.CmdSelCarpetaSinProcesar.TabIndex = 29
        Me.CmdSelCarpetaSinProcesar.Text = "..."
        Me.CmdSelCarpetaSinProcesar.UseVisualStyleBackColor = True
        '
        'txtCarpetaNoProcesadas
        '
        Me.txtCarpetaNoProcesadas.Location = New System.Drawing.Point(5, 91)
        Me.txtCarpetaNoProcesadas.Name = "txtCarpetaNoProcesadas"
        Me.txtCarpetaNoProcesadas.ReadOnly = True
        Me.txtCarpetaNoProcesadas.Size = New System.Drawing.Size(497, 21)
        Me.txtCarpetaNoProcesadas.TabIndex = 28
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(5, 75)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(119, 13)
        Me.Label2.TabIndex = 30
        Me.Label2.Text = "Carpeta Resultados"
        '
        'GroupBox1
        '
        Me.GroupBox1.AutoSize = True
        Me.GroupBox1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox1.Controls.Add(Me.gbModeType)
        Me.GroupBox1.Controls.Add(Me.btnSubida)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.CmdSelCarpetaSinProcesar)
        Me.GroupBox1.Controls.Add(Me.txtCarpetaNoProcesadas)
        Me.GroupBox1.Controls.Add(Me.btnEdTipoDoc)
        Me.GroupBox1.Controls.Add(Me.ComboTipoDocumento)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(545, 198)
        Me.GroupBox1.TabIndex = 31
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Digitalización de Documentos"
        '
        'gbModeType
        '
        Me.gbModeType.Controls.Add(Me.lCertificado)
        Me.gbModeType.Controls.Add(Me.cbModeType)
        Me.gbModeType.Controls.Add(Me.Label3)
        Me.gbModeType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.gbModeType.Location = New System.Drawing.Point(6, 118)
        Me.gbModeType.Name = "gbModeType"
        Me.gbModeType.Size = New System.Drawing.Size(531, 60)
        Me.gbModeType.TabIndex = 34
        Me.gbModeType.TabStop = False
        Me.gbModeType.Text = "Modo"
        Me.gbModeType.Visible = False
        '
        'lCertificado
        '
        Me.lCertificado.BackColor = System.Drawing.Color.Transparent
        Me.lCertificado.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lCertificado.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lCertificado.Location = New System.Drawing.Point(300, 30)
        Me.lCertificado.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lCertificado.Name = "lCertificado"
        Me.lCertificado.Size = New System.Drawing.Size(224, 13)
        Me.lCertificado.TabIndex = 36
        Me.lCertificado.Text = "Certificado"
        '
        'cbModeType
        '
        Me.cbModeType.BackColor = System.Drawing.SystemColors.Window
        Me.cbModeType.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbModeType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbModeType.Location = New System.Drawing.Point(7, 24)
        Me.cbModeType.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbModeType.Name = "cbModeType"
        Me.cbModeType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbModeType.Size = New System.Drawing.Size(278, 21)
        Me.cbModeType.Sorted = True
        Me.cbModeType.TabIndex = 26
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(293, 17)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(69, 13)
        Me.Label3.TabIndex = 35
        Me.Label3.Text = "Certificado"
        '
        'btnSubida
        '
        Me.btnSubida.Image = Global.DigiFactIn.Digitalizar.My.Resources.Resources.Nosubir
        Me.btnSubida.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnSubida.Location = New System.Drawing.Point(400, 38)
        Me.btnSubida.Name = "btnSubida"
        Me.btnSubida.Size = New System.Drawing.Size(139, 24)
        Me.btnSubida.TabIndex = 31
        Me.btnSubida.Text = "Servicio de subida"
        Me.btnSubida.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSubida.UseVisualStyleBackColor = True
        '
        'btnEdTipoDoc
        '
        Me.btnEdTipoDoc.Image = CType(resources.GetObject("btnEdTipoDoc.Image"), System.Drawing.Image)
        Me.btnEdTipoDoc.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnEdTipoDoc.Location = New System.Drawing.Point(309, 38)
        Me.btnEdTipoDoc.Name = "btnEdTipoDoc"
        Me.btnEdTipoDoc.Size = New System.Drawing.Size(85, 25)
        Me.btnEdTipoDoc.TabIndex = 26
        Me.btnEdTipoDoc.Text = "Editar"
        Me.btnEdTipoDoc.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEdTipoDoc.UseVisualStyleBackColor = True
        '
        'bOpciones
        '
        Me.bOpciones.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bOpciones.Image = Global.DigiFactIn.Digitalizar.My.Resources.Resources.options
        Me.bOpciones.Location = New System.Drawing.Point(115, 217)
        Me.bOpciones.Name = "bOpciones"
        Me.bOpciones.Size = New System.Drawing.Size(103, 30)
        Me.bOpciones.TabIndex = 32
        Me.bOpciones.Text = "&Opciones"
        Me.bOpciones.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.bOpciones.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.Image = Global.DigiFactIn.Digitalizar.My.Resources.Resources.cancelar
        Me.Button2.Location = New System.Drawing.Point(448, 217)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(103, 30)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "&Salir"
        Me.Button2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Image = Global.DigiFactIn.Digitalizar.My.Resources.Resources._109_scaner
        Me.Button1.Location = New System.Drawing.Point(6, 217)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(103, 30)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "&Digitalizar"
        Me.Button1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btnDocDigitizer
        '
        Me.btnDocDigitizer.Location = New System.Drawing.Point(224, 216)
        Me.btnDocDigitizer.Name = "btnDocDigitizer"
        Me.btnDocDigitizer.Size = New System.Drawing.Size(88, 31)
        Me.btnDocDigitizer.TabIndex = 33
        Me.btnDocDigitizer.Text = "DocDigitizer"
        Me.btnDocDigitizer.UseVisualStyleBackColor = True
        Me.btnDocDigitizer.Visible = False
        '
        'FrmEscanManager
        '
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(563, 259)
        Me.Controls.Add(Me.btnDocDigitizer)
        Me.Controls.Add(Me.bOpciones)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FrmEscanManager"
        Me.Text = "DigiFactIn Digitalización Diferida"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gbModeType.ResumeLayout(False)
        Me.gbModeType.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents btnEdTipoDoc As Button
    Public WithEvents ComboTipoDocumento As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents CmdSelCarpetaSinProcesar As Button
    Friend WithEvents txtCarpetaNoProcesadas As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents bOpciones As Button
    Friend WithEvents btnSubida As Button
    Friend WithEvents gbModeType As GroupBox
    Public WithEvents cbModeType As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents lCertificado As Label
    Friend WithEvents btnDocDigitizer As Button
End Class
