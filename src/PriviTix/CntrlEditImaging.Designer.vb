Partial Class CntrlEditImaging
    Inherits System.Windows.Forms.UserControl

    'El Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CntrlEditImaging))
        Me.bordeCntrlEdit = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.tsBarControles = New System.Windows.Forms.ToolStrip()
        Me.CmdPagAnterior = New System.Windows.Forms.ToolStripButton()
        Me.tslbNumeropagina = New System.Windows.Forms.ToolStripLabel()
        Me.tstbNumeroPagina = New System.Windows.Forms.ToolStripTextBox()
        Me.CmdPagSiguiente = New System.Windows.Forms.ToolStripButton()
        Me.tssepNumPagina = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnGirarIzq = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnGirarDer = New System.Windows.Forms.ToolStripButton()
        Me.tssepZoom = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnAumentarZoom = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnDisminuirZoom = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnCancelarZoom = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnAjusteZoomVertical = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnAmpliarZona = New System.Windows.Forms.ToolStripButton()
        Me.tssepAmpliarZona = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnZoomToSelection = New System.Windows.Forms.ToolStripButton()
        Me.tssepZonaOCR = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnCrearZonaOCR = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnEliUltimaZona = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnEliTodasZonas = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnVerOcultarZonas = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnSeleccionarTodasZonas = New System.Windows.Forms.ToolStripButton()
        Me.tssepCursores = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnCopiarComoTexto = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnPunteroSeleccionar = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnPunteroScroll = New System.Windows.Forms.ToolStripButton()
        Me.tssepProgramas = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnEditarImagen = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnInsertarEnWord = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnImprimir = New System.Windows.Forms.ToolStripButton()
        Me.tssepcortarEliminar = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnEliminar = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnCortar = New System.Windows.Forms.ToolStripButton()
        Me.tssepReescaneo = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnReescanear = New System.Windows.Forms.ToolStripButton()
        Me.tssepguardar = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnGuardarCambios = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnGuardarComo = New System.Windows.Forms.ToolStripButton()
        Me.tssepCopiar = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnCopiarPortaPapeles = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnVerTexto = New System.Windows.Forms.ToolStripButton()
        Me.tssepImprimirAyuda = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnAyuda = New System.Windows.Forms.ToolStripButton()
        Me.tssepnotastif = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnInsertarNota = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnInsertarSello = New System.Windows.Forms.ToolStripButton()
        Me.EditImageWpfHost = New System.Windows.Forms.Integration.ElementHost()
        Me.EditImageWpf = New garlaVik.UserControlEditImage()
        Me.tsBarControles.SuspendLayout()
        Me.SuspendLayout()
        '
        'bordeCntrlEdit
        '
        Me.bordeCntrlEdit.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bordeCntrlEdit.BorderColor = System.Drawing.Color.DimGray
        Me.bordeCntrlEdit.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dash
        Me.bordeCntrlEdit.FillColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.bordeCntrlEdit.FillGradientColor = System.Drawing.Color.White
        Me.bordeCntrlEdit.FillGradientStyle = Microsoft.VisualBasic.PowerPacks.FillGradientStyle.Horizontal
        Me.bordeCntrlEdit.Location = New System.Drawing.Point(0, 32)
        Me.bordeCntrlEdit.Name = "bordeCntrlEdit"
        Me.bordeCntrlEdit.Size = New System.Drawing.Size(567, 367)
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.bordeCntrlEdit})
        Me.ShapeContainer1.Size = New System.Drawing.Size(569, 400)
        Me.ShapeContainer1.TabIndex = 31
        Me.ShapeContainer1.TabStop = False
        '
        'tsBarControles
        '
        Me.tsBarControles.AllowDrop = True
        Me.tsBarControles.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.tsBarControles.Enabled = False
        Me.tsBarControles.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsBarControles.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.tsBarControles.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdPagAnterior, Me.tslbNumeropagina, Me.tstbNumeroPagina, Me.CmdPagSiguiente, Me.tssepNumPagina, Me.tsbtnGirarIzq, Me.tsbtnGirarDer, Me.tssepZoom, Me.tsbtnAumentarZoom, Me.tsbtnDisminuirZoom, Me.tsbtnCancelarZoom, Me.tsbtnAjusteZoomVertical, Me.tsbtnAmpliarZona, Me.tssepAmpliarZona, Me.tsbtnZoomToSelection, Me.tssepZonaOCR, Me.tsbtnCrearZonaOCR, Me.tsbtnEliUltimaZona, Me.tsbtnEliTodasZonas, Me.tsbtnVerOcultarZonas, Me.tsbtnSeleccionarTodasZonas, Me.tssepCursores, Me.tsbtnCopiarComoTexto, Me.tsbtnPunteroSeleccionar, Me.tsbtnPunteroScroll, Me.tssepProgramas, Me.tsbtnEditarImagen, Me.tsbtnInsertarEnWord, Me.tsbtnImprimir, Me.tssepcortarEliminar, Me.tsbtnEliminar, Me.tsbtnCortar, Me.tssepReescaneo, Me.tsbtnReescanear, Me.tssepguardar, Me.tsbtnGuardarCambios, Me.tsbtnGuardarComo, Me.tssepCopiar, Me.tsbtnCopiarPortaPapeles, Me.tsbtnVerTexto, Me.tssepImprimirAyuda, Me.tsbtnAyuda, Me.tssepnotastif, Me.tsbtnInsertarNota, Me.tsbtnInsertarSello})
        Me.tsBarControles.Location = New System.Drawing.Point(0, 0)
        Me.tsBarControles.Name = "tsBarControles"
        Me.tsBarControles.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsBarControles.Size = New System.Drawing.Size(569, 31)
        Me.tsBarControles.Stretch = True
        Me.tsBarControles.TabIndex = 71
        Me.tsBarControles.Text = "ToolStrip1"
        '
        'CmdPagAnterior
        '
        Me.CmdPagAnterior.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CmdPagAnterior.Enabled = False
        Me.CmdPagAnterior.Image = CType(resources.GetObject("CmdPagAnterior.Image"), System.Drawing.Image)
        Me.CmdPagAnterior.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.CmdPagAnterior.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CmdPagAnterior.Name = "CmdPagAnterior"
        Me.CmdPagAnterior.Size = New System.Drawing.Size(28, 28)
        Me.CmdPagAnterior.Text = "Página Anterior"
        '
        'tslbNumeropagina
        '
        Me.tslbNumeropagina.AutoSize = False
        Me.tslbNumeropagina.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tslbNumeropagina.Name = "tslbNumeropagina"
        Me.tslbNumeropagina.Size = New System.Drawing.Size(40, 28)
        Me.tslbNumeropagina.Text = "0"
        Me.tslbNumeropagina.ToolTipText = "Número de Página"
        '
        'tstbNumeroPagina
        '
        Me.tstbNumeroPagina.Name = "tstbNumeroPagina"
        Me.tstbNumeroPagina.Size = New System.Drawing.Size(40, 31)
        Me.tstbNumeroPagina.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.tstbNumeroPagina.Visible = False
        '
        'CmdPagSiguiente
        '
        Me.CmdPagSiguiente.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CmdPagSiguiente.Enabled = False
        Me.CmdPagSiguiente.Image = CType(resources.GetObject("CmdPagSiguiente.Image"), System.Drawing.Image)
        Me.CmdPagSiguiente.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.CmdPagSiguiente.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CmdPagSiguiente.Name = "CmdPagSiguiente"
        Me.CmdPagSiguiente.Size = New System.Drawing.Size(28, 28)
        Me.CmdPagSiguiente.Text = "Página Siguiente"
        '
        'tssepNumPagina
        '
        Me.tssepNumPagina.AutoSize = False
        Me.tssepNumPagina.Name = "tssepNumPagina"
        Me.tssepNumPagina.Size = New System.Drawing.Size(6, 31)
        '
        'tsbtnGirarIzq
        '
        Me.tsbtnGirarIzq.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnGirarIzq.Image = CType(resources.GetObject("tsbtnGirarIzq.Image"), System.Drawing.Image)
        Me.tsbtnGirarIzq.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnGirarIzq.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnGirarIzq.Name = "tsbtnGirarIzq"
        Me.tsbtnGirarIzq.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnGirarIzq.Text = "Girar a Izquierda"
        '
        'tsbtnGirarDer
        '
        Me.tsbtnGirarDer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnGirarDer.Image = CType(resources.GetObject("tsbtnGirarDer.Image"), System.Drawing.Image)
        Me.tsbtnGirarDer.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnGirarDer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnGirarDer.Name = "tsbtnGirarDer"
        Me.tsbtnGirarDer.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnGirarDer.Text = "Girar a Derecha"
        '
        'tssepZoom
        '
        Me.tssepZoom.AutoSize = False
        Me.tssepZoom.Name = "tssepZoom"
        Me.tssepZoom.Size = New System.Drawing.Size(6, 31)
        '
        'tsbtnAumentarZoom
        '
        Me.tsbtnAumentarZoom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnAumentarZoom.Image = CType(resources.GetObject("tsbtnAumentarZoom.Image"), System.Drawing.Image)
        Me.tsbtnAumentarZoom.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnAumentarZoom.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnAumentarZoom.Name = "tsbtnAumentarZoom"
        Me.tsbtnAumentarZoom.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnAumentarZoom.Text = "Aumentar Zoom"
        '
        'tsbtnDisminuirZoom
        '
        Me.tsbtnDisminuirZoom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnDisminuirZoom.Image = CType(resources.GetObject("tsbtnDisminuirZoom.Image"), System.Drawing.Image)
        Me.tsbtnDisminuirZoom.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnDisminuirZoom.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnDisminuirZoom.Name = "tsbtnDisminuirZoom"
        Me.tsbtnDisminuirZoom.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnDisminuirZoom.Text = "Disminuir Zoom"
        '
        'tsbtnCancelarZoom
        '
        Me.tsbtnCancelarZoom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnCancelarZoom.Image = My.Resources.Resources.cancelarzoom
        Me.tsbtnCancelarZoom.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnCancelarZoom.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnCancelarZoom.Name = "tsbtnCancelarZoom"
        Me.tsbtnCancelarZoom.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnCancelarZoom.Text = "Ajustar "
        Me.tsbtnCancelarZoom.ToolTipText = "Cancelar Zoom"
        '
        'tsbtnAjusteZoomVertical
        '
        Me.tsbtnAjusteZoomVertical.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnAjusteZoomVertical.Image = My.Resources.Resources.magnifier
        Me.tsbtnAjusteZoomVertical.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnAjusteZoomVertical.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnAjusteZoomVertical.Name = "tsbtnAjusteZoomVertical"
        Me.tsbtnAjusteZoomVertical.Size = New System.Drawing.Size(23, 28)
        Me.tsbtnAjusteZoomVertical.Text = "Ajustar Zoom Vertical"
        '
        'tsbtnAmpliarZona
        '
        Me.tsbtnAmpliarZona.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnAmpliarZona.Image = My.Resources.Resources.seleczona
        Me.tsbtnAmpliarZona.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnAmpliarZona.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnAmpliarZona.Name = "tsbtnAmpliarZona"
        Me.tsbtnAmpliarZona.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnAmpliarZona.Text = "Ajustar Zoom Ancho"
        Me.tsbtnAmpliarZona.ToolTipText = "Ajustar Zoom Ancho"
        '
        'tssepAmpliarZona
        '
        Me.tssepAmpliarZona.AutoSize = False
        Me.tssepAmpliarZona.Name = "tssepAmpliarZona"
        Me.tssepAmpliarZona.Size = New System.Drawing.Size(6, 31)
        '
        'tsbtnZoomToSelection
        '
        Me.tsbtnZoomToSelection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnZoomToSelection.Image = My.Resources.Resources.lupa003
        Me.tsbtnZoomToSelection.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnZoomToSelection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnZoomToSelection.Name = "tsbtnZoomToSelection"
        Me.tsbtnZoomToSelection.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnZoomToSelection.Text = "Cambia Modo Ratón Zoom  sobre rectángulo / zona"
        Me.tsbtnZoomToSelection.ToolTipText = "Cambia Modo Ratón Zoom  sobre rectángulo  /zona"
        '
        'tssepZonaOCR
        '
        Me.tssepZonaOCR.AutoSize = False
        Me.tssepZonaOCR.Name = "tssepZonaOCR"
        Me.tssepZonaOCR.Size = New System.Drawing.Size(6, 31)
        '
        'tsbtnCrearZonaOCR
        '
        Me.tsbtnCrearZonaOCR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnCrearZonaOCR.Image = CType(resources.GetObject("tsbtnCrearZonaOCR.Image"), System.Drawing.Image)
        Me.tsbtnCrearZonaOCR.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnCrearZonaOCR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnCrearZonaOCR.Name = "tsbtnCrearZonaOCR"
        Me.tsbtnCrearZonaOCR.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnCrearZonaOCR.Text = "Crear Zona OCR"
        '
        'tsbtnEliUltimaZona
        '
        Me.tsbtnEliUltimaZona.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnEliUltimaZona.Image = CType(resources.GetObject("tsbtnEliUltimaZona.Image"), System.Drawing.Image)
        Me.tsbtnEliUltimaZona.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnEliUltimaZona.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnEliUltimaZona.Name = "tsbtnEliUltimaZona"
        Me.tsbtnEliUltimaZona.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnEliUltimaZona.Text = "Eliminar última zona"
        '
        'tsbtnEliTodasZonas
        '
        Me.tsbtnEliTodasZonas.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnEliTodasZonas.Image = CType(resources.GetObject("tsbtnEliTodasZonas.Image"), System.Drawing.Image)
        Me.tsbtnEliTodasZonas.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnEliTodasZonas.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnEliTodasZonas.Name = "tsbtnEliTodasZonas"
        Me.tsbtnEliTodasZonas.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnEliTodasZonas.Text = "Borrar Todas las Zonas"
        '
        'tsbtnVerOcultarZonas
        '
        Me.tsbtnVerOcultarZonas.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnVerOcultarZonas.Image = CType(resources.GetObject("tsbtnVerOcultarZonas.Image"), System.Drawing.Image)
        Me.tsbtnVerOcultarZonas.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnVerOcultarZonas.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnVerOcultarZonas.Name = "tsbtnVerOcultarZonas"
        Me.tsbtnVerOcultarZonas.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnVerOcultarZonas.Text = "Ver/Ocultar Zonas OCR"
        '
        'tsbtnSeleccionarTodasZonas
        '
        Me.tsbtnSeleccionarTodasZonas.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnSeleccionarTodasZonas.Image = My.Resources.Resources.zona
        Me.tsbtnSeleccionarTodasZonas.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnSeleccionarTodasZonas.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnSeleccionarTodasZonas.Name = "tsbtnSeleccionarTodasZonas"
        Me.tsbtnSeleccionarTodasZonas.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnSeleccionarTodasZonas.Text = "Seleccionar Todas las Zonas OCR"
        '
        'tssepCursores
        '
        Me.tssepCursores.Name = "tssepCursores"
        Me.tssepCursores.Size = New System.Drawing.Size(6, 31)
        '
        'tsbtnCopiarComoTexto
        '
        Me.tsbtnCopiarComoTexto.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnCopiarComoTexto.Image = My.Resources.Resources.bloc04
        Me.tsbtnCopiarComoTexto.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnCopiarComoTexto.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnCopiarComoTexto.Name = "tsbtnCopiarComoTexto"
        Me.tsbtnCopiarComoTexto.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnCopiarComoTexto.Text = "Puntero Raton Acción Copiar Texto Portapapeles"
        '
        'tsbtnPunteroSeleccionar
        '
        Me.tsbtnPunteroSeleccionar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnPunteroSeleccionar.Image = CType(resources.GetObject("tsbtnPunteroSeleccionar.Image"), System.Drawing.Image)
        Me.tsbtnPunteroSeleccionar.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnPunteroSeleccionar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnPunteroSeleccionar.Name = "tsbtnPunteroSeleccionar"
        Me.tsbtnPunteroSeleccionar.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnPunteroSeleccionar.Text = "Puntero Raton Acción Seleccionar"
        '
        'tsbtnPunteroScroll
        '
        Me.tsbtnPunteroScroll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnPunteroScroll.Image = CType(resources.GetObject("tsbtnPunteroScroll.Image"), System.Drawing.Image)
        Me.tsbtnPunteroScroll.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnPunteroScroll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnPunteroScroll.Name = "tsbtnPunteroScroll"
        Me.tsbtnPunteroScroll.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnPunteroScroll.Text = "Liberar Cursor"
        '
        'tssepProgramas
        '
        Me.tssepProgramas.Name = "tssepProgramas"
        Me.tssepProgramas.Size = New System.Drawing.Size(6, 31)
        '
        'tsbtnEditarImagen
        '
        Me.tsbtnEditarImagen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnEditarImagen.Image = My.Resources.Resources.imaging
        Me.tsbtnEditarImagen.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnEditarImagen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnEditarImagen.Name = "tsbtnEditarImagen"
        Me.tsbtnEditarImagen.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnEditarImagen.Text = "Abrir con el editor de imágenes"
        '
        'tsbtnInsertarEnWord
        '
        Me.tsbtnInsertarEnWord.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnInsertarEnWord.Image = My.Resources.Resources.winword1
        Me.tsbtnInsertarEnWord.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnInsertarEnWord.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnInsertarEnWord.Name = "tsbtnInsertarEnWord"
        Me.tsbtnInsertarEnWord.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnInsertarEnWord.Text = "Insertar en una hoja de Word"
        '
        'tsbtnImprimir
        '
        Me.tsbtnImprimir.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnImprimir.Image = My.Resources.Resources.printer
        Me.tsbtnImprimir.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnImprimir.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnImprimir.Name = "tsbtnImprimir"
        Me.tsbtnImprimir.Size = New System.Drawing.Size(23, 20)
        Me.tsbtnImprimir.Text = "Imprimir"
        '
        'tssepcortarEliminar
        '
        Me.tssepcortarEliminar.Name = "tssepcortarEliminar"
        Me.tssepcortarEliminar.Size = New System.Drawing.Size(6, 31)
        '
        'tsbtnEliminar
        '
        Me.tsbtnEliminar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnEliminar.Image = My.Resources.Resources.doc_delete
        Me.tsbtnEliminar.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnEliminar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnEliminar.Name = "tsbtnEliminar"
        Me.tsbtnEliminar.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnEliminar.Text = "Eliminar el documento"
        '
        'tsbtnCortar
        '
        Me.tsbtnCortar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnCortar.Image = My.Resources.Resources.cut_0
        Me.tsbtnCortar.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnCortar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnCortar.Name = "tsbtnCortar"
        Me.tsbtnCortar.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnCortar.Text = "Recortar la imagen"
        '
        'tssepReescaneo
        '
        Me.tssepReescaneo.Name = "tssepReescaneo"
        Me.tssepReescaneo.Size = New System.Drawing.Size(6, 31)
        '
        'tsbtnReescanear
        '
        Me.tsbtnReescanear.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnReescanear.Image = My.Resources.Resources.scaner
        Me.tsbtnReescanear.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnReescanear.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnReescanear.Name = "tsbtnReescanear"
        Me.tsbtnReescanear.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnReescanear.Text = "Escanear nuevamente el documento"
        '
        'tssepguardar
        '
        Me.tssepguardar.Name = "tssepguardar"
        Me.tssepguardar.Size = New System.Drawing.Size(6, 31)
        '
        'tsbtnGuardarCambios
        '
        Me.tsbtnGuardarCambios.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnGuardarCambios.Image = My.Resources.Resources.save_0
        Me.tsbtnGuardarCambios.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnGuardarCambios.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnGuardarCambios.Name = "tsbtnGuardarCambios"
        Me.tsbtnGuardarCambios.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnGuardarCambios.Text = "Guardar Cambios"
        '
        'tsbtnGuardarComo
        '
        Me.tsbtnGuardarComo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnGuardarComo.Image = My.Resources.Resources.save_1
        Me.tsbtnGuardarComo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnGuardarComo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnGuardarComo.Name = "tsbtnGuardarComo"
        Me.tsbtnGuardarComo.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnGuardarComo.Text = "Guardar como..."
        '
        'tssepCopiar
        '
        Me.tssepCopiar.Name = "tssepCopiar"
        Me.tssepCopiar.Size = New System.Drawing.Size(6, 31)
        '
        'tsbtnCopiarPortaPapeles
        '
        Me.tsbtnCopiarPortaPapeles.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnCopiarPortaPapeles.Image = My.Resources.Resources.copy
        Me.tsbtnCopiarPortaPapeles.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnCopiarPortaPapeles.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnCopiarPortaPapeles.Name = "tsbtnCopiarPortaPapeles"
        Me.tsbtnCopiarPortaPapeles.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnCopiarPortaPapeles.Text = "Copiar  Página al Portapapeles"
        Me.tsbtnCopiarPortaPapeles.ToolTipText = "Copiar página al Portapapeles"
        '
        'tsbtnVerTexto
        '
        Me.tsbtnVerTexto.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnVerTexto.Image = My.Resources.Resources.doc_minus
        Me.tsbtnVerTexto.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnVerTexto.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnVerTexto.Name = "tsbtnVerTexto"
        Me.tsbtnVerTexto.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnVerTexto.Text = "Ver Texto"
        Me.tsbtnVerTexto.ToolTipText = "Abre el Visor de Texto con el resultado del O.C.R."
        '
        'tssepImprimirAyuda
        '
        Me.tssepImprimirAyuda.Name = "tssepImprimirAyuda"
        Me.tssepImprimirAyuda.Size = New System.Drawing.Size(6, 31)
        '
        'tsbtnAyuda
        '
        Me.tsbtnAyuda.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnAyuda.Image = My.Resources.Resources.Ayuda
        Me.tsbtnAyuda.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnAyuda.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnAyuda.Name = "tsbtnAyuda"
        Me.tsbtnAyuda.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnAyuda.Text = "Ayuda"
        '
        'tssepnotastif
        '
        Me.tssepnotastif.Name = "tssepnotastif"
        Me.tssepnotastif.Size = New System.Drawing.Size(6, 31)
        '
        'tsbtnInsertarNota
        '
        Me.tsbtnInsertarNota.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnInsertarNota.Image = My.Resources.Resources.file_message
        Me.tsbtnInsertarNota.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnInsertarNota.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnInsertarNota.Name = "tsbtnInsertarNota"
        Me.tsbtnInsertarNota.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnInsertarNota.Text = "Inserta una nota en la imagen"
        '
        'tsbtnInsertarSello
        '
        Me.tsbtnInsertarSello.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnInsertarSello.Image = My.Resources.Resources.rubber_stamp
        Me.tsbtnInsertarSello.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnInsertarSello.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnInsertarSello.Name = "tsbtnInsertarSello"
        Me.tsbtnInsertarSello.Size = New System.Drawing.Size(28, 28)
        Me.tsbtnInsertarSello.Text = "Inserta Sello sobre la imagen"
        '
        'EditImageWpfHost
        '
        Me.EditImageWpfHost.AutoSize = True
        Me.EditImageWpfHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EditImageWpfHost.Location = New System.Drawing.Point(0, 31)
        Me.EditImageWpfHost.Name = "EditImageWpfHost"
        Me.EditImageWpfHost.Size = New System.Drawing.Size(569, 369)
        Me.EditImageWpfHost.TabIndex = 73
        Me.EditImageWpfHost.Text = "EditImageWpf"
        Me.EditImageWpfHost.Child = Me.EditImageWpf
        '
        'CntrlEditImaging
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.EditImageWpfHost)
        Me.Controls.Add(Me.tsBarControles)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Name = "CntrlEditImaging"
        Me.Size = New System.Drawing.Size(569, 400)
        Me.tsBarControles.ResumeLayout(False)
        Me.tsBarControles.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
