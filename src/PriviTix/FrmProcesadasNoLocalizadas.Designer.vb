<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmProcesadasNoLocalizadas
    Inherits System.Windows.Forms.Form

#Region "Código generado por el Diseñador de Windows Forms "
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmProcesadasNoLocalizadas))
        Me.rtbTextoInfo = New System.Windows.Forms.RichTextBox()
        Me.rbCerrarDigiFactIn = New System.Windows.Forms.RadioButton()
        Me.rbContinuarConDigiFactIn = New System.Windows.Forms.RadioButton()
        Me.txtNuevaRuta = New System.Windows.Forms.TextBox()
        Me.btnSelCarpetaProcesadas = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'rtbTextoInfo
        '
        Me.rtbTextoInfo.Location = New System.Drawing.Point(12, 12)
        Me.rtbTextoInfo.Name = "rtbTextoInfo"
        Me.rtbTextoInfo.Size = New System.Drawing.Size(470, 271)
        Me.rtbTextoInfo.TabIndex = 0
        Me.rtbTextoInfo.Text = ""
        '
        'rbCerrarDigiFactIn
        '
        Me.rbCerrarDigiFactIn.AutoSize = True
        Me.rbCerrarDigiFactIn.Checked = True
        Me.rbCerrarDigiFactIn.Location = New System.Drawing.Point(22, 289)
        Me.rbCerrarDigiFactIn.Name = "rbCerrarDigiFactIn"
        Me.rbCerrarDigiFactIn.Size = New System.Drawing.Size(130, 18)
        Me.rbCerrarDigiFactIn.TabIndex = 1
        Me.rbCerrarDigiFactIn.TabStop = True
        Me.rbCerrarDigiFactIn.Text = "Cerrar DigiFactIn"
        Me.rbCerrarDigiFactIn.UseVisualStyleBackColor = True
        '
        'rbContinuarConDigiFactIn
        '
        Me.rbContinuarConDigiFactIn.AutoSize = True
        Me.rbContinuarConDigiFactIn.Location = New System.Drawing.Point(22, 313)
        Me.rbContinuarConDigiFactIn.Name = "rbContinuarConDigiFactIn"
        Me.rbContinuarConDigiFactIn.Size = New System.Drawing.Size(186, 18)
        Me.rbContinuarConDigiFactIn.TabIndex = 2
        Me.rbContinuarConDigiFactIn.Text = "Continuar con nueva ruta"
        Me.rbContinuarConDigiFactIn.UseVisualStyleBackColor = True
        '
        'txtNuevaRuta
        '
        Me.txtNuevaRuta.Enabled = False
        Me.txtNuevaRuta.Location = New System.Drawing.Point(72, 337)
        Me.txtNuevaRuta.Name = "txtNuevaRuta"
        Me.txtNuevaRuta.Size = New System.Drawing.Size(373, 22)
        Me.txtNuevaRuta.TabIndex = 3
        '
        'btnSelCarpetaProcesadas
        '
        Me.btnSelCarpetaProcesadas.Enabled = False
        Me.btnSelCarpetaProcesadas.Location = New System.Drawing.Point(451, 337)
        Me.btnSelCarpetaProcesadas.Name = "btnSelCarpetaProcesadas"
        Me.btnSelCarpetaProcesadas.Size = New System.Drawing.Size(32, 20)
        Me.btnSelCarpetaProcesadas.TabIndex = 4
        Me.btnSelCarpetaProcesadas.Text = "..."
        Me.btnSelCarpetaProcesadas.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnAceptar.Image = My.Resources.Resources.aceptar
        Me.btnAceptar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAceptar.Location = New System.Drawing.Point(387, 366)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 27)
        Me.btnAceptar.TabIndex = 7
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'FrmProcesadasNoLocalizadas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(494, 404)
        Me.ControlBox = False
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
        Me.Name = "FrmProcesadasNoLocalizadas"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DigiFactIn Base de Datos No Accesible"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rtbTextoInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents rbCerrarDigiFactIn As System.Windows.Forms.RadioButton
    Friend WithEvents rbContinuarConDigiFactIn As System.Windows.Forms.RadioButton
    Friend WithEvents txtNuevaRuta As System.Windows.Forms.TextBox
    Friend WithEvents btnSelCarpetaProcesadas As Button
    Friend WithEvents btnAceptar As Button
#End Region

End Class
