Partial Class CPanelDatos
    Inherits System.Windows.Forms.UserControl

    'Desechar reemplazos del formulario del control para limpiar la lista de componentes.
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

    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer)

        If AShapeContainer Is Nothing Then Exit Sub

        If AShapeContainer.Shapes IsNot Nothing Then
            Dim VShapes As New List(Of Microsoft.VisualBasic.PowerPacks.Shape)
            For Each VShape As Microsoft.VisualBasic.PowerPacks.Shape In AShapeContainer.Shapes
                VShapes.Add(VShape)
            Next

            AShapeContainer.Shapes.Clear()
            AShapeContainer.Shapes.Dispose()

            For Each VShape As Microsoft.VisualBasic.PowerPacks.Shape In VShapes
                VShape.Dispose()
            Next
        End If

        AShapeContainer.Dispose()

    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnAnnadirCampo = New System.Windows.Forms.Button()
        Me.btnOpcionesPlantilla = New System.Windows.Forms.Button()
        Me.btnMasAmpliacion = New System.Windows.Forms.Button()
        Me.cnMenuGuardarPla = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmnGuardarPla = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnGuardarComoPla = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnGuardarEnArchivo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnNumeroDecimales = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnOCRFino = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnOCRMatricial = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmnSinOCR = New System.Windows.Forms.ToolStripMenuItem()
        Me.lbZonasManuales = New System.Windows.Forms.Label()
        Me.lbZonasOCR = New System.Windows.Forms.Label()
        Me.lbZonasAutomatica = New System.Windows.Forms.Label()
        Me.lnZonasManuales = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.lnZonasCalculadas = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.lnZonasOCR = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.cnMenuGuardarPla.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnAnnadirCampo
        '
        Me.btnAnnadirCampo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAnnadirCampo.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAnnadirCampo.Location = New System.Drawing.Point(149, 3)
        Me.btnAnnadirCampo.Name = "btnAnnadirCampo"
        Me.btnAnnadirCampo.Size = New System.Drawing.Size(119, 22)
        Me.btnAnnadirCampo.TabIndex = 1
        Me.btnAnnadirCampo.Text = "Añadir Campo"
        Me.btnAnnadirCampo.UseVisualStyleBackColor = True
        '
        'btnOpcionesPlantilla
        '
        Me.btnOpcionesPlantilla.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnOpcionesPlantilla.Location = New System.Drawing.Point(11, 3)
        Me.btnOpcionesPlantilla.Name = "btnOpcionesPlantilla"
        Me.btnOpcionesPlantilla.Size = New System.Drawing.Size(119, 22)
        Me.btnOpcionesPlantilla.TabIndex = 2
        Me.btnOpcionesPlantilla.Text = "Opc. Plantilla"
        Me.btnOpcionesPlantilla.UseVisualStyleBackColor = True
        '
        'btnMasAmpliacion
        '
        Me.btnMasAmpliacion.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnMasAmpliacion.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMasAmpliacion.Location = New System.Drawing.Point(3, 3)
        Me.btnMasAmpliacion.Name = "btnMasAmpliacion"
        Me.btnMasAmpliacion.Size = New System.Drawing.Size(39, 22)
        Me.btnMasAmpliacion.TabIndex = 3
        Me.btnMasAmpliacion.Text = "[+]"
        Me.btnMasAmpliacion.UseVisualStyleBackColor = False
        Me.btnMasAmpliacion.Visible = False
        '
        'cnMenuGuardarPla
        '
        Me.cnMenuGuardarPla.DropShadowEnabled = False
        Me.cnMenuGuardarPla.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.cnMenuGuardarPla.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmnGuardarPla, Me.tsmnGuardarComoPla, Me.tsmnGuardarEnArchivo, Me.tsmnNumeroDecimales, Me.tsmnOCRFino, Me.tsmnOCRMatricial, Me.tsmnSinOCR})
        Me.cnMenuGuardarPla.Name = "cnMenuGuardarPla"
        Me.cnMenuGuardarPla.ShowCheckMargin = True
        Me.cnMenuGuardarPla.ShowImageMargin = False
        Me.cnMenuGuardarPla.Size = New System.Drawing.Size(207, 180)
        '
        'tsmnGuardarPla
        '
        Me.tsmnGuardarPla.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.tsmnGuardarPla.Name = "tsmnGuardarPla"
        Me.tsmnGuardarPla.Size = New System.Drawing.Size(206, 22)
        Me.tsmnGuardarPla.Text = "Guardar"
        '
        'tsmnGuardarComoPla
        '
        Me.tsmnGuardarComoPla.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.tsmnGuardarComoPla.Name = "tsmnGuardarComoPla"
        Me.tsmnGuardarComoPla.Size = New System.Drawing.Size(206, 22)
        Me.tsmnGuardarComoPla.Text = "Guardar Como..."
        '
        'tsmnGuardarEnArchivo
        '
        Me.tsmnGuardarEnArchivo.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.tsmnGuardarEnArchivo.Name = "tsmnGuardarEnArchivo"
        Me.tsmnGuardarEnArchivo.Size = New System.Drawing.Size(206, 22)
        Me.tsmnGuardarEnArchivo.Text = "Guardar en Archivo"
        '
        'tsmnNumeroDecimales
        '
        Me.tsmnNumeroDecimales.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.tsmnNumeroDecimales.Name = "tsmnNumeroDecimales"
        Me.tsmnNumeroDecimales.Size = New System.Drawing.Size(206, 22)
        Me.tsmnNumeroDecimales.Text = "Numero Decimales"
        Me.tsmnNumeroDecimales.Visible = False
        '
        'tsmnOCRFino
        '
        Me.tsmnOCRFino.CheckOnClick = True
        Me.tsmnOCRFino.Name = "tsmnOCRFino"
        Me.tsmnOCRFino.Size = New System.Drawing.Size(206, 22)
        Me.tsmnOCRFino.Text = "OCR Minucioso"
        '
        'tsmnOCRMatricial
        '
        Me.tsmnOCRMatricial.CheckOnClick = True
        Me.tsmnOCRMatricial.Name = "tsmnOCRMatricial"
        Me.tsmnOCRMatricial.Size = New System.Drawing.Size(206, 22)
        Me.tsmnOCRMatricial.Text = "OCR Matricial"
        '
        'tsmnSinOCR
        '
        Me.tsmnSinOCR.CheckOnClick = True
        Me.tsmnSinOCR.Name = "tsmnSinOCR"
        Me.tsmnSinOCR.Size = New System.Drawing.Size(206, 22)
        Me.tsmnSinOCR.Text = "Sin OCR"
        '
        'lbZonasManuales
        '
        Me.lbZonasManuales.AutoSize = True
        Me.lbZonasManuales.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbZonasManuales.ForeColor = System.Drawing.Color.DarkRed
        Me.lbZonasManuales.Location = New System.Drawing.Point(17, -50)
        Me.lbZonasManuales.Name = "lbZonasManuales"
        Me.lbZonasManuales.Size = New System.Drawing.Size(217, 14)
        Me.lbZonasManuales.TabIndex = 4
        Me.lbZonasManuales.Text = "Campos de Introducción Manual"
        Me.lbZonasManuales.Visible = False
        '
        'lbZonasOCR
        '
        Me.lbZonasOCR.AutoSize = True
        Me.lbZonasOCR.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbZonasOCR.ForeColor = System.Drawing.Color.DarkRed
        Me.lbZonasOCR.Location = New System.Drawing.Point(17, -50)
        Me.lbZonasOCR.Name = "lbZonasOCR"
        Me.lbZonasOCR.Size = New System.Drawing.Size(231, 14)
        Me.lbZonasOCR.TabIndex = 5
        Me.lbZonasOCR.Text = "Campos de lectura por Zonas OCR"
        Me.lbZonasOCR.Visible = False
        '
        'lbZonasAutomatica
        '
        Me.lbZonasAutomatica.AutoSize = True
        Me.lbZonasAutomatica.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbZonasAutomatica.ForeColor = System.Drawing.Color.DarkRed
        Me.lbZonasAutomatica.Location = New System.Drawing.Point(17, -50)
        Me.lbZonasAutomatica.Name = "lbZonasAutomatica"
        Me.lbZonasAutomatica.Size = New System.Drawing.Size(253, 14)
        Me.lbZonasAutomatica.TabIndex = 6
        Me.lbZonasAutomatica.Text = "Campos Calculados Automáticamente"
        Me.lbZonasAutomatica.Visible = False
        '
        'lnZonasManuales
        '
        Me.lnZonasManuales.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnZonasManuales.BorderColor = System.Drawing.Color.Black
        Me.lnZonasManuales.Name = "LineShape1"
        Me.lnZonasManuales.X1 = 6
        Me.lnZonasManuales.X2 = 260
        Me.lnZonasManuales.Y1 = -50
        Me.lnZonasManuales.Y2 = -50
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.lnZonasCalculadas, Me.lnZonasOCR, Me.lnZonasManuales})
        Me.ShapeContainer1.Size = New System.Drawing.Size(273, 544)
        Me.ShapeContainer1.TabIndex = 7
        Me.ShapeContainer1.TabStop = False
        '
        'lnZonasCalculadas
        '
        Me.lnZonasCalculadas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnZonasCalculadas.BorderColor = System.Drawing.Color.Black
        Me.lnZonasCalculadas.Name = "LineShape1"
        Me.lnZonasCalculadas.X1 = 6
        Me.lnZonasCalculadas.X2 = 260
        Me.lnZonasCalculadas.Y1 = -50
        Me.lnZonasCalculadas.Y2 = -50
        '
        'lnZonasOCR
        '
        Me.lnZonasOCR.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnZonasOCR.BorderColor = System.Drawing.Color.Black
        Me.lnZonasOCR.Name = "LineShape1"
        Me.lnZonasOCR.X1 = 6
        Me.lnZonasOCR.X2 = 260
        Me.lnZonasOCR.Y1 = -50
        Me.lnZonasOCR.Y2 = -50
        '
        'CPanelDatos
        '
        Me.AutoScroll = True
        Me.AutoSize = True
        Me.Controls.Add(Me.lbZonasAutomatica)
        Me.Controls.Add(Me.lbZonasOCR)
        Me.Controls.Add(Me.lbZonasManuales)
        Me.Controls.Add(Me.btnAnnadirCampo)
        Me.Controls.Add(Me.btnOpcionesPlantilla)
        Me.Controls.Add(Me.btnMasAmpliacion)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CPanelDatos"
        Me.Size = New System.Drawing.Size(273, 544)
        Me.cnMenuGuardarPla.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnMasAmpliacion As System.Windows.Forms.Button
    Friend WithEvents btnOpcionesPlantilla As System.Windows.Forms.Button
    Friend WithEvents cnMenuGuardarPla As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmnGuardarPla As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnGuardarComoPla As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnGuardarEnArchivo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnNumeroDecimales As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmnOCRFino As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnOCRMatricial As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnAnnadirCampo As System.Windows.Forms.Button
    Friend WithEvents lbZonasManuales As System.Windows.Forms.Label
    Friend WithEvents lbZonasOCR As System.Windows.Forms.Label
    Friend WithEvents lbZonasAutomatica As System.Windows.Forms.Label
    Friend WithEvents lnZonasManuales As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents lnZonasCalculadas As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents lnZonasOCR As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents tsmnSinOCR As System.Windows.Forms.ToolStripMenuItem
End Class
