<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCertificado
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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
        If AShapeContainer IsNot Nothing AndAlso AShapeContainer.Shapes IsNot Nothing Then
            Dim lShapes As List(Of Microsoft.VisualBasic.PowerPacks.Shape) = New List(Of Microsoft.VisualBasic.PowerPacks.Shape)
            For Each associatedShape As Microsoft.VisualBasic.PowerPacks.Shape In AShapeContainer.Shapes
                lShapes.Add(associatedShape)
            Next
            AShapeContainer.Shapes.Clear()
            AShapeContainer.Shapes.Dispose()
            For Each associatedShape As Microsoft.VisualBasic.PowerPacks.Shape In lShapes
                associatedShape.Dispose()
            Next
        End If
        If AShapeContainer IsNot Nothing Then AShapeContainer.Dispose()
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCertificado))
        Me.lbTitulo = New System.Windows.Forms.Label()
        Me.rtBInfo = New System.Windows.Forms.RichTextBox()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.RectangleShape1 = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.btnSelecCert = New System.Windows.Forms.Button()
        Me.txtCertificado = New System.Windows.Forms.TextBox()
        Me.lnlbManual = New System.Windows.Forms.LinkLabel()
        Me.lbDispone = New System.Windows.Forms.Label()
        Me.btnBuscarCertificado = New System.Windows.Forms.Button()
        Me.btSelectCert2 = New System.Windows.Forms.Button()
        Me.lbRazon = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lbTitulo
        '
        Me.lbTitulo.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbTitulo.Location = New System.Drawing.Point(179, 41)
        Me.lbTitulo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbTitulo.Name = "lbTitulo"
        Me.lbTitulo.Size = New System.Drawing.Size(352, 37)
        Me.lbTitulo.TabIndex = 0
        Me.lbTitulo.Text = "Debe seleccionar un Certificado Digital para poder continuar digitalizando Docume" & _
    "ntos Certificados."
        '
        'rtBInfo
        '
        Me.rtBInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rtBInfo.BackColor = System.Drawing.SystemColors.Info
        Me.rtBInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtBInfo.Location = New System.Drawing.Point(12, 12)
        Me.rtBInfo.Name = "rtBInfo"
        Me.rtBInfo.ReadOnly = True
        Me.rtBInfo.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtBInfo.ShowSelectionMargin = True
        Me.rtBInfo.Size = New System.Drawing.Size(158, 297)
        Me.rtBInfo.TabIndex = 20
        Me.rtBInfo.Text = ""
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnCancelar.Image = My.Resources.Resources.cancelar
        Me.btnCancelar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancelar.Location = New System.Drawing.Point(443, 284)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(82, 27)
        Me.btnCancelar.TabIndex = 21
        Me.btnCancelar.Text = "&Cancelar"
        Me.btnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnAceptar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnAceptar.Image = My.Resources.Resources.aceptar
        Me.btnAceptar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAceptar.Location = New System.Drawing.Point(355, 284)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(82, 27)
        Me.btnAceptar.TabIndex = 22
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'RectangleShape1
        '
        Me.RectangleShape1.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Me.RectangleShape1.BorderStyle = System.Drawing.Drawing2D.DashStyle.DashDot
        Me.RectangleShape1.Location = New System.Drawing.Point(9, 10)
        Me.RectangleShape1.Name = "RectangleShape1"
        Me.RectangleShape1.Size = New System.Drawing.Size(163, 299)
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.RectangleShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(535, 321)
        Me.ShapeContainer1.TabIndex = 23
        Me.ShapeContainer1.TabStop = False
        '
        'btnSelecCert
        '
        Me.btnSelecCert.Location = New System.Drawing.Point(182, 178)
        Me.btnSelecCert.Name = "btnSelecCert"
        Me.btnSelecCert.Size = New System.Drawing.Size(312, 23)
        Me.btnSelecCert.TabIndex = 102
        Me.btnSelecCert.Text = "Exportar un certificado del Almacén"
        Me.btnSelecCert.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSelecCert.UseVisualStyleBackColor = True
        '
        'txtCertificado
        '
        Me.txtCertificado.Location = New System.Drawing.Point(182, 92)
        Me.txtCertificado.Name = "txtCertificado"
        Me.txtCertificado.ReadOnly = True
        Me.txtCertificado.Size = New System.Drawing.Size(312, 22)
        Me.txtCertificado.TabIndex = 101
        '
        'lnlbManual
        '
        Me.lnlbManual.Location = New System.Drawing.Point(179, 245)
        Me.lnlbManual.Name = "lnlbManual"
        Me.lnlbManual.Size = New System.Drawing.Size(340, 36)
        Me.lnlbManual.TabIndex = 104
        Me.lnlbManual.TabStop = True
        Me.lnlbManual.Text = "Manual para solicitar un certificado empresarial a la Fábrica Nacional de Moneda " & _
    "y Timbre"
        '
        'lbDispone
        '
        Me.lbDispone.Location = New System.Drawing.Point(179, 214)
        Me.lbDispone.Name = "lbDispone"
        Me.lbDispone.Size = New System.Drawing.Size(340, 31)
        Me.lbDispone.TabIndex = 105
        Me.lbDispone.Text = "Si no dispone de ningún certificado puede solicitar uno a la FNMT"
        '
        'btnBuscarCertificado
        '
        Me.btnBuscarCertificado.Image = My.Resources.Resources.Carpeta
        Me.btnBuscarCertificado.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBuscarCertificado.Location = New System.Drawing.Point(182, 120)
        Me.btnBuscarCertificado.Name = "btnBuscarCertificado"
        Me.btnBuscarCertificado.Size = New System.Drawing.Size(312, 23)
        Me.btnBuscarCertificado.TabIndex = 103
        Me.btnBuscarCertificado.Text = "Seleccionar Certificado desde Archivo"
        Me.btnBuscarCertificado.UseVisualStyleBackColor = True
        '
        'btSelectCert2
        '
        Me.btSelectCert2.Location = New System.Drawing.Point(182, 149)
        Me.btSelectCert2.Name = "btSelectCert2"
        Me.btSelectCert2.Size = New System.Drawing.Size(312, 23)
        Me.btSelectCert2.TabIndex = 106
        Me.btSelectCert2.Text = "Seleccionar un certificado del Almacén"
        Me.btSelectCert2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btSelectCert2.UseVisualStyleBackColor = True
        '
        'lbRazon
        '
        Me.lbRazon.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbRazon.Location = New System.Drawing.Point(179, 10)
        Me.lbRazon.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbRazon.Name = "lbRazon"
        Me.lbRazon.Size = New System.Drawing.Size(354, 31)
        Me.lbRazon.TabIndex = 107
        Me.lbRazon.Text = "No se ha seleccionado ningún Certificado Digital." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'FrmCertificado
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(535, 321)
        Me.Controls.Add(Me.lbRazon)
        Me.Controls.Add(Me.btSelectCert2)
        Me.Controls.Add(Me.lbDispone)
        Me.Controls.Add(Me.lnlbManual)
        Me.Controls.Add(Me.btnSelecCert)
        Me.Controls.Add(Me.btnBuscarCertificado)
        Me.Controls.Add(Me.txtCertificado)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.rtBInfo)
        Me.Controls.Add(Me.lbTitulo)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "FrmCertificado"
        Me.Text = "DigiFactIn Certificado Digital"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lbTitulo As System.Windows.Forms.Label
    Friend WithEvents rtBInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnSelecCert As System.Windows.Forms.Button
    Friend WithEvents txtCertificado As System.Windows.Forms.TextBox
    Friend WithEvents lnlbManual As System.Windows.Forms.LinkLabel
    Friend WithEvents lbDispone As System.Windows.Forms.Label
    Friend WithEvents btnBuscarCertificado As System.Windows.Forms.Button
    Friend WithEvents btSelectCert2 As System.Windows.Forms.Button
    Friend WithEvents lbRazon As System.Windows.Forms.Label
    Private WithEvents RectangleShape1 As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
End Class
