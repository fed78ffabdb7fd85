<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmOpcPlugin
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
    '
    '<summary>
    'Se usa para reducir los procesos liberado de memoria utilizados por los objetos contenidos
    '   en el ShapeContainer
    '</summary>
    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As PowerPacks.ShapeContainer)
        If AShapeContainer IsNot Nothing Then
            If AShapeContainer.Shapes IsNot Nothing Then
                Dim shps As New List(Of Microsoft.VisualBasic.PowerPacks.Shape)
                Dim shp As PowerPacks.Shape
                For Each shp In AShapeContainer.Shapes
                    shps.Add(shp)
                Next
                AShapeContainer.Shapes.Clear()
                AShapeContainer.Shapes.Dispose()
                Dim s As PowerPacks.Shape
                For Each s In shps
                    s.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOpcPlugin))
        Me.bordeInfo = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.lbInfo = New System.Windows.Forms.Label()
        Me.rbAlCerrar = New System.Windows.Forms.RadioButton()
        Me.rbAlRegistrar = New System.Windows.Forms.RadioButton()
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
        Me.bordeInfo.Size = New System.Drawing.Size(371, 119)
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeInfo})
        Me.ShapeContainer1.Size = New System.Drawing.Size(384, 162)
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
        Me.btnAceptar.Location = New System.Drawing.Point(284, 128)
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
        Me.lbInfo.Size = New System.Drawing.Size(360, 22)
        Me.lbInfo.TabIndex = 13
        Me.lbInfo.Text = "Opciones al Registrar Documento"
        Me.lbInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'rbAlCerrar
        '
        Me.rbAlCerrar.BackColor = System.Drawing.Color.Transparent
        Me.rbAlCerrar.Location = New System.Drawing.Point(25, 71)
        Me.rbAlCerrar.Name = "rbAlCerrar"
        Me.rbAlCerrar.Size = New System.Drawing.Size(347, 46)
        Me.rbAlCerrar.TabIndex = 1
        Me.rbAlCerrar.TabStop = True
        Me.rbAlCerrar.Text = "Ejecutar Plugins al registrar la última factura de un lote"
        Me.rbAlCerrar.UseVisualStyleBackColor = False
        '
        'rbAlRegistrar
        '
        Me.rbAlRegistrar.AutoSize = True
        Me.rbAlRegistrar.BackColor = System.Drawing.Color.Transparent
        Me.rbAlRegistrar.Location = New System.Drawing.Point(25, 43)
        Me.rbAlRegistrar.Name = "rbAlRegistrar"
        Me.rbAlRegistrar.Size = New System.Drawing.Size(261, 17)
        Me.rbAlRegistrar.TabIndex = 0
        Me.rbAlRegistrar.TabStop = True
        Me.rbAlRegistrar.Text = "Ejecutar Plugins al Registrar Documentos"
        Me.rbAlRegistrar.UseVisualStyleBackColor = False
        '
        'FrmOpcPlugin
        '
        Me.AcceptButton = Me.btnAceptar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.BackgroundImage = My.Resources.Resources.DigiFactInx256primerpanel
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(384, 162)
        Me.ControlBox = False
        Me.Controls.Add(Me.rbAlCerrar)
        Me.Controls.Add(Me.rbAlRegistrar)
        Me.Controls.Add(Me.lbInfo)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmOpcPlugin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DigiFactIn Opciones en Plugins"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents lbInfo As System.Windows.Forms.Label
    Friend WithEvents rbAlCerrar As System.Windows.Forms.RadioButton
    Friend WithEvents rbAlRegistrar As System.Windows.Forms.RadioButton
    Private WithEvents bordeInfo As PowerPacks.RectangleShape
    Private WithEvents ShapeContainer1 As PowerPacks.ShapeContainer
End Class
