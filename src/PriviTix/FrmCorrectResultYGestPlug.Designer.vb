Imports Microsoft.VisualBasic.PowerPacks
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCorrectResultYGestPlug
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                ' URGENTE: Liberar tiene que hacerse a mano. Si no el Listbox de Shapes no libera los Shapes
                DisposeShapeContainer(Me.ShapeContainer1)
            End If
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' URGENTE: Liberar tiene que hacerse a mano. Si no el Listbox de Shapes no libera los Shapes
    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As ShapeContainer)
        If Not AShapeContainer Is Nothing Then
            If Not AShapeContainer.Shapes Is Nothing Then
                Dim shapesList As New List(Of Shape)
                For Each shp As Shape In AShapeContainer.Shapes
                    shapesList.Add(shp)
                Next

                AShapeContainer.Shapes.Clear()
                AShapeContainer.Shapes.Dispose()

                For Each shp As Shape In shapesList
                    shp.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCorrectResultYGestPlug))
        Me.bordeInfo = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.lbInfo = New System.Windows.Forms.Label()
        Me.btnAbrirDoc = New System.Windows.Forms.Button()
        Me.btnGuardaCopia = New System.Windows.Forms.Button()
        Me.gpOpciones = New System.Windows.Forms.GroupBox()
        Me.grpResultadoPlugins = New System.Windows.Forms.GroupBox()
        Me.pnDocEnviados = New System.Windows.Forms.Panel()
        Me.gpOpciones.SuspendLayout()
        Me.grpResultadoPlugins.SuspendLayout()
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
        Me.bordeInfo.Size = New System.Drawing.Size(350, 252)
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeInfo})
        Me.ShapeContainer1.Size = New System.Drawing.Size(364, 295)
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
        Me.btnAceptar.Location = New System.Drawing.Point(264, 261)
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
        Me.gpOpciones.Location = New System.Drawing.Point(12, 158)
        Me.gpOpciones.Name = "gpOpciones"
        Me.gpOpciones.Size = New System.Drawing.Size(340, 90)
        Me.gpOpciones.TabIndex = 12
        Me.gpOpciones.TabStop = False
        Me.gpOpciones.Text = "Opciones para realizar despues del registro"
        '
        'grpResultadoPlugins
        '
        Me.grpResultadoPlugins.BackColor = System.Drawing.Color.Transparent
        Me.grpResultadoPlugins.Controls.Add(Me.pnDocEnviados)
        Me.grpResultadoPlugins.Location = New System.Drawing.Point(12, 66)
        Me.grpResultadoPlugins.Name = "grpResultadoPlugins"
        Me.grpResultadoPlugins.Size = New System.Drawing.Size(340, 86)
        Me.grpResultadoPlugins.TabIndex = 13
        Me.grpResultadoPlugins.TabStop = False
        Me.grpResultadoPlugins.Text = "Resultados en Plugins"
        '
        'pnDocEnviados
        '
        Me.pnDocEnviados.AutoScroll = True
        Me.pnDocEnviados.Location = New System.Drawing.Point(4, 19)
        Me.pnDocEnviados.Name = "pnDocEnviados"
        Me.pnDocEnviados.Size = New System.Drawing.Size(331, 65)
        Me.pnDocEnviados.TabIndex = 0
        '
        'FrmCorrectResultYGestPlug
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.BackgroundImage = My.Resources.Resources.DigiFactInx256primerpanel
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(364, 295)
        Me.ControlBox = False
        Me.Controls.Add(Me.grpResultadoPlugins)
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
        Me.Name = "FrmCorrectResultYGestPlug"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DigiFactIn Registro Efectuado Correctamente"
        Me.gpOpciones.ResumeLayout(False)
        Me.grpResultadoPlugins.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents lbInfo As System.Windows.Forms.Label
    Friend WithEvents btnAbrirDoc As System.Windows.Forms.Button
    Friend WithEvents btnGuardaCopia As System.Windows.Forms.Button
    Friend WithEvents gpOpciones As System.Windows.Forms.GroupBox
    Friend WithEvents grpResultadoPlugins As System.Windows.Forms.GroupBox
    Friend WithEvents pnDocEnviados As System.Windows.Forms.Panel
    Private WithEvents bordeInfo As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
End Class
