<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDirPlantillas
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then DisposeShapeContainer(Me.ShapeContainer1)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer)
        If AShapeContainer IsNot Nothing Then
            If AShapeContainer.Shapes IsNot Nothing Then
                Dim Formas As New System.Collections.Generic.List(Of Microsoft.VisualBasic.PowerPacks.Shape)

                For Each Forma As Microsoft.VisualBasic.PowerPacks.Shape In AShapeContainer.Shapes
                    Formas.Add(Forma)
                Next
                AShapeContainer.Shapes.Clear()
                AShapeContainer.Shapes.Dispose()

                For Each Forma As Microsoft.VisualBasic.PowerPacks.Shape In Formas
                    Forma.Dispose()
                Next
            End If
            AShapeContainer.Dispose()
        End If
    End Sub
    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmDirPlantillas))
        Me.lstBPlantillas = New System.Windows.Forms.ListBox()
        Me.lbTitulo = New System.Windows.Forms.Label()
        Me.btnEliminar = New System.Windows.Forms.Button()
        Me.btnAnnadir = New System.Windows.Forms.Button()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.PctAyuda = New System.Windows.Forms.PictureBox()
        Me.bordeDatos = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnElegirRutaAGuardarPlantilla = New System.Windows.Forms.Button()
        Me.txtRutaGuardarPlantillas = New System.Windows.Forms.TextBox()
        Me.MiniAyuda = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lstBPlantillas
        '
        Me.lstBPlantillas.FormattingEnabled = True
        resources.ApplyResources(Me.lstBPlantillas, "lstBPlantillas")
        Me.lstBPlantillas.Name = "lstBPlantillas"
        Me.lstBPlantillas.Sorted = True
        '
        'lbTitulo
        '
        resources.ApplyResources(Me.lbTitulo, "lbTitulo")
        Me.lbTitulo.BackColor = System.Drawing.Color.Transparent
        Me.lbTitulo.Name = "lbTitulo"
        '
        'btnEliminar
        '
        Me.btnEliminar.Image = Global.PriviTix.My.Resources.Resources.prohibitivo
        resources.ApplyResources(Me.btnEliminar, "btnEliminar")
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.UseVisualStyleBackColor = True
        '
        'btnAnnadir
        '
        Me.btnAnnadir.Image = Global.PriviTix.My.Resources.Resources.asterisk_green00
        resources.ApplyResources(Me.btnAnnadir, "btnAnnadir")
        Me.btnAnnadir.Name = "btnAnnadir"
        Me.btnAnnadir.UseVisualStyleBackColor = True
        '
        'btnGuardar
        '
        Me.btnGuardar.Image = Global.PriviTix.My.Resources.Resources.Icon_084
        resources.ApplyResources(Me.btnGuardar, "btnGuardar")
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.UseVisualStyleBackColor = True
        '
        'PctAyuda
        '
        resources.ApplyResources(Me.PctAyuda, "PctAyuda")
        Me.PctAyuda.Image = Global.PriviTix.My.Resources.Resources.Ayuda
        Me.PctAyuda.Name = "PctAyuda"
        Me.PctAyuda.TabStop = False
        '
        'bordeDatos
        '
        resources.ApplyResources(Me.bordeDatos, "bordeDatos")
        Me.bordeDatos.Name = "bordeDatos"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape2, Me.bordeDatos})
        Me.ShapeContainer1.TabStop = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Name = "Label1"
        '
        'btnElegirRutaAGuardarPlantilla
        '
        resources.ApplyResources(Me.btnElegirRutaAGuardarPlantilla, "btnElegirRutaAGuardarPlantilla")
        Me.btnElegirRutaAGuardarPlantilla.Name = "btnElegirRutaAGuardarPlantilla"
        Me.btnElegirRutaAGuardarPlantilla.UseVisualStyleBackColor = True
        '
        'txtRutaGuardarPlantillas
        '
        resources.ApplyResources(Me.txtRutaGuardarPlantillas, "txtRutaGuardarPlantillas")
        Me.txtRutaGuardarPlantillas.Name = "txtRutaGuardarPlantillas"
        Me.txtRutaGuardarPlantillas.ReadOnly = True
        '
        'FrmDirPlantillas
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.Controls.Add(Me.btnElegirRutaAGuardarPlantilla)
        Me.Controls.Add(Me.txtRutaGuardarPlantillas)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PctAyuda)
        Me.Controls.Add(Me.btnEliminar)
        Me.Controls.Add(Me.btnAnnadir)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.lbTitulo)
        Me.Controls.Add(Me.lstBPlantillas)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmDirPlantillas"
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstBPlantillas As System.Windows.Forms.ListBox
    Friend WithEvents lbTitulo As System.Windows.Forms.Label
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnAnnadir As System.Windows.Forms.Button
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Friend WithEvents PctAyuda As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnElegirRutaAGuardarPlantilla As System.Windows.Forms.Button
    Friend WithEvents txtRutaGuardarPlantillas As System.Windows.Forms.TextBox
    Friend WithEvents MiniAyuda As System.Windows.Forms.ToolTip
    Private WithEvents bordeDatos As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
End Class
