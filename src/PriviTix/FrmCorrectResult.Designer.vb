<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class FrmCorrectResult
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
    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer)
        If AShapeContainer IsNot Nothing Then
            If AShapeContainer.Shapes IsNot Nothing Then
                Dim ShapeList As List(Of Microsoft.VisualBasic.PowerPacks.Shape) = New List(Of Microsoft.VisualBasic.PowerPacks.Shape)()

                For Each Shape As Microsoft.VisualBasic.PowerPacks.Shape In AShapeContainer.Shapes
                    ShapeList.Add(Shape)
                Next

                AShapeContainer.Shapes.Clear()
                AShapeContainer.Shapes.Dispose()

                For Each Shape As Microsoft.VisualBasic.PowerPacks.Shape In ShapeList
                    Shape.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCorrectResult))
        Me.bordeInfo = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.lbInfo = New System.Windows.Forms.Label()
        Me.btnAbrirDoc = New System.Windows.Forms.Button()
        Me.btnGuardaCopia = New System.Windows.Forms.Button()
        Me.gpOpciones = New System.Windows.Forms.GroupBox()
        Me.gpOpciones.SuspendLayout()
        Me.SuspendLayout()
        '
        'bordeInfo
        '
        Me.bordeInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bordeInfo.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Me.bordeInfo.BorderStyle = System.Drawing.Drawing2D.DashStyle.DashDot
        Me.bordeInfo.Location = New System.Drawing.Point(6, 4)
        Me.bordeInfo.Name = "bordeInfo"
        Me.bordeInfo.Size = New System.Drawing.Size(350, 156)
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeInfo})
        Me.ShapeContainer1.Size = New System.Drawing.Size(364, 199)
        Me.ShapeContainer1.TabIndex = 0
        Me.ShapeContainer1.TabStop = False
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.BackColor = System.Drawing.Color.Transparent
        Me.btnAceptar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnAceptar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnAceptar.Image = My.Resources.Resources.aceptar
        Me.btnAceptar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAceptar.Location = New System.Drawing.Point(264, 165)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 27)
        Me.btnAceptar.TabIndex = 5
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = False
        '
        'lbInfo
        '
        Me.lbInfo.BackColor = System.Drawing.Color.Transparent
        Me.lbInfo.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbInfo.ForeColor = System.Drawing.Color.Blue
        Me.lbInfo.Location = New System.Drawing.Point(14, 15)
        Me.lbInfo.Name = "lbInfo"
        Me.lbInfo.Size = New System.Drawing.Size(336, 48)
        Me.lbInfo.TabIndex = 6
        Me.lbInfo.Text = "El documento número # " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ha sido registrado con éxito."
        Me.lbInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnAbrirDoc
        '
        Me.btnAbrirDoc.BackColor = System.Drawing.Color.Transparent
        Me.btnAbrirDoc.Location = New System.Drawing.Point(4, 20)
        Me.btnAbrirDoc.Name = "btnAbrirDoc"
        Me.btnAbrirDoc.Size = New System.Drawing.Size(332, 28)
        Me.btnAbrirDoc.TabIndex = 8
        Me.btnAbrirDoc.Text = "Abrir Documento para Corrección o Adición de datos"
        Me.btnAbrirDoc.UseVisualStyleBackColor = False
        '
        'btnGuardaCopia
        '
        Me.btnGuardaCopia.BackColor = System.Drawing.Color.Transparent
        Me.btnGuardaCopia.Location = New System.Drawing.Point(4, 54)
        Me.btnGuardaCopia.Name = "btnGuardaCopia"
        Me.btnGuardaCopia.Size = New System.Drawing.Size(332, 28)
        Me.btnGuardaCopia.TabIndex = 11
        Me.btnGuardaCopia.Text = "Guardar Copia del Documento procesado"
        Me.btnGuardaCopia.UseVisualStyleBackColor = False
        '
        'gpOpciones
        '
        Me.gpOpciones.BackColor = System.Drawing.Color.Transparent
        Me.gpOpciones.Controls.Add(Me.btnGuardaCopia)
        Me.gpOpciones.Controls.Add(Me.btnAbrirDoc)
        Me.gpOpciones.Location = New System.Drawing.Point(12, 68)
        Me.gpOpciones.Name = "gpOpciones"
        Me.gpOpciones.Size = New System.Drawing.Size(340, 90)
        Me.gpOpciones.TabIndex = 12
        Me.gpOpciones.TabStop = False
        Me.gpOpciones.Text = "Opciones para realizar despues del registro"
        '
        'FrmCorrectResult
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.BackgroundImage = My.Resources.Resources.DigiFactInx256primerpanel
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(364, 199)
        Me.ControlBox = False
        Me.Controls.Add(Me.gpOpciones)
        Me.Controls.Add(Me.lbInfo)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmCorrectResult"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DigiFactIn Registro Efectuado Correctamente"
        Me.gpOpciones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents lbInfo As System.Windows.Forms.Label
    Friend WithEvents btnAbrirDoc As System.Windows.Forms.Button
    Friend WithEvents btnGuardaCopia As System.Windows.Forms.Button
    Friend WithEvents gpOpciones As System.Windows.Forms.GroupBox
    Private WithEvents bordeInfo As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
End Class
