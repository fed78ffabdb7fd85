' Holds one part of a configuration object: signature appearance and placement, PDF encryption and
' metadata options, barcode splitting, scanning, duplicate and database settings, warnings, and
' the keys and endpoints of two OCR services. Almost every property just reads or writes one
' backing member with no side effects, so callers can set values in any order. A few getters
' instead return a floor or default when the stored value is too small or empty, while the setters
' store the raw value. CancelarCambios throws away edits by calling Cargar again, so the values
' afterwards are whatever Cargar assigns.
Option Strict Off
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports GartaRia

Namespace DLLCOM
Partial Public Class CConfiguracion


    ''' <summary>
    ''' Discards in-memory edits by calling Cargar again. Any property set since the last load is
    ''' overwritten by whatever Cargar assigns, and nothing here saves the edits first.
    ''' </summary>
    Public Sub CancelarCambios()

        Cargar()

    End Sub


    ''' <summary>
    ''' Each XSD_ property returns the text of one project resource through My.Resources. Changing
    ''' the content means editing the resource itself, not this class, and every call reads the
    ''' resource again.
    ''' </summary>
    Public ReadOnly Property XSD_RecuperarFacturas() As String
        Get
            Return My.Resources.RecuperarFacturas
        End Get
    End Property
    Public ReadOnly Property XSD_RecuperarProveedores() As String
        Get
            Return My.Resources.RecuperarProveedores
        End Get
    End Property
    Public ReadOnly Property XSD_RecuperarCuentasExplotacion() As String
        Get
            Return My.Resources.RecuperarCuentas
        End Get
    End Property
    Public ReadOnly Property XSD_Conf_Proveedores() As String
        Get
            Return My.Resources.XSDProveedores
        End Get
    End Property
    Public ReadOnly Property XSD_Conf_CuentasExplotacion() As String
        Get
            Return My.Resources.XSDCuentaExplotacion
        End Get
    End Property
    Public ReadOnly Property XSD_Conf_Impuestos() As String
        Get
            Return My.Resources.XSDImpuestos
        End Get
    End Property
    Public ReadOnly Property XSD_Conf_TipoDocumentos() As String
        Get
            Return My.Resources.XSDTiposDocumentos
        End Get
    End Property
    Public ReadOnly Property XSD_Conf_TiposDatos() As String
        Get
            Return My.Resources.XSDTiposDatos
        End Get
    End Property

    ''' <summary>
    ''' These public auto-properties are the storage that the matching properties further down read
    ''' and write. VB names are case-insensitive, so the ones whose names only differ by case refer
    ''' to this same member. Reading or writing these names skips any clamping done in the wrapping
    ''' property.
    ''' </summary>
    Public Property _posicionTamanoRectanguloCoordenadasDimensiones_DimensionAlto As Decimal
    Public Property _imagenFirmaPath As String
    Public Property _ENI As Boolean
    Public Property _ENI_Organo As String
    Public Property _ENI_TipoDocumental As String

#Region "Configuraciones Firma"

    ''' <summary>
    ''' The signature flags below are plain toggles with no checks between them. For example, both
    ''' PaginaDondeDibujarFirma options, or both PosicionTamanorectanguloFirma options, can be True
    ''' at once, and the code that reads them decides which one wins.
    ''' </summary>
    Public Property HacerfirmaVisible As Boolean
        Get
            Return _hacerFirmaVisible
        End Get
        Set(value As Boolean)
            _hacerFirmaVisible = value
        End Set
    End Property

    Public Property OcultarInformacionValidezEnfirmaVisible As Boolean
        Get
            Return _ocultarInformacionValidezEnfirmaVisible
        End Get
        Set(value As Boolean)
            _ocultarInformacionValidezEnfirmaVisible = value
        End Set
    End Property

    Public Property TextoPersonalizadoFirmaVisible As Boolean
        Get
            Return _textoPersonalizadoFirmaVisible
        End Get
        Set(value As Boolean)
            _textoPersonalizadoFirmaVisible = value
        End Set
    End Property
    Public Property TextoPersonalizado As String
        Get
            Return _textoPersonalizado
        End Get
        Set(value As String)
            _textoPersonalizado = value
        End Set
    End Property
    Public Property PaginaDondeDibujarFirmaPrimeraPagina As Boolean
        Get

            Return _paginaDondeDibujarFirmaPrimeraPagina
        End Get
        Set(value As Boolean)
            _paginaDondeDibujarFirmaPrimeraPagina = value
        End Set
    End Property
    Public Property PaginaDondeDibujarFirmaUltimaPagina As Boolean
        Get
            Return _paginaDondeDibujarFirmaUltimaPagina
        End Get
        Set(value As Boolean)
            _paginaDondeDibujarFirmaUltimaPagina = value
        End Set
    End Property

    Public Property PaginaDondeDibujarFirmaNumeroFijo As Boolean
        Get
            Return _paginaDondeDibujarFirmaNumeroFijo
        End Get
        Set(value As Boolean)
            _paginaDondeDibujarFirmaNumeroFijo = value
        End Set
    End Property
    ''' <summary>
    ''' The page number is read back as at least 2, while the setter stores the value unchanged.
    ''' Storing 0 or 1 reads back as 2, storing 1.5 reads back as 2, and storing 2.5 or 7 reads back
    ''' unchanged. Being a Decimal, the value is not rounded to a whole page here.
    ''' </summary>
    Public Property NumeroPaginaDibujarFirma As Decimal
        Get
            ' Also covers negative values and the Decimal default of 0, so a setting that was
            ' never assigned reads back as page 2.
            If _numeroPaginaDibujarFirma < 2 Then
                Return 2
            End If
            Return _numeroPaginaDibujarFirma
        End Get
        Set(value As Decimal)
            _numeroPaginaDibujarFirma = value
        End Set
    End Property
    Public Property IncluirInformacionVisibleFirmaTodasPaginas As Boolean
        Get
            Return _incluirInformacionVisibleFirmaTodasPaginas
        End Get
        Set(value As Boolean)
            _incluirInformacionVisibleFirmaTodasPaginas = value
        End Set
    End Property

    Public Property PosicionTamanorectanguloFirmaPorDefecto As Boolean
        Get
            Return _posicionTamanorectanguloFirmaPorDefecto
        End Get
        Set(value As Boolean)
            _posicionTamanorectanguloFirmaPorDefecto = value
        End Set
    End Property

    Public Property PosicionTamanorectanguloFirmaPersonalizado As Boolean
        Get
            Return _posicionTamanorectanguloFirmaPersonalizado
        End Get
        Set(value As Boolean)
            _posicionTamanorectanguloFirmaPersonalizado = value
        End Set
    End Property
    ''' <summary>
    ''' The horizontal and vertical coordinates have no floor or range check, unlike the width and
    ''' height below, so negative or very large values are returned as stored.
    ''' </summary>
    Public Property PosicionTamanoRectanguloCoordenadasDimensiones_CoordenaHorizontal As Decimal
        Get
            Return _posicionTamanoRectanguloCoordenadasDimensiones_CoordenaHorizontal
        End Get
        Set(value As Decimal)
            _posicionTamanoRectanguloCoordenadasDimensiones_CoordenaHorizontal = value
        End Set
    End Property

    Public Property PosicionTamanoRectanguloCoordenadasDimensiones_CoordenadaVertical As Decimal
        Get
            Return _posicionTamanoRectanguloCoordenadasDimensiones_CoordenadaVertical
        End Get
        Set(value As Decimal)
            _posicionTamanoRectanguloCoordenadasDimensiones_CoordenadaVertical = value
        End Set
    End Property

    ''' <summary>
    ''' The width getter applies a floor of 0.2. A stored 0.1, 0 or -3 reads back as 0.2, while 0.2
    ''' and 5 read back unchanged. The setter keeps the raw value, so the floor only applies to
    ''' reads through this property.
    ''' </summary>
    Public Property PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho As Decimal
        Get
            If _posicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho < 0.2D Then
                Return 0.2D
            End If
            Return _posicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho
        End Get
        Set(value As Decimal)
            _posicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho = value
        End Set
    End Property

    ''' <summary>
    ''' Same 0.2 floor as the width. Its storage is the public auto-property with the same name in
    ''' different case, so reading that member directly can give a value below 0.2, such as 0.
    ''' </summary>
    Public Property PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAlto As Decimal
        Get
            If _posicionTamanoRectanguloCoordenadasDimensiones_DimensionAlto < 0.2D Then
                Return 0.2D
            End If
            Return _posicionTamanoRectanguloCoordenadasDimensiones_DimensionAlto
        End Get
        Set(value As Decimal)
            _posicionTamanoRectanguloCoordenadasDimensiones_DimensionAlto = value
        End Set
    End Property


    ''' <summary>
    ''' Wraps the public auto-property _imagenFirmaPath, so both names share one value. The path is
    ''' returned as stored, with no check that it exists or is empty.
    ''' </summary>
    Public Property ImagenFirmaPath As String
        Get

            Return _imagenFirmaPath
        End Get
        Set(value As String)
            _imagenFirmaPath = value
        End Set
    End Property


    ''' <summary>
    ''' The three ENI properties wrap the public auto-properties of the same names with a leading
    ''' underscore, so writing through either name changes the same value.
    ''' </summary>
    Public Property ENI As Boolean
        Get
            Return _ENI
        End Get
        Set(value As Boolean)
            _ENI = value
        End Set
    End Property
    Public Property ENI_Organo As String
        Get
            Return _ENI_Organo
        End Get
        Set(value As String)
            _ENI_Organo = value
        End Set
    End Property
    Public Property ENI_TipoDocumental As String
        Get
            Return _ENI_TipoDocumental
        End Get
        Set(value As String)
            _ENI_TipoDocumental = value
        End Set
    End Property


    ''' <summary>
    ''' PdfEncriptar only records the choice. The owner and user passwords below are plain strings
    ''' that this class stores and returns as given.
    ''' </summary>
    Public Property PdfEncriptar As Boolean
        Get

            Return _pdfEncriptar
        End Get
        Set(value As Boolean)
            _pdfEncriptar = value
        End Set
    End Property
    ''' <summary>
    ''' When nothing is stored, the SHA setting defaults to the text "256". Nothing and "" both
    ''' return "256", but a string of spaces is not empty and is returned as is. Assigning Nothing
    ''' or "" therefore brings back the default on the next read.
    ''' </summary>
    Public Property PdfSha As String
        Get
            If String.IsNullOrEmpty(_pdfSha) Then
                Return "256"
            Else
                Return _pdfSha
            End If

        End Get
        Set(value As String)
            _pdfSha = value
        End Set
    End Property
    Public Property PdfEncriptarContrasenaPropetario As String
        Get
            Return _pdfEncriptarContrasenaPropetario
        End Get
        Set(value As String)
            _pdfEncriptarContrasenaPropetario = value
        End Set
    End Property
    Public Property PdfEncriptarContrasenaUsuario As String
        Get
            Return _pdfEncriptarContrasenaUsuario
        End Get
        Set(value As String)
            _pdfEncriptarContrasenaUsuario = value
        End Set
    End Property
    ''' <summary>
    ''' PdfAddMetadatos, ConvertirPdftoPdfA and RutaArchivoMetadatos are independent values. The
    ''' metadata path is not checked or tied to the flag here.
    ''' </summary>
    Public Property PdfAddMetadatos As Boolean
        Get
            Return _pdfAddMetadatos
        End Get
        Set(value As Boolean)
            _pdfAddMetadatos = value
        End Set
    End Property
    Public Property ConvertirPdftoPdfA As Boolean
        Get
            Return _convertirPdftoPdfA
        End Get
        Set(value As Boolean)
            _convertirPdftoPdfA = value
        End Set
    End Property
    Public Property RutaArchivoMetadatos As String
        Get
            Return _rutaArchivoMetadatos
        End Get
        Set(value As String)
            _rutaArchivoMetadatos = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The barcode and TIFF settings from here down use the older VB style, assigning the property
    ''' name inside Get to set the return value. The behaviour is the same as Return.
    ''' </summary>
    Public Property SeparacionPorCodigoDeBarras() As Integer
        Get
            SeparacionPorCodigoDeBarras = m_SeparacionPorCodigoDeBarras
        End Get
        Set(ByVal value As Integer)
            m_SeparacionPorCodigoDeBarras = value
        End Set
    End Property
    ''' <summary>
    ''' Position, expected type and search mask of the barcode are free strings with no format check
    ''' here.
    ''' </summary>
    Public Property PosicioncodigoBarras() As String
        Get
            PosicioncodigoBarras = Me.m_PosicioncodigoBarras
        End Get
        Set(ByVal value As String)
            Me.m_PosicioncodigoBarras = value
        End Set
    End Property
    Public Property TipoEsperadoCodigoBarras() As String
        Get
            TipoEsperadoCodigoBarras = Me.m_TipoEsperadoCodigoBarras
        End Get
        Set(ByVal value As String)
            Me.m_TipoEsperadoCodigoBarras = value
        End Set
    End Property

    ''' <summary>
    ''' The TIFF compression type is an Integer code stored without a range check.
    ''' </summary>
    Public Property TipoCompresionTif() As Integer
        Get
            TipoCompresionTif = Me.m_tipoCompresionTif
        End Get
        Set(ByVal value As Integer)
            Me.m_tipoCompresionTif = value
        End Set
    End Property

    Public Property MascaraBusquedaCodeBar() As String
        Get
            MascaraBusquedaCodeBar = Me.m_MascaraBusquedaCodeBar
        End Get
        Set(ByVal value As String)
            Me.m_MascaraBusquedaCodeBar = value
        End Set
    End Property

    ''' <summary>
    ''' GestionPeriodosCerrados, FacturasONotas, CopiarOMover and ControlDuplicados are Integer
    ''' codes that are stored as given. Their meaning is decided by whatever code reads them.
    ''' </summary>
    Public Property GestionPeriodosCerrados() As Integer
        Get
            GestionPeriodosCerrados = Me.m_GestionPeriodosCerrados
        End Get
        Set(ByVal value As Integer)
            Me.m_GestionPeriodosCerrados = value
        End Set
    End Property


    Public Property FacturasONotas() As Integer
        Get
            FacturasONotas = Me.m_FacturasONotas
        End Get
        Set(ByVal value As Integer)
            Me.m_FacturasONotas = value
        End Set
    End Property

    Public Property CopiarOMover() As Integer
        Get
            CopiarOMover = Me.m_CopiarOMover
        End Get
        Set(ByVal value As Integer)
            Me.m_CopiarOMover = value
        End Set
    End Property

    Public Property ControlDuplicados() As Integer
        Get
            ControlDuplicados = Me.m_ControlDuplicados
        End Get
        Set(ByVal value As Integer)
            Me.m_ControlDuplicados = value
        End Set
    End Property

    ''' <summary>
    ''' Basededatos keeps an Integer selector and BBDDConfig keeps a string. Both are stored and
    ''' returned unchanged.
    ''' </summary>
    Public Property Basededatos() As Integer
        Get
            Basededatos = Me.m_basededatos
        End Get
        Set(ByVal value As Integer)
            Me.m_basededatos = value
        End Set
    End Property
    Public Property BBDDConfig() As String
        Get
            BBDDConfig = Me.m_BBDDConfig
        End Get
        Set(ByVal value As String)
            Me.m_BBDDConfig = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike its neighbours, this setter only accepts 0 or 1. Any other value is silently ignored
    ''' and the earlier value stays: setting 1 stores 1, then setting 2 or -1 still leaves 1.
    ''' </summary>
    Public Property NoMostrarAviso90() As Integer
        Get
            NoMostrarAviso90 = Me.m_NoMostrarAviso90
        End Get
        Set(ByVal value As Integer)
            ' And evaluates both sides without short-circuit, which is harmless here because both
            ' sides are plain comparisons on the same Integer.
            If value >= 0 And value < 2 Then
                Me.m_NoMostrarAviso90 = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' NoMostrarAviso95 has no range check, so any Integer is kept, unlike NoMostrarAviso90.
    ''' </summary>
    Public Property NoMostrarAviso95() As Integer
        Get
            NoMostrarAviso95 = Me.m_NoMostrarAviso95
        End Get
        Set(ByVal value As Integer)
            Me.m_NoMostrarAviso95 = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a String, not a number or date, so its format is whatever the caller writes in.
    ''' </summary>
    Public Property MostrarAvisoCadaDia() As String
        Get
            MostrarAvisoCadaDia = Me.m_MostrarAvisoCadaDia
        End Get
        Set(ByVal value As String)
            Me.m_MostrarAvisoCadaDia = value
        End Set
    End Property

    ''' <summary>
    ''' Si el valor es True mostrará un cuadro para hacer zoom en los datos que se interpretan
    ''' </summary>
    ''' <value>Si el valor es True mostrará un cuadro para hacer zoom en los datos que se interpretan</value>
    ''' <returns>Si el valor es True debe mostrar un cuadro para hacer zoom en los datos que se interpretan</returns>
    Public Property MostrarCuadroZoomDatos As Boolean
        Get
            Return _MostrarCuadroZoomDatos
        End Get
        Set(value As Boolean)
            _MostrarCuadroZoomDatos = value
        End Set
    End Property

    ''' <summary>
    ''' Si es true utilizará el OCR de Cognitivo
    ''' </summary>
    ''' <value>Si es true utilizará el OCR de Cognitivo</value>
    ''' <returns>Si es true utilizará el OCR de Cognitivo</returns>
    ''' <remarks>Si es true utilizará el OCR de Cognitivo</remarks>
    Public Property UtilizarOCRcognitivo As Boolean
        Get
            Return _utilizarOCRcognitivo
        End Get
        Set(value As Boolean)
            _utilizarOCRcognitivo = value
        End Set
    End Property

    ''' <summary>
    ''' key para acceder al OCR Cognitivo
    ''' </summary>
    ''' <value>key para acceder al OCR Cognitivo</value>
    ''' <returns>key para acceder al OCR Cognitivo</returns>
    Public Property OcrCognitivoKey As String
        Get
            Return _ocrCognitivoKey
        End Get
        Set(value As String)
            _ocrCognitivoKey = value
        End Set
    End Property

    ''' <summary>
    ''' Extremo para acceder al OCR Cognitivo
    ''' </summary>
    ''' <value>Extremo para acceder al OCR Cognitivo</value>
    ''' <returns>Extremo para acceder al OCR Cognitivo</returns>
    Public Property OcrCognitivoExtremo As String
        Get
            Return _ocrCognitivoExtremo
        End Get
        Set(value As String)
            _ocrCognitivoExtremo = value
        End Set
    End Property

    ''' <summary>
    ''' Indica si utiliza o no el OCRformRecognizer
    ''' </summary>
    ''' <value>Si es True indica utilizar el OCR FormRecognizer</value>
    ''' <returns>Si es True indica utilizar el OCR FormRecognizer</returns>
    Public Property UtilizarOCRFormRecognizer As Boolean
        Get
            Return _utilizarOCRFormRecognizer
        End Get
        Set(value As Boolean)
            _utilizarOCRFormRecognizer = value
        End Set
    End Property

    ''' <summary>
    ''' Key para acceder a OCR FormRecognizer
    ''' </summary>
    ''' <value>Key para acceder a OCR FormRecognizer</value>
    ''' <returns>Key para acceder a OCR FormRecognizer</returns>
    Public Property OCRFormRecognizerKey As String
        Get
            Return _OCRFormRecognizerKey
        End Get
        Set(value As String)
            _OCRFormRecognizerKey = value
        End Set
    End Property

    ''' <summary>
    ''' Extremo para acceder al OCR FormRecognizer
    ''' </summary>
    ''' <value>Extremo para acceder al OCR FormRecognizer</value>
    ''' <returns>Extremo para acceder al OCR FormRecognizer</returns>
    Public Property OCRFormRecognizerExtremo As String
        Get
            Return _OCRFormRecognizerExtremo
        End Get
        Set(value As String)
            _OCRFormRecognizerExtremo = value
        End Set
    End Property

    ''' <summary>
    ''' Indica si se intepretan los conceptos o no
    ''' </summary>
    ''' <value>Si es true se interpretan los conceptos</value>
    ''' <returns>Si es true se interpretan los conceptos</returns>
    Public Property GetConceptosOCRFormRecognizer As Boolean
        Get
            Return _GetConceptosOCRFormRecognizer
        End Get
        Set(value As Boolean)
            _GetConceptosOCRFormRecognizer = value
        End Set
    End Property

    ''' <summary>
    ''' The document type is a free string, with no check against the values the
    ''' XSD_Conf_TipoDocumentos resource describes.
    ''' </summary>
    Public Property TipoDocumento() As String
        Get
            TipoDocumento = m_TipoDocumento
        End Get
        Set(ByVal value As String)
            m_TipoDocumento = value
        End Set
    End Property

    ''' <summary>
    ''' ContadorSeparador is an Integer stored without checks, so negative values are kept.
    ''' </summary>
    Public Property ContadorSeparador() As Integer
        Get
            ContadorSeparador = Me.m_contadorseparador
        End Get
        Set(ByVal value As Integer)
            Me.m_contadorseparador = value
        End Set

    End Property

    ''' <summary>
    ''' The Twain choice is stored as an Integer and not a Boolean, so values other than 0 and 1 are
    ''' kept as given.
    ''' </summary>
    Public Property USarTwain32() As Integer
        Get
            USarTwain32 = Me._uSarTwain32
        End Get
        Set(ByVal value As Integer)
            Me._uSarTwain32 = value
        End Set
    End Property


End Class
End Namespace
