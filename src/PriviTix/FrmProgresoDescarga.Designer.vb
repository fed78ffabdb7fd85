<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmProgresoDescarga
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmProgresoDescarga))
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lbPorcentaje = New System.Windows.Forms.Label()
        Me.lbEspere = New System.Windows.Forms.Label()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(39, 41)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(300, 23)
        Me.ProgressBar1.TabIndex = 0
        '
        'lbPorcentaje
        '
        Me.lbPorcentaje.AutoSize = True
        Me.lbPorcentaje.Location = New System.Drawing.Point(144, 67)
        Me.lbPorcentaje.Name = "lbPorcentaje"
        Me.lbPorcentaje.Size = New System.Drawing.Size(0, 13)
        Me.lbPorcentaje.TabIndex = 1
        '
        'lbEspere
        '
        Me.lbEspere.AutoSize = True
        Me.lbEspere.Location = New System.Drawing.Point(93, 23)
        Me.lbEspere.Name = "lbEspere"
        Me.lbEspere.Size = New System.Drawing.Size(188, 13)
        Me.lbEspere.TabIndex = 2
        Me.lbEspere.Text = "Espere a que se complete la descarga"
        '
        'btnCancelar
        '
        Me.btnCancelar.Location = New System.Drawing.Point(149, 93)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelar.TabIndex = 3
        Me.btnCancelar.TabStop = False
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'FrmProgresoDescarga
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(382, 139)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.lbEspere)
        Me.Controls.Add(Me.lbPorcentaje)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FrmProgresoDescarga"
        Me.Text = "DigiFactIn - Descargando Actualización"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lbPorcentaje As System.Windows.Forms.Label
    Friend WithEvents lbEspere As System.Windows.Forms.Label
    Friend WithEvents btnCancelar As System.Windows.Forms.Button

End Class
