<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UCResultado
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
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
        Me.txtPlugin = New System.Windows.Forms.TextBox()
        Me.txtResumenResultado = New System.Windows.Forms.TextBox()
        Me.txtResultado = New System.Windows.Forms.TextBox()
        Me.btnGuardarResultado = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtPlugin
        '
        Me.txtPlugin.Location = New System.Drawing.Point(0, 0)
        Me.txtPlugin.Margin = New System.Windows.Forms.Padding(0)
        Me.txtPlugin.Name = "txtPlugin"
        Me.txtPlugin.Size = New System.Drawing.Size(148, 20)
        Me.txtPlugin.TabIndex = 0
        '
        'txtResumenResultado
        '
        Me.txtResumenResultado.Location = New System.Drawing.Point(148, 0)
        Me.txtResumenResultado.Margin = New System.Windows.Forms.Padding(0)
        Me.txtResumenResultado.Name = "txtResumenResultado"
        Me.txtResumenResultado.Size = New System.Drawing.Size(156, 20)
        Me.txtResumenResultado.TabIndex = 1
        '
        'txtResultado
        '
        Me.txtResultado.Location = New System.Drawing.Point(304, 0)
        Me.txtResultado.Margin = New System.Windows.Forms.Padding(0)
        Me.txtResultado.Name = "txtResultado"
        Me.txtResultado.Size = New System.Drawing.Size(395, 20)
        Me.txtResultado.TabIndex = 2
        '
        'btnGuardarResultado
        '
        Me.btnGuardarResultado.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnGuardarResultado.Location = New System.Drawing.Point(671, 0)
        Me.btnGuardarResultado.Margin = New System.Windows.Forms.Padding(0)
        Me.btnGuardarResultado.Name = "btnGuardarResultado"
        Me.btnGuardarResultado.Size = New System.Drawing.Size(28, 20)
        Me.btnGuardarResultado.TabIndex = 3
        Me.btnGuardarResultado.Text = "..."
        Me.btnGuardarResultado.UseVisualStyleBackColor = True
        Me.btnGuardarResultado.Visible = False
        '
        'UCResultado
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtResultado)
        Me.Controls.Add(Me.btnGuardarResultado)
        Me.Controls.Add(Me.txtResumenResultado)
        Me.Controls.Add(Me.txtPlugin)
        Me.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "UCResultado"
        Me.Size = New System.Drawing.Size(700, 20)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtPlugin As System.Windows.Forms.TextBox
    Friend WithEvents txtResumenResultado As System.Windows.Forms.TextBox
    Friend WithEvents txtResultado As System.Windows.Forms.TextBox
    Friend WithEvents btnGuardarResultado As System.Windows.Forms.Button

End Class
