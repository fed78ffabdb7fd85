<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmOpcEnviaraPlug
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try

            If disposing Then
                Me.DisposeShapeContainer(Me.ShapeContainer1)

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
                Dim ShapeList As New List(Of Microsoft.VisualBasic.PowerPacks.Shape)
                For Each shape As Microsoft.VisualBasic.PowerPacks.Shape In AShapeContainer.Shapes
                    ShapeList.Add(shape)
                Next
                AShapeContainer.Shapes.Clear()
                AShapeContainer.Shapes.Dispose()

                For Each shape As Microsoft.VisualBasic.PowerPacks.Shape In ShapeList
                    shape.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOpcEnviaraPlug))
        Me.bordeInfo = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.lbInfo = New System.Windows.Forms.Label()
        Me.rbEnviarNoEnviados = New System.Windows.Forms.RadioButton()
        Me.rbEnviarTodos = New System.Windows.Forms.RadioButton()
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
        Me.bordeInfo.Size = New System.Drawing.Size(350, 119)
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeInfo})
        Me.ShapeContainer1.Size = New System.Drawing.Size(364, 162)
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
        Me.btnAceptar.Location = New System.Drawing.Point(264, 128)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 27)
        Me.btnAceptar.TabIndex = 2
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = False
        '
        'lbInfo
        '
        Me.lbInfo.BackColor = System.Drawing.Color.Transparent
        Me.lbInfo.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbInfo.ForeColor = System.Drawing.Color.Blue
        Me.lbInfo.Location = New System.Drawing.Point(12, 14)
        Me.lbInfo.Name = "lbInfo"
        Me.lbInfo.Size = New System.Drawing.Size(336, 22)
        Me.lbInfo.TabIndex = 13
        Me.lbInfo.Text = "Opciones para enviar documentos"
        Me.lbInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'rbEnviarNoEnviados
        '
        Me.rbEnviarNoEnviados.BackColor = System.Drawing.Color.Transparent
        Me.rbEnviarNoEnviados.Checked = True
        Me.rbEnviarNoEnviados.Location = New System.Drawing.Point(25, 66)
        Me.rbEnviarNoEnviados.Name = "rbEnviarNoEnviados"
        Me.rbEnviarNoEnviados.Size = New System.Drawing.Size(315, 46)
        Me.rbEnviarNoEnviados.TabIndex = 1
        Me.rbEnviarNoEnviados.TabStop = True
        Me.rbEnviarNoEnviados.Text = "Enviar sólo los documentos que no hayan sido  enviados antes, o que no se hayan p" & _
            "odido enviar."
        Me.rbEnviarNoEnviados.UseVisualStyleBackColor = False
        '
        'rbEnviarTodos
        '
        Me.rbEnviarTodos.AutoSize = True
        Me.rbEnviarTodos.BackColor = System.Drawing.Color.Transparent
        Me.rbEnviarTodos.Location = New System.Drawing.Point(25, 43)
        Me.rbEnviarTodos.Name = "rbEnviarTodos"
        Me.rbEnviarTodos.Size = New System.Drawing.Size(191, 17)
        Me.rbEnviarTodos.TabIndex = 0
        Me.rbEnviarTodos.Text = "Enviar Todos los documentos"
        Me.rbEnviarTodos.UseVisualStyleBackColor = False
        '
        'FrmOpcEnviaraPlug
        '
        Me.AcceptButton = Me.btnAceptar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.BackgroundImage = My.Resources.Resources.DigiFactInx256primerpanel
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(364, 162)
        Me.Controls.Add(Me.rbEnviarNoEnviados)
        Me.Controls.Add(Me.rbEnviarTodos)
        Me.Controls.Add(Me.lbInfo)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmOpcEnviaraPlug"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DigiFactIn Enviar Resultados a Plugins"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents lbInfo As System.Windows.Forms.Label
    Friend WithEvents rbEnviarNoEnviados As System.Windows.Forms.RadioButton
    Friend WithEvents rbEnviarTodos As System.Windows.Forms.RadioButton
    Private WithEvents bordeInfo As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
End Class
