<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UCGrupoEnviado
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
        Me.grpResultadoPlugins = New System.Windows.Forms.GroupBox()
        Me.pnDocEnviados = New System.Windows.Forms.Panel()
        Me.grpResultadoPlugins.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpResultadoPlugins
        '
        Me.grpResultadoPlugins.BackColor = System.Drawing.Color.Transparent
        Me.grpResultadoPlugins.Controls.Add(Me.pnDocEnviados)
        Me.grpResultadoPlugins.Location = New System.Drawing.Point(0, 0)
        Me.grpResultadoPlugins.Name = "grpResultadoPlugins"
        Me.grpResultadoPlugins.Size = New System.Drawing.Size(340, 86)
        Me.grpResultadoPlugins.TabIndex = 14
        Me.grpResultadoPlugins.TabStop = False
        Me.grpResultadoPlugins.Text = "Resultado"
        '
        'pnDocEnviados
        '
        Me.pnDocEnviados.AutoScroll = True
        Me.pnDocEnviados.Location = New System.Drawing.Point(5, 19)
        Me.pnDocEnviados.Name = "pnDocEnviados"
        Me.pnDocEnviados.Size = New System.Drawing.Size(329, 65)
        Me.pnDocEnviados.TabIndex = 0
        '
        'UCGrupoEnviado
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpResultadoPlugins)
        Me.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "UCGrupoEnviado"
        Me.Size = New System.Drawing.Size(342, 88)
        Me.grpResultadoPlugins.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpResultadoPlugins As System.Windows.Forms.GroupBox
    Friend WithEvents pnDocEnviados As System.Windows.Forms.Panel

End Class
