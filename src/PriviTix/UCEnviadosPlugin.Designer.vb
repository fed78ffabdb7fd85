<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UCEnviadosPlugin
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
        Me.components = New System.ComponentModel.Container
        Me.pctExito = New System.Windows.Forms.PictureBox
        Me.lbPlugin = New System.Windows.Forms.Label
        Me.btnVolverEnviar = New System.Windows.Forms.Button
        Me.ttAyuda = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.pctExito, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pctExito
        '
        Me.pctExito.BackgroundImage = My.Resources.Resources.semafororojo
        Me.pctExito.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.pctExito.Location = New System.Drawing.Point(0, 0)
        Me.pctExito.Margin = New System.Windows.Forms.Padding(0)
        Me.pctExito.Name = "pctExito"
        Me.pctExito.Size = New System.Drawing.Size(23, 20)
        Me.pctExito.TabIndex = 0
        Me.pctExito.TabStop = False
        '
        'lbPlugin
        '
        Me.lbPlugin.Location = New System.Drawing.Point(29, 2)
        Me.lbPlugin.Margin = New System.Windows.Forms.Padding(0)
        Me.lbPlugin.Name = "lbPlugin"
        Me.lbPlugin.Size = New System.Drawing.Size(250, 18)
        Me.lbPlugin.TabIndex = 1
        '
        'btnVolverEnviar
        '
        Me.btnVolverEnviar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnVolverEnviar.Image = My.Resources.Resources.envdoc
        Me.btnVolverEnviar.Location = New System.Drawing.Point(279, 0)
        Me.btnVolverEnviar.Margin = New System.Windows.Forms.Padding(0)
        Me.btnVolverEnviar.Name = "btnVolverEnviar"
        Me.btnVolverEnviar.Size = New System.Drawing.Size(20, 20)
        Me.btnVolverEnviar.TabIndex = 2
        Me.ttAyuda.SetToolTip(Me.btnVolverEnviar, "Volver a enviar Documento")
        Me.btnVolverEnviar.UseVisualStyleBackColor = True
        '
        'UCEnviadosPlugin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.btnVolverEnviar)
        Me.Controls.Add(Me.lbPlugin)
        Me.Controls.Add(Me.pctExito)
        Me.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "UCEnviadosPlugin"
        Me.Size = New System.Drawing.Size(300, 20)
        CType(Me.pctExito, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pctExito As System.Windows.Forms.PictureBox
    Friend WithEvents lbPlugin As System.Windows.Forms.Label
    Friend WithEvents btnVolverEnviar As System.Windows.Forms.Button
    Friend WithEvents ttAyuda As System.Windows.Forms.ToolTip
End Class
