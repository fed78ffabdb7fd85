''' <summary>
''' Edits the visible-signature settings of a configuration object handed in by the caller. On Load,
''' each check box, radio button, numeric box and text box is filled from that object's matching
''' property. Button1 writes every control back to the same object, calls GuardarCambios and closes
''' the form. Cancel closes the form without writing anything, so edits in the controls are
''' discarded. The signature image path can be typed or picked through a file dialog, and it only
''' reaches the configuration through Button1.
''' </summary>
Public Class OpcionesFirmaVisibleForm
    ''' <summary>
    ''' Holds the caller's configuration for the form's lifetime; both Load and Button1_Click read
    ''' or write it directly.
    ''' </summary>
    Dim _currentConfigurationClass As DLLCOM.CConfiguracion


    ''' <summary>
    ''' The configuration must be set here before Load runs, since Load dereferences the field at
    ''' once; passing Nothing would raise a NullReferenceException when the form loads.
    ''' </summary>
    Sub New(ByVal CurrentConfigurationClass As DLLCOM.CConfiguracion)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _currentConfigurationClass = CurrentConfigurationClass
    End Sub

    Private Sub OpcionesFirmaVisibleForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.chkOcultarInformacionValidezEnFirmaVisible.Checked = _currentConfigurationClass.OcultarInformacionValidezEnfirmaVisible()
        Me.chkTextoPersonalizadoEnFirmaVisible.Checked = _currentConfigurationClass.TextoPersonalizadoFirmaVisible()

        Me.rbPrimeraPagina.Checked = _currentConfigurationClass.PaginaDondeDibujarFirmaPrimeraPagina()
        Me.rbUltimaPagina.Checked = _currentConfigurationClass.PaginaDondeDibujarFirmaUltimaPagina()
        Me.rbNumPaginaFijo.Checked = _currentConfigurationClass.PaginaDondeDibujarFirmaNumeroFijo()
        ' NumericUpDown.Value throws ArgumentOutOfRangeException for a value outside the control's
        ' Minimum..Maximum, so the designer ranges must cover every page number the configuration
        ' can hold.
        Me.nudNumPaginaFijo.Value = _currentConfigurationClass.NumeroPaginaDibujarFirma
        Me.chkIncluirInformacionVisibleFirmaTodasPaginas.Checked = _currentConfigurationClass.IncluirInformacionVisibleFirmaTodasPaginas()

        Me.rbPosicionRectanguloPorDefecto.Checked = _currentConfigurationClass.PosicionTamanorectanguloFirmaPorDefecto()
        Me.rbPosicionRectanguloPersonalizada.Checked = _currentConfigurationClass.PosicionTamanorectanguloFirmaPersonalizado()

        ' The same range rule applies to these four rectangle values; one out-of-range stored
        ' coordinate stops the rest of Load.
        Me.nudCoordHorizontal.Value = _currentConfigurationClass.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenaHorizontal
        Me.nudCoordVertical.Value = _currentConfigurationClass.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenadaVertical
        Me.nudAncho.Value = _currentConfigurationClass.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho
        Me.nudAlto.Value = _currentConfigurationClass.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAlto
        Me.textoPersonalizadoTextBox.Text = _currentConfigurationClass.TextoPersonalizado()

        Me.imagenFirmaTextBox.Text = _currentConfigurationClass.ImagenFirmaPath


    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Every control is copied back before GuardarCambios is called, so the saved state
        ' includes all edits made in the form.
        _currentConfigurationClass.OcultarInformacionValidezEnfirmaVisible = Me.chkOcultarInformacionValidezEnFirmaVisible.Checked
        _currentConfigurationClass.TextoPersonalizadoFirmaVisible = Me.chkTextoPersonalizadoEnFirmaVisible.Checked
        _currentConfigurationClass.PaginaDondeDibujarFirmaPrimeraPagina = Me.rbPrimeraPagina.Checked
        _currentConfigurationClass.PaginaDondeDibujarFirmaUltimaPagina = Me.rbUltimaPagina.Checked
        _currentConfigurationClass.PaginaDondeDibujarFirmaNumeroFijo = Me.rbNumPaginaFijo.Checked
        ' Value is a Decimal and is converted implicitly to the property's type on assignment.
        _currentConfigurationClass.NumeroPaginaDibujarFirma = Me.nudNumPaginaFijo.Value
        _currentConfigurationClass.IncluirInformacionVisibleFirmaTodasPaginas = Me.chkIncluirInformacionVisibleFirmaTodasPaginas.Checked

        _currentConfigurationClass.PosicionTamanorectanguloFirmaPorDefecto = Me.rbPosicionRectanguloPorDefecto.Checked
        _currentConfigurationClass.PosicionTamanorectanguloFirmaPersonalizado = Me.rbPosicionRectanguloPersonalizada.Checked

        _currentConfigurationClass.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenaHorizontal = Me.nudCoordHorizontal.Value
        _currentConfigurationClass.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenadaVertical = Me.nudCoordVertical.Value
        _currentConfigurationClass.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho = Me.nudAncho.Value
        _currentConfigurationClass.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAlto = Me.nudAlto.Value

        _currentConfigurationClass.TextoPersonalizado = Me.textoPersonalizadoTextBox.Text

        _currentConfigurationClass.ImagenFirmaPath = Me.imagenFirmaTextBox.Text
        _currentConfigurationClass.GuardarCambios()

        Me.Close()

    End Sub

    ''' <summary>
    ''' Nothing is written to the configuration here, so changes in the controls are lost.
    ''' </summary>
    Private Sub cancelarButton_Click(sender As Object, e As EventArgs) Handles cancelarButton.Click
        Me.Close()
    End Sub


    Private Sub seleccionarImagenFirmaButton_Click(sender As Object, e As System.EventArgs) _
    Handles seleccionarImagenFirmaButton.Click

        Dim fdImagenFirma As New OpenFileDialog

        ' No Filter is set, so the dialog accepts any file type.
        fdImagenFirma.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        ' A cancelled dialog leaves the existing path untouched.
        If fdImagenFirma.ShowDialog() <> DialogResult.OK Then Exit Sub

        ' Only the text box changes here; the path is stored in the configuration when Button1 is
        ' clicked.
        Me.imagenFirmaTextBox.Text = fdImagenFirma.FileName
    End Sub


End Class
