<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEdCentrosAdm
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                DisposeShapeContainer(Me.ShapeContainer1)
            End If
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Dispose the ShapeContainer To avoid memory leak As the Shapes must be disposed, 
    'But they're owned by the ShapeContainer, Not the form.
    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As Global.Microsoft.VisualBasic.PowerPacks.ShapeContainer)
        'Variables
        Dim slShapes As List(Of Global.Microsoft.VisualBasic.PowerPacks.Shape)

        'Nothing To dispose
        If AShapeContainer Is Nothing Then
            Exit Sub
        End If

        If AShapeContainer.Shapes IsNot Nothing Then

            'Move the Shapes To a separate collection since Shapes 
            'Is actually controlled by the shape container
            slShapes = New List(Of Global.Microsoft.VisualBasic.PowerPacks.Shape)
            For Each oneShape As Global.Microsoft.VisualBasic.PowerPacks.Shape In AShapeContainer.Shapes
                slShapes.Add(oneShape)
            Next

            'Now clear the container
            AShapeContainer.Shapes.Clear()
            AShapeContainer.Shapes.Dispose()

            'The Shapes must be disposed since they are no longer
            'Used due to the ShapeContainer can own them, but It's not responsible
            'To dispose them
            For Each oneShape As Global.Microsoft.VisualBasic.PowerPacks.Shape In slShapes
                oneShape.Dispose()
            Next

        End If

        'Now you can have the shape container dispose
        AShapeContainer.Dispose()

    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEdCentrosAdm))
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.bordeDatos = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.cmbCentros = New System.Windows.Forms.ComboBox()
        Me.lbTitulo = New System.Windows.Forms.Label()
        Me.lbCodigo = New System.Windows.Forms.Label()
        Me.txtCodigo = New System.Windows.Forms.TextBox()
        Me.txtNombre = New System.Windows.Forms.TextBox()
        Me.lbNombre = New System.Windows.Forms.Label()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.btnEliminar = New System.Windows.Forms.Button()
        Me.btnAnnadir = New System.Windows.Forms.Button()
        Me.PctAyuda = New System.Windows.Forms.PictureBox()
        Me.lstSinonimos = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BtnAdd = New System.Windows.Forms.Button()
        Me.btnQuitar = New System.Windows.Forms.Button()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape2, Me.bordeDatos, Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'bordeDatos
        '
        resources.ApplyResources(Me.bordeDatos, "bordeDatos")
        Me.bordeDatos.Name = "RectangleShape1"
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'cmbCentros
        '
        Me.cmbCentros.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbCentros.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbCentros.FormattingEnabled = True
        resources.ApplyResources(Me.cmbCentros, "cmbCentros")
        Me.cmbCentros.Name = "cmbCentros"
        Me.cmbCentros.Sorted = True
        '
        'lbTitulo
        '
        resources.ApplyResources(Me.lbTitulo, "lbTitulo")
        Me.lbTitulo.BackColor = System.Drawing.Color.Transparent
        Me.lbTitulo.Name = "lbTitulo"
        '
        'lbCodigo
        '
        resources.ApplyResources(Me.lbCodigo, "lbCodigo")
        Me.lbCodigo.Name = "lbCodigo"
        '
        'txtCodigo
        '
        resources.ApplyResources(Me.txtCodigo, "txtCodigo")
        Me.txtCodigo.Name = "txtCodigo"
        '
        'txtNombre
        '
        resources.ApplyResources(Me.txtNombre, "txtNombre")
        Me.txtNombre.Name = "txtNombre"
        '
        'lbNombre
        '
        resources.ApplyResources(Me.lbNombre, "lbNombre")
        Me.lbNombre.Name = "lbNombre"
        '
        'btnGuardar
        '
        Me.btnGuardar.Image = Global.PriviTix.My.Resources.Resources.Icon_084
        resources.ApplyResources(Me.btnGuardar, "btnGuardar")
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.UseVisualStyleBackColor = True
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
        'PctAyuda
        '
        resources.ApplyResources(Me.PctAyuda, "PctAyuda")
        Me.PctAyuda.Image = Global.PriviTix.My.Resources.Resources.Ayuda
        Me.PctAyuda.Name = "PctAyuda"
        Me.PctAyuda.TabStop = False
        '
        'lstSinonimos
        '
        Me.lstSinonimos.FormattingEnabled = True
        resources.ApplyResources(Me.lstSinonimos, "lstSinonimos")
        Me.lstSinonimos.Name = "lstSinonimos"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'BtnAdd
        '
        resources.ApplyResources(Me.BtnAdd, "BtnAdd")
        Me.BtnAdd.Name = "BtnAdd"
        Me.BtnAdd.UseVisualStyleBackColor = True
        '
        'btnQuitar
        '
        resources.ApplyResources(Me.btnQuitar, "btnQuitar")
        Me.btnQuitar.Name = "btnQuitar"
        Me.btnQuitar.UseVisualStyleBackColor = True
        '
        'FrmEdCentrosAdm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.Controls.Add(Me.btnQuitar)
        Me.Controls.Add(Me.BtnAdd)
        Me.Controls.Add(Me.lstSinonimos)
        Me.Controls.Add(Me.PctAyuda)
        Me.Controls.Add(Me.btnEliminar)
        Me.Controls.Add(Me.btnAnnadir)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.txtNombre)
        Me.Controls.Add(Me.lbNombre)
        Me.Controls.Add(Me.txtCodigo)
        Me.Controls.Add(Me.lbCodigo)
        Me.Controls.Add(Me.cmbCentros)
        Me.Controls.Add(Me.lbTitulo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmEdCentrosAdm"
        Me.TopMost = True
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbCentros As System.Windows.Forms.ComboBox
    Friend WithEvents lbTitulo As System.Windows.Forms.Label
    Friend WithEvents lbCodigo As System.Windows.Forms.Label
    Friend WithEvents txtCodigo As System.Windows.Forms.TextBox
    Friend WithEvents txtNombre As System.Windows.Forms.TextBox
    Friend WithEvents lbNombre As System.Windows.Forms.Label
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Friend WithEvents btnAnnadir As System.Windows.Forms.Button
    Friend WithEvents PctAyuda As System.Windows.Forms.PictureBox
    Friend WithEvents lstSinonimos As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BtnAdd As System.Windows.Forms.Button
    Friend WithEvents btnQuitar As System.Windows.Forms.Button
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents bordeDatos As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
End Class
