<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmNoConfiguracion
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmNoConfiguracion))
        Me.rtbTextoInfo = New System.Windows.Forms.RichTextBox()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnSelCarpetaProcesadas = New System.Windows.Forms.Button()
        Me.txtNuevaRuta = New System.Windows.Forms.TextBox()
        Me.rbContinuarConDigiFactIn = New System.Windows.Forms.RadioButton()
        Me.rbCerrarDigiFactIn = New System.Windows.Forms.RadioButton()
        Me.rbContinuarNoGuardar = New System.Windows.Forms.RadioButton()
        Me.rbContinuarRecuperar = New System.Windows.Forms.RadioButton()
        Me.ttAyuda = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'rtbTextoInfo
        '
        Me.rtbTextoInfo.Location = New System.Drawing.Point(12, 12)
        Me.rtbTextoInfo.Name = "rtbTextoInfo"
        Me.rtbTextoInfo.Size = New System.Drawing.Size(470, 271)
        Me.rtbTextoInfo.TabIndex = 1
        Me.rtbTextoInfo.Text = ""
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnAceptar.Image = My.Resources.Resources.aceptar
        Me.btnAceptar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAceptar.Location = New System.Drawing.Point(388, 471)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 27)
        Me.btnAceptar.TabIndex = 12
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnSelCarpetaProcesadas
        '
        Me.btnSelCarpetaProcesadas.Enabled = False
        Me.btnSelCarpetaProcesadas.Location = New System.Drawing.Point(450, 443)
        Me.btnSelCarpetaProcesadas.Name = "btnSelCarpetaProcesadas"
        Me.btnSelCarpetaProcesadas.Size = New System.Drawing.Size(32, 20)
        Me.btnSelCarpetaProcesadas.TabIndex = 11
        Me.btnSelCarpetaProcesadas.Text = "..."
        Me.btnSelCarpetaProcesadas.UseVisualStyleBackColor = True
        '
        'txtNuevaRuta
        '
        Me.txtNuevaRuta.Enabled = False
        Me.txtNuevaRuta.Location = New System.Drawing.Point(71, 443)
        Me.txtNuevaRuta.Name = "txtNuevaRuta"
        Me.txtNuevaRuta.Size = New System.Drawing.Size(373, 22)
        Me.txtNuevaRuta.TabIndex = 10
        '
        'rbContinuarConDigiFactIn
        '
        Me.rbContinuarConDigiFactIn.AutoSize = True
        Me.rbContinuarConDigiFactIn.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbContinuarConDigiFactIn.Location = New System.Drawing.Point(21, 418)
        Me.rbContinuarConDigiFactIn.Name = "rbContinuarConDigiFactIn"
        Me.rbContinuarConDigiFactIn.Size = New System.Drawing.Size(205, 18)
        Me.rbContinuarConDigiFactIn.TabIndex = 9
        Me.rbContinuarConDigiFactIn.Text = "Continuar con nuevo archivo"
        Me.rbContinuarConDigiFactIn.UseVisualStyleBackColor = True
        '
        'rbCerrarDigiFactIn
        '
        Me.rbCerrarDigiFactIn.AutoSize = True
        Me.rbCerrarDigiFactIn.Checked = True
        Me.rbCerrarDigiFactIn.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbCerrarDigiFactIn.Location = New System.Drawing.Point(21, 286)
        Me.rbCerrarDigiFactIn.Name = "rbCerrarDigiFactIn"
        Me.rbCerrarDigiFactIn.Size = New System.Drawing.Size(130, 18)
        Me.rbCerrarDigiFactIn.TabIndex = 8
        Me.rbCerrarDigiFactIn.TabStop = True
        Me.rbCerrarDigiFactIn.Text = "Cerrar DigiFactIn"
        Me.rbCerrarDigiFactIn.UseVisualStyleBackColor = True
        '
        'rbContinuarNoGuardar
        '
        Me.rbContinuarNoGuardar.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbContinuarNoGuardar.Location = New System.Drawing.Point(21, 312)
        Me.rbContinuarNoGuardar.Name = "rbContinuarNoGuardar"
        Me.rbContinuarNoGuardar.Size = New System.Drawing.Size(459, 50)
        Me.rbContinuarNoGuardar.TabIndex = 13
        Me.rbContinuarNoGuardar.TabStop = True
        Me.rbContinuarNoGuardar.Text = resources.GetString("rbContinuarNoGuardar.Text")
        Me.rbContinuarNoGuardar.UseVisualStyleBackColor = True
        '
        'rbContinuarRecuperar
        '
        Me.rbContinuarRecuperar.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbContinuarRecuperar.Location = New System.Drawing.Point(21, 370)
        Me.rbContinuarRecuperar.Name = "rbContinuarRecuperar"
        Me.rbContinuarRecuperar.Size = New System.Drawing.Size(459, 40)
        Me.rbContinuarRecuperar.TabIndex = 14
        Me.rbContinuarRecuperar.TabStop = True
        Me.rbContinuarRecuperar.Text = "Recuperar el archivo con la última copia de seguridad que haya en el equipo"
        Me.rbContinuarRecuperar.UseVisualStyleBackColor = True
        '
        'FrmNoConfiguracion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(494, 509)
        Me.ControlBox = False
        Me.Controls.Add(Me.rbContinuarRecuperar)
        Me.Controls.Add(Me.rbContinuarNoGuardar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.btnSelCarpetaProcesadas)
        Me.Controls.Add(Me.txtNuevaRuta)
        Me.Controls.Add(Me.rbContinuarConDigiFactIn)
        Me.Controls.Add(Me.rbCerrarDigiFactIn)
        Me.Controls.Add(Me.rtbTextoInfo)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "FrmNoConfiguracion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DigiFactIn Archivo de Configuración No Accesible"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rtbTextoInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnSelCarpetaProcesadas As System.Windows.Forms.Button
    Friend WithEvents txtNuevaRuta As System.Windows.Forms.TextBox
    Friend WithEvents rbContinuarConDigiFactIn As System.Windows.Forms.RadioButton
    Friend WithEvents rbCerrarDigiFactIn As System.Windows.Forms.RadioButton
    Friend WithEvents rbContinuarNoGuardar As System.Windows.Forms.RadioButton
    Friend WithEvents rbContinuarRecuperar As System.Windows.Forms.RadioButton
    Friend WithEvents ttAyuda As System.Windows.Forms.ToolTip
End Class
