<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEdTiposDocumentos
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                DisposeShapeContainer(ShapeContainer1)
            End If
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
#Region "Dispose del contenedor de formas"
    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As PowerPacks.ShapeContainer)
        If AShapeContainer Is Nothing Then Exit Sub
        If AShapeContainer.Shapes IsNot Nothing Then

            Dim shapes As List(Of PowerPacks.Shape) = New List(Of PowerPacks.Shape)

            For Each shape As PowerPacks.Shape In AShapeContainer.Shapes
                shapes.Add(shape)
            Next

            AShapeContainer.Shapes.Clear()
            AShapeContainer.Shapes.Dispose()

            For Each shape As PowerPacks.Shape In shapes
                shape.Dispose()
            Next
        End If
        AShapeContainer.Dispose()

    End Sub
#End Region

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEdTiposDocumentos))
        Me.lstBTiposDocumentos = New System.Windows.Forms.ListBox()
        Me.lbTitulo = New System.Windows.Forms.Label()
        Me.btnAnnadir = New System.Windows.Forms.Button()
        Me.btnCambiar = New System.Windows.Forms.Button()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.PctAyuda = New System.Windows.Forms.PictureBox()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.bordeDatos = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.btnEliminar = New System.Windows.Forms.Button()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'btnAnnadir
        '
        Me.btnAnnadir.Image = My.Resources.Resources.asterisk_green00
        resources.ApplyResources(Me.btnAnnadir, "btnAnnadir")
        Me.btnAnnadir.Name = "btnAnnadir"
        Me.btnAnnadir.UseVisualStyleBackColor = True
        '
        'btnCambiar
        '
        Me.btnCambiar.Image = My.Resources.Resources.asterisk_orange
        resources.ApplyResources(Me.btnCambiar, "btnCambiar")
        Me.btnCambiar.Name = "btnCambiar"
        Me.btnCambiar.UseVisualStyleBackColor = True
        '
        'btnGuardar
        '
        Me.btnGuardar.Image = My.Resources.Resources.Icon_084
        resources.ApplyResources(Me.btnGuardar, "btnGuardar")
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.UseVisualStyleBackColor = True
        '
        'PctAyuda
        '
        resources.ApplyResources(Me.PctAyuda, "PctAyuda")
        Me.PctAyuda.Image = My.Resources.Resources.Ayuda
        Me.PctAyuda.Name = "PctAyuda"
        Me.PctAyuda.TabStop = False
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
        'btnEliminar
        '
        Me.btnEliminar.Image = My.Resources.Resources.prohibitivo
        resources.ApplyResources(Me.btnEliminar, "btnEliminar")
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.UseVisualStyleBackColor = True
        '
        'FrmEdTiposDocumentos
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.Controls.Add(Me.PctAyuda)
        Me.Controls.Add(Me.btnEliminar)
        Me.Controls.Add(Me.btnAnnadir)
        Me.Controls.Add(Me.btnCambiar)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.lbTitulo)
        Me.Controls.Add(Me.lstBTiposDocumentos)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmEdTiposDocumentos"
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstBTiposDocumentos As System.Windows.Forms.ListBox
    Friend WithEvents lbTitulo As System.Windows.Forms.Label
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnCambiar As System.Windows.Forms.Button
    Friend WithEvents btnAnnadir As System.Windows.Forms.Button
    Friend WithEvents PctAyuda As System.Windows.Forms.PictureBox
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Private WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents bordeDatos As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
End Class
