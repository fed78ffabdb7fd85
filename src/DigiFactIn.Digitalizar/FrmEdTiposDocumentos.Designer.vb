<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmEdTiposDocumentos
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEdTiposDocumentos))
        Me.lstBTiposDocumentos = New System.Windows.Forms.ListBox()
        Me.lbTitulo = New System.Windows.Forms.Label()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.bordeDatos = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAnnadir = New System.Windows.Forms.Button()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lstBTiposDocumentos
        '
        Me.lstBTiposDocumentos.FormattingEnabled = True
        resources.ApplyResources(Me.lstBTiposDocumentos, "lstBTiposDocumentos")
        Me.lstBTiposDocumentos.Name = "lstBTiposDocumentos"
        Me.lstBTiposDocumentos.Sorted = True
        '
        'lbTitulo
        '
        resources.ApplyResources(Me.lbTitulo, "lbTitulo")
        Me.lbTitulo.BackColor = System.Drawing.Color.Transparent
        Me.lbTitulo.Name = "lbTitulo"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'bordeDatos
        '
        resources.ApplyResources(Me.bordeDatos, "bordeDatos")
        Me.bordeDatos.Name = "bordeDatos"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeDatos, Me.LineShape2})
        Me.ShapeContainer1.TabStop = False
        '
        'btnCancelar
        '
        resources.ApplyResources(Me.btnCancelar, "btnCancelar")
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Image = Global.DigiFactIn.Digitalizar.My.Resources.Resources.cancelar
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnAnnadir
        '
        Me.btnAnnadir.Image = Global.DigiFactIn.Digitalizar.My.Resources.Resources.asterisk_green00
        resources.ApplyResources(Me.btnAnnadir, "btnAnnadir")
        Me.btnAnnadir.Name = "btnAnnadir"
        Me.btnAnnadir.UseVisualStyleBackColor = True
        '
        'btnGuardar
        '
        Me.btnGuardar.Image = Global.DigiFactIn.Digitalizar.My.Resources.Resources.aceptar
        resources.ApplyResources(Me.btnGuardar, "btnGuardar")
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.UseVisualStyleBackColor = True
        '
        'FrmEdTiposDocumentos
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAnnadir)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.lbTitulo)
        Me.Controls.Add(Me.lstBTiposDocumentos)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmEdTiposDocumentos"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstBTiposDocumentos As System.Windows.Forms.ListBox
    Friend WithEvents lbTitulo As System.Windows.Forms.Label
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnAnnadir As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Private WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents bordeDatos As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
End Class
