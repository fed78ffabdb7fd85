<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OpcionesFirmaVisibleForm
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OpcionesFirmaVisibleForm))
        Me.chkOcultarInformacionValidezEnFirmaVisible = New System.Windows.Forms.CheckBox()
        Me.chkIncluirInformacionVisibleFirmaTodasPaginas = New System.Windows.Forms.CheckBox()
        Me.gbPaginaFirma = New System.Windows.Forms.GroupBox()
        Me.nudNumPaginaFijo = New System.Windows.Forms.NumericUpDown()
        Me.rbPrimeraPagina = New System.Windows.Forms.RadioButton()
        Me.rbNumPaginaFijo = New System.Windows.Forms.RadioButton()
        Me.rbUltimaPagina = New System.Windows.Forms.RadioButton()
        Me.chkTextoPersonalizadoEnFirmaVisible = New System.Windows.Forms.CheckBox()
        Me.gbPosicionTamannoFirma = New System.Windows.Forms.GroupBox()
        Me.nudAlto = New System.Windows.Forms.NumericUpDown()
        Me.nudAncho = New System.Windows.Forms.NumericUpDown()
        Me.nudCoordVertical = New System.Windows.Forms.NumericUpDown()
        Me.lbAlto = New System.Windows.Forms.Label()
        Me.lbAncho = New System.Windows.Forms.Label()
        Me.lbDimensiones = New System.Windows.Forms.Label()
        Me.lbCoordVertical = New System.Windows.Forms.Label()
        Me.lbCoordHorizontal = New System.Windows.Forms.Label()
        Me.lbCoordenadas = New System.Windows.Forms.Label()
        Me.nudCoordHorizontal = New System.Windows.Forms.NumericUpDown()
        Me.rbPosicionRectanguloPorDefecto = New System.Windows.Forms.RadioButton()
        Me.rbPosicionRectanguloPersonalizada = New System.Windows.Forms.RadioButton()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.cancelarButton = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.seleccionarImagenFirmaButton = New System.Windows.Forms.Button()
        Me.imagenFirmaTextBox = New System.Windows.Forms.TextBox()
        Me.textoPersonalizadoTextBox = New System.Windows.Forms.TextBox()
        Me.gbPaginaFirma.SuspendLayout()
        CType(Me.nudNumPaginaFijo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbPosicionTamannoFirma.SuspendLayout()
        CType(Me.nudAlto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAncho, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCoordVertical, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCoordHorizontal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkOcultarInformacionValidezEnFirmaVisible
        '
        Me.chkOcultarInformacionValidezEnFirmaVisible.AutoSize = True
        Me.chkOcultarInformacionValidezEnFirmaVisible.Location = New System.Drawing.Point(12, 12)
        Me.chkOcultarInformacionValidezEnFirmaVisible.Name = "chkOcultarInformacionValidezEnFirmaVisible"
        Me.chkOcultarInformacionValidezEnFirmaVisible.Size = New System.Drawing.Size(246, 17)
        Me.chkOcultarInformacionValidezEnFirmaVisible.TabIndex = 24
        Me.chkOcultarInformacionValidezEnFirmaVisible.Text = "&Ocultar Información de Validez en Firma Visible"
        Me.chkOcultarInformacionValidezEnFirmaVisible.UseVisualStyleBackColor = True
        '
        'chkIncluirInformacionVisibleFirmaTodasPaginas
        '
        Me.chkIncluirInformacionVisibleFirmaTodasPaginas.AutoSize = True
        Me.chkIncluirInformacionVisibleFirmaTodasPaginas.Location = New System.Drawing.Point(12, 194)
        Me.chkIncluirInformacionVisibleFirmaTodasPaginas.Name = "chkIncluirInformacionVisibleFirmaTodasPaginas"
        Me.chkIncluirInformacionVisibleFirmaTodasPaginas.Size = New System.Drawing.Size(288, 17)
        Me.chkIncluirInformacionVisibleFirmaTodasPaginas.TabIndex = 43
        Me.chkIncluirInformacionVisibleFirmaTodasPaginas.Text = "&Incluir Información Visible de Firma en todas las páginas"
        Me.chkIncluirInformacionVisibleFirmaTodasPaginas.UseVisualStyleBackColor = True
        Me.chkIncluirInformacionVisibleFirmaTodasPaginas.Visible = False
        '
        'gbPaginaFirma
        '
        Me.gbPaginaFirma.Controls.Add(Me.nudNumPaginaFijo)
        Me.gbPaginaFirma.Controls.Add(Me.rbPrimeraPagina)
        Me.gbPaginaFirma.Controls.Add(Me.rbNumPaginaFijo)
        Me.gbPaginaFirma.Controls.Add(Me.rbUltimaPagina)
        Me.gbPaginaFirma.Location = New System.Drawing.Point(12, 82)
        Me.gbPaginaFirma.Name = "gbPaginaFirma"
        Me.gbPaginaFirma.Size = New System.Drawing.Size(200, 106)
        Me.gbPaginaFirma.TabIndex = 42
        Me.gbPaginaFirma.TabStop = False
        Me.gbPaginaFirma.Text = "Página donde dibujar la Firma:"
        '
        'nudNumPaginaFijo
        '
        Me.nudNumPaginaFijo.Location = New System.Drawing.Point(118, 72)
        Me.nudNumPaginaFijo.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nudNumPaginaFijo.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.nudNumPaginaFijo.Name = "nudNumPaginaFijo"
        Me.nudNumPaginaFijo.Size = New System.Drawing.Size(54, 20)
        Me.nudNumPaginaFijo.TabIndex = 31
        Me.nudNumPaginaFijo.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'rbPrimeraPagina
        '
        Me.rbPrimeraPagina.AutoSize = True
        Me.rbPrimeraPagina.Location = New System.Drawing.Point(25, 24)
        Me.rbPrimeraPagina.Name = "rbPrimeraPagina"
        Me.rbPrimeraPagina.Size = New System.Drawing.Size(121, 17)
        Me.rbPrimeraPagina.TabIndex = 28
        Me.rbPrimeraPagina.TabStop = True
        Me.rbPrimeraPagina.Text = "En la primera página"
        Me.rbPrimeraPagina.UseVisualStyleBackColor = True
        '
        'rbNumPaginaFijo
        '
        Me.rbNumPaginaFijo.AutoSize = True
        Me.rbNumPaginaFijo.Location = New System.Drawing.Point(25, 72)
        Me.rbNumPaginaFijo.Name = "rbNumPaginaFijo"
        Me.rbNumPaginaFijo.Size = New System.Drawing.Size(95, 17)
        Me.rbNumPaginaFijo.TabIndex = 30
        Me.rbNumPaginaFijo.TabStop = True
        Me.rbNumPaginaFijo.Text = "Nº Página Fijo:"
        Me.rbNumPaginaFijo.UseVisualStyleBackColor = True
        '
        'rbUltimaPagina
        '
        Me.rbUltimaPagina.AutoSize = True
        Me.rbUltimaPagina.Location = New System.Drawing.Point(25, 48)
        Me.rbUltimaPagina.Name = "rbUltimaPagina"
        Me.rbUltimaPagina.Size = New System.Drawing.Size(114, 17)
        Me.rbUltimaPagina.TabIndex = 29
        Me.rbUltimaPagina.TabStop = True
        Me.rbUltimaPagina.Text = "En la última página"
        Me.rbUltimaPagina.UseVisualStyleBackColor = True
        '
        'chkTextoPersonalizadoEnFirmaVisible
        '
        Me.chkTextoPersonalizadoEnFirmaVisible.AutoSize = True
        Me.chkTextoPersonalizadoEnFirmaVisible.Location = New System.Drawing.Point(12, 35)
        Me.chkTextoPersonalizadoEnFirmaVisible.Name = "chkTextoPersonalizadoEnFirmaVisible"
        Me.chkTextoPersonalizadoEnFirmaVisible.Size = New System.Drawing.Size(198, 17)
        Me.chkTextoPersonalizadoEnFirmaVisible.TabIndex = 38
        Me.chkTextoPersonalizadoEnFirmaVisible.Text = "&Texto Personalizado en Firma Visible"
        Me.chkTextoPersonalizadoEnFirmaVisible.UseVisualStyleBackColor = True
        '
        'gbPosicionTamannoFirma
        '
        Me.gbPosicionTamannoFirma.Controls.Add(Me.nudAlto)
        Me.gbPosicionTamannoFirma.Controls.Add(Me.nudAncho)
        Me.gbPosicionTamannoFirma.Controls.Add(Me.nudCoordVertical)
        Me.gbPosicionTamannoFirma.Controls.Add(Me.lbAlto)
        Me.gbPosicionTamannoFirma.Controls.Add(Me.lbAncho)
        Me.gbPosicionTamannoFirma.Controls.Add(Me.lbDimensiones)
        Me.gbPosicionTamannoFirma.Controls.Add(Me.lbCoordVertical)
        Me.gbPosicionTamannoFirma.Controls.Add(Me.lbCoordHorizontal)
        Me.gbPosicionTamannoFirma.Controls.Add(Me.lbCoordenadas)
        Me.gbPosicionTamannoFirma.Controls.Add(Me.nudCoordHorizontal)
        Me.gbPosicionTamannoFirma.Controls.Add(Me.rbPosicionRectanguloPorDefecto)
        Me.gbPosicionTamannoFirma.Controls.Add(Me.rbPosicionRectanguloPersonalizada)
        Me.gbPosicionTamannoFirma.Location = New System.Drawing.Point(302, 12)
        Me.gbPosicionTamannoFirma.Name = "gbPosicionTamannoFirma"
        Me.gbPosicionTamannoFirma.Size = New System.Drawing.Size(271, 168)
        Me.gbPosicionTamannoFirma.TabIndex = 44
        Me.gbPosicionTamannoFirma.TabStop = False
        Me.gbPosicionTamannoFirma.Text = "Posición y Tamaño del Rectángulo de Firma:"
        '
        'nudAlto
        '
        Me.nudAlto.DecimalPlaces = 1
        Me.nudAlto.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudAlto.Location = New System.Drawing.Point(202, 139)
        Me.nudAlto.Maximum = New Decimal(New Integer() {450, 0, 0, 0})
        Me.nudAlto.Minimum = New Decimal(New Integer() {2, 0, 0, 65536})
        Me.nudAlto.Name = "nudAlto"
        Me.nudAlto.Size = New System.Drawing.Size(54, 20)
        Me.nudAlto.TabIndex = 44
        Me.nudAlto.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'nudAncho
        '
        Me.nudAncho.DecimalPlaces = 1
        Me.nudAncho.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudAncho.Location = New System.Drawing.Point(85, 139)
        Me.nudAncho.Maximum = New Decimal(New Integer() {450, 0, 0, 0})
        Me.nudAncho.Minimum = New Decimal(New Integer() {2, 0, 0, 65536})
        Me.nudAncho.Name = "nudAncho"
        Me.nudAncho.Size = New System.Drawing.Size(54, 20)
        Me.nudAncho.TabIndex = 43
        Me.nudAncho.Value = New Decimal(New Integer() {59, 0, 0, 65536})
        '
        'nudCoordVertical
        '
        Me.nudCoordVertical.DecimalPlaces = 1
        Me.nudCoordVertical.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudCoordVertical.Location = New System.Drawing.Point(202, 91)
        Me.nudCoordVertical.Maximum = New Decimal(New Integer() {450, 0, 0, 0})
        Me.nudCoordVertical.Name = "nudCoordVertical"
        Me.nudCoordVertical.Size = New System.Drawing.Size(54, 20)
        Me.nudCoordVertical.TabIndex = 42
        Me.nudCoordVertical.Value = New Decimal(New Integer() {5, 0, 0, 65536})
        '
        'lbAlto
        '
        Me.lbAlto.AutoSize = True
        Me.lbAlto.Location = New System.Drawing.Point(171, 142)
        Me.lbAlto.Name = "lbAlto"
        Me.lbAlto.Size = New System.Drawing.Size(28, 13)
        Me.lbAlto.TabIndex = 41
        Me.lbAlto.Text = "Alto:"
        '
        'lbAncho
        '
        Me.lbAncho.AutoSize = True
        Me.lbAncho.Location = New System.Drawing.Point(41, 142)
        Me.lbAncho.Name = "lbAncho"
        Me.lbAncho.Size = New System.Drawing.Size(41, 13)
        Me.lbAncho.TabIndex = 39
        Me.lbAncho.Text = "Ancho:"
        '
        'lbDimensiones
        '
        Me.lbDimensiones.AutoSize = True
        Me.lbDimensiones.Location = New System.Drawing.Point(25, 123)
        Me.lbDimensiones.Name = "lbDimensiones"
        Me.lbDimensiones.Size = New System.Drawing.Size(70, 13)
        Me.lbDimensiones.TabIndex = 38
        Me.lbDimensiones.Text = "Dimensiones:"
        '
        'lbCoordVertical
        '
        Me.lbCoordVertical.AutoSize = True
        Me.lbCoordVertical.Location = New System.Drawing.Point(154, 94)
        Me.lbCoordVertical.Name = "lbCoordVertical"
        Me.lbCoordVertical.Size = New System.Drawing.Size(45, 13)
        Me.lbCoordVertical.TabIndex = 36
        Me.lbCoordVertical.Text = "Vertical:"
        '
        'lbCoordHorizontal
        '
        Me.lbCoordHorizontal.AutoSize = True
        Me.lbCoordHorizontal.Location = New System.Drawing.Point(25, 94)
        Me.lbCoordHorizontal.Name = "lbCoordHorizontal"
        Me.lbCoordHorizontal.Size = New System.Drawing.Size(57, 13)
        Me.lbCoordHorizontal.TabIndex = 34
        Me.lbCoordHorizontal.Text = "Horizontal:"
        '
        'lbCoordenadas
        '
        Me.lbCoordenadas.AutoSize = True
        Me.lbCoordenadas.Location = New System.Drawing.Point(25, 70)
        Me.lbCoordenadas.Name = "lbCoordenadas"
        Me.lbCoordenadas.Size = New System.Drawing.Size(73, 13)
        Me.lbCoordenadas.TabIndex = 33
        Me.lbCoordenadas.Text = "Coordenadas:"
        '
        'nudCoordHorizontal
        '
        Me.nudCoordHorizontal.DecimalPlaces = 1
        Me.nudCoordHorizontal.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudCoordHorizontal.Location = New System.Drawing.Point(85, 91)
        Me.nudCoordHorizontal.Maximum = New Decimal(New Integer() {450, 0, 0, 0})
        Me.nudCoordHorizontal.Name = "nudCoordHorizontal"
        Me.nudCoordHorizontal.Size = New System.Drawing.Size(54, 20)
        Me.nudCoordHorizontal.TabIndex = 32
        Me.nudCoordHorizontal.Value = New Decimal(New Integer() {5, 0, 0, 65536})
        '
        'rbPosicionRectanguloPorDefecto
        '
        Me.rbPosicionRectanguloPorDefecto.AutoSize = True
        Me.rbPosicionRectanguloPorDefecto.Location = New System.Drawing.Point(25, 24)
        Me.rbPosicionRectanguloPorDefecto.Name = "rbPosicionRectanguloPorDefecto"
        Me.rbPosicionRectanguloPorDefecto.Size = New System.Drawing.Size(206, 17)
        Me.rbPosicionRectanguloPorDefecto.TabIndex = 28
        Me.rbPosicionRectanguloPorDefecto.TabStop = True
        Me.rbPosicionRectanguloPorDefecto.Text = "Por defecto. Esquina inferior izquierda."
        Me.rbPosicionRectanguloPorDefecto.UseVisualStyleBackColor = True
        '
        'rbPosicionRectanguloPersonalizada
        '
        Me.rbPosicionRectanguloPersonalizada.AutoSize = True
        Me.rbPosicionRectanguloPersonalizada.Location = New System.Drawing.Point(25, 47)
        Me.rbPosicionRectanguloPersonalizada.Name = "rbPosicionRectanguloPersonalizada"
        Me.rbPosicionRectanguloPersonalizada.Size = New System.Drawing.Size(226, 17)
        Me.rbPosicionRectanguloPersonalizada.TabIndex = 29
        Me.rbPosicionRectanguloPersonalizada.TabStop = True
        Me.rbPosicionRectanguloPersonalizada.Text = "Indique en centimetros, posición y tamaño:"
        Me.rbPosicionRectanguloPersonalizada.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(357, 270)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(104, 23)
        Me.Button1.TabIndex = 45
        Me.Button1.Text = "Aceptar"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'cancelarButton
        '
        Me.cancelarButton.Location = New System.Drawing.Point(476, 270)
        Me.cancelarButton.Name = "cancelarButton"
        Me.cancelarButton.Size = New System.Drawing.Size(104, 23)
        Me.cancelarButton.TabIndex = 46
        Me.cancelarButton.Text = "Cancelar"
        Me.cancelarButton.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 220)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(125, 13)
        Me.Label3.TabIndex = 49
        Me.Label3.Text = "Seleccionar imagen firma"
        '
        'seleccionarImagenFirmaButton
        '
        Me.seleccionarImagenFirmaButton.Location = New System.Drawing.Point(357, 236)
        Me.seleccionarImagenFirmaButton.Name = "seleccionarImagenFirmaButton"
        Me.seleccionarImagenFirmaButton.Size = New System.Drawing.Size(60, 23)
        Me.seleccionarImagenFirmaButton.TabIndex = 48
        Me.seleccionarImagenFirmaButton.Text = "..."
        Me.seleccionarImagenFirmaButton.UseVisualStyleBackColor = True
        '
        'imagenFirmaTextBox
        '
        Me.imagenFirmaTextBox.Location = New System.Drawing.Point(12, 238)
        Me.imagenFirmaTextBox.Name = "imagenFirmaTextBox"
        Me.imagenFirmaTextBox.Size = New System.Drawing.Size(339, 20)
        Me.imagenFirmaTextBox.TabIndex = 47
        '
        'textoPersonalizadoTextBox
        '
        Me.textoPersonalizadoTextBox.Location = New System.Drawing.Point(12, 56)
        Me.textoPersonalizadoTextBox.Name = "textoPersonalizadoTextBox"
        Me.textoPersonalizadoTextBox.Size = New System.Drawing.Size(284, 20)
        Me.textoPersonalizadoTextBox.TabIndex = 50
        '
        'OpcionesFirmaVisibleForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(587, 303)
        Me.Controls.Add(Me.textoPersonalizadoTextBox)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.seleccionarImagenFirmaButton)
        Me.Controls.Add(Me.imagenFirmaTextBox)
        Me.Controls.Add(Me.cancelarButton)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.gbPosicionTamannoFirma)
        Me.Controls.Add(Me.chkIncluirInformacionVisibleFirmaTodasPaginas)
        Me.Controls.Add(Me.gbPaginaFirma)
        Me.Controls.Add(Me.chkTextoPersonalizadoEnFirmaVisible)
        Me.Controls.Add(Me.chkOcultarInformacionValidezEnFirmaVisible)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "OpcionesFirmaVisibleForm"
        Me.Text = "Configuración de firma visible"
        Me.gbPaginaFirma.ResumeLayout(False)
        Me.gbPaginaFirma.PerformLayout()
        CType(Me.nudNumPaginaFijo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbPosicionTamannoFirma.ResumeLayout(False)
        Me.gbPosicionTamannoFirma.PerformLayout()
        CType(Me.nudAlto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAncho, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCoordVertical, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCoordHorizontal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkOcultarInformacionValidezEnFirmaVisible As System.Windows.Forms.CheckBox
    Friend WithEvents chkIncluirInformacionVisibleFirmaTodasPaginas As System.Windows.Forms.CheckBox
    Friend WithEvents gbPaginaFirma As System.Windows.Forms.GroupBox
    Friend WithEvents nudNumPaginaFijo As System.Windows.Forms.NumericUpDown
    Friend WithEvents rbPrimeraPagina As System.Windows.Forms.RadioButton
    Friend WithEvents rbNumPaginaFijo As System.Windows.Forms.RadioButton
    Friend WithEvents rbUltimaPagina As System.Windows.Forms.RadioButton
    Friend WithEvents chkTextoPersonalizadoEnFirmaVisible As System.Windows.Forms.CheckBox
    Friend WithEvents gbPosicionTamannoFirma As System.Windows.Forms.GroupBox
    Friend WithEvents nudAlto As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudAncho As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCoordVertical As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbAlto As System.Windows.Forms.Label
    Friend WithEvents lbAncho As System.Windows.Forms.Label
    Friend WithEvents lbDimensiones As System.Windows.Forms.Label
    Friend WithEvents lbCoordVertical As System.Windows.Forms.Label
    Friend WithEvents lbCoordHorizontal As System.Windows.Forms.Label
    Friend WithEvents lbCoordenadas As System.Windows.Forms.Label
    Friend WithEvents nudCoordHorizontal As System.Windows.Forms.NumericUpDown
    Friend WithEvents rbPosicionRectanguloPorDefecto As System.Windows.Forms.RadioButton
    Friend WithEvents rbPosicionRectanguloPersonalizada As System.Windows.Forms.RadioButton
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents cancelarButton As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents seleccionarImagenFirmaButton As System.Windows.Forms.Button
    Friend WithEvents imagenFirmaTextBox As System.Windows.Forms.TextBox
    Friend WithEvents textoPersonalizadoTextBox As System.Windows.Forms.TextBox
End Class
