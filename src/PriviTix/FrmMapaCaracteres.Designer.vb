<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMapaCaracteres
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMapaCaracteres))
        Me.grpSeleccionCaracter = New System.Windows.Forms.GroupBox()
        Me.SuspendLayout()
        '
        'grpSeleccionCaracter
        '
        Me.grpSeleccionCaracter.Location = New System.Drawing.Point(12, 12)
        Me.grpSeleccionCaracter.Name = "grpSeleccionCaracter"
        Me.grpSeleccionCaracter.Size = New System.Drawing.Size(556, 359)
        Me.grpSeleccionCaracter.TabIndex = 0
        Me.grpSeleccionCaracter.TabStop = False
        Me.grpSeleccionCaracter.Text = "Seleccione un caracter"
        '
        'FrmMapaCaracteres
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(580, 383)
        Me.Controls.Add(Me.grpSeleccionCaracter)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmMapaCaracteres"
        Me.Text = "Mapa de Caracteres"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpSeleccionCaracter As System.Windows.Forms.GroupBox
End Class
