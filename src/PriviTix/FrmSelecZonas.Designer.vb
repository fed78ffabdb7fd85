<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmSelecZonas
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer)
        If AShapeContainer IsNot Nothing Then
            If AShapeContainer.Shapes IsNot Nothing Then
                Dim SimpleShapes As New List(Of Microsoft.VisualBasic.PowerPacks.Shape)
                For Each Simple As Microsoft.VisualBasic.PowerPacks.Shape In AShapeContainer.Shapes
                    SimpleShapes.Add(Simple)
                Next
                AShapeContainer.Shapes.Clear()
                AShapeContainer.Shapes.Dispose()
                For Each Simple As Microsoft.VisualBasic.PowerPacks.Shape In SimpleShapes
                    Simple.Dispose()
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmSelecZonas))
        Me.lbTitulo = New System.Windows.Forms.Label()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnAddCampo = New System.Windows.Forms.Button()
        Me.pnZonas = New System.Windows.Forms.Panel()
        Me.rctPnZonas = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.PctAyuda = New System.Windows.Forms.PictureBox()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lbTitulo
        '
        resources.ApplyResources(Me.lbTitulo, "lbTitulo")
        Me.lbTitulo.BackColor = System.Drawing.Color.Transparent
        Me.lbTitulo.Name = "lbTitulo"
        '
        'btnCancelar
        '
        resources.ApplyResources(Me.btnCancelar, "btnCancelar")
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Image = My.Resources.Resources.cancelar
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        resources.ApplyResources(Me.btnAceptar, "btnAceptar")
        Me.btnAceptar.Image = My.Resources.Resources.aceptar
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnAddCampo
        '
        resources.ApplyResources(Me.btnAddCampo, "btnAddCampo")
        Me.btnAddCampo.Image = My.Resources.Resources.asterisk_green00
        Me.btnAddCampo.Name = "btnAddCampo"
        Me.btnAddCampo.UseVisualStyleBackColor = True
        '
        'pnZonas
        '
        resources.ApplyResources(Me.pnZonas, "pnZonas")
        Me.pnZonas.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnZonas.Name = "pnZonas"
        '
        'rctPnZonas
        '
        resources.ApplyResources(Me.rctPnZonas, "rctPnZonas")
        Me.rctPnZonas.Name = "rctPnZonas"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.rctPnZonas})
        Me.ShapeContainer1.TabStop = False
        '
        'PctAyuda
        '
        resources.ApplyResources(Me.PctAyuda, "PctAyuda")
        Me.PctAyuda.Image = My.Resources.Resources.Ayuda
        Me.PctAyuda.Name = "PctAyuda"
        Me.PctAyuda.TabStop = False
        '
        'FrmSelecZonas
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ControlBox = False
        Me.Controls.Add(Me.PctAyuda)
        Me.Controls.Add(Me.pnZonas)
        Me.Controls.Add(Me.btnAddCampo)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.lbTitulo)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Name = "FrmSelecZonas"
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lbTitulo As Label
    Friend WithEvents btnCancelar As Button
    Friend WithEvents btnAceptar As Button
    Friend WithEvents btnAddCampo As Button
    Friend WithEvents pnZonas As Panel
    Friend WithEvents PctAyuda As PictureBox
    Private WithEvents rctPnZonas As PowerPacks.RectangleShape
    Private WithEvents ShapeContainer1 As PowerPacks.ShapeContainer
End Class
