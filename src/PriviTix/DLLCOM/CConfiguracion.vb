' Holds one configuration object that is exposed to COM. Most settings are Integer or String
' properties over private fields, and most setters quietly ignore values outside an accepted
' range, so the old value stays. Methods that change folders, the certificate or the extended
' configuration file return an Integer code instead of throwing. A code from 1 to 9 is an index
' into Excepciones, 0 means success and 500 means an unexpected exception. The message for the
' last failure is kept in m_UltimaExcepcion until UltimaExcepcion reads and clears it, and the
' CasoExcepcion overloads translate between codes and messages.
Imports System.Xml
Imports DalteRix
Imports LorroRa
Imports ObmezaDocDigitizer
Imports PrileZo

Namespace DLLCOM
<Global.System.Runtime.InteropServices.Guid("6EA62038-707E-4f19-BD05-346CB3706EBE"),
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Partial Public Class CConfiguracion
    Implements _CConfiguracion

    ''' <summary>
    ''' These three are the GUIDs of the class and of _CConfiguracion. Changing them gives the class a
    ''' new COM identity, and clients registered against the old one no longer find it.
    ''' </summary>
    Friend Const ClassId As String = "6EA62038-707E-4f19-BD05-346CB3706EBE"
    Friend Const InterfaceId As String = "9EBD1ADC-53DA-47f7-85E6-D81D0CA16797"
    Friend Const EventsId As String = "EF2C90BD-0F53-46c3-B06F-B230D64D15BF"
    Dim m_UltimaExcepcion As String
    Dim ExcepcionYaComentada As Boolean
    Friend Const C_refHomologacion As String = "0520A319F218D85C"

    ''' <summary>
    ''' Values of IntegracionSap: the SAP integration stores its data in AS400.
    ''' </summary>
    Public Enum BbddActiva
        ''' <summary>
        ''' The numeric values are what the Integer setting holds, so renumbering them changes the
        ''' meaning of values already stored.
        ''' </summary>
        SQLite = 0
        AccessAS400 = 1
    End Enum

    ''' <summary>
    ''' Values of OrdenZonasNoContablesContables.
    ''' </summary>
    Public Enum EOrdenZonasNoContablesContables
        ''' <summary>
        ''' The two orderings map to 0 and 1. Keep the numbers stable for the same reason as
        ''' BbddActiva.
        ''' </summary>
        orNotasDespiezadas = 0
        orFacturas = 1
    End Enum

#Region "Declaraciones"

    ''' <summary>
    ''' Set only by CambiarConfiguracionEx when the backup copy cannot be moved to the requested
    ''' path. It then keeps the requested path, while m_ConfiguracionExtendida points at the backup
    ''' inside DirectorioConfiguracionUsuario.
    ''' </summary>
    Dim m_ConfiguracionExtendida_Real As String 'en caso de que exista code otra configuración y no permita escribir en el archivo
    Friend m_proveedores_real As String
    Friend m_cuentas_real As String
    Friend m_impuestos_real As String
    Friend m_tiposdatos_real As String
    Friend m_tiposdocumentos_real As String


    'Configuracion extendida y configuracion dinamica
    Private Const C_OPCIONES As String = "OPCIONES"
    Private Const C_TIPO_GESTION As String = "tipogestion"
    Private Const C_PROGRAMA_IMAGENES As String = "programaimagenes"
    Dim m_ProgramaImagenes As Integer
    Private Const C_COMPRESION_IMAGENES As String = "compresionimagenes"
    ''' <summary>
    ''' Stays within 200 to 600 inclusive once assigned through CompresionImagenes, because the
    ''' setter ignores anything else.
    ''' </summary>
    Dim m_CompresionImagenes As Integer
    Private Const C_NO_PROCESADAS As String = "noprocesadas"
    ''' <summary>
    ''' Changed only through CambiarNoProcesadas, which requires the folder to exist at the moment
    ''' of the call. Procesadas below follows the same rule through CambiarProcesadas.
    ''' </summary>
    Dim m_NoProcesadas As String
    Private Const C_PROCESADAS As String = "procesadas"
    Dim m_Procesadas As String
    Private Const C_UTILIZAR_ADF As String = "utilizaradf"
    Private Const C_A_PARTIR_DE As String = "apartirde"
    Private Const C_NO_MOSTRAR_FORM As String = "nomostrarform"
    Private Const C_ESCANER_ASOCIADO As String = "escanerasociado"
    ''' <summary>
    ''' Filled by SeleccionarEscaner from the device the user picks in the selection dialog, or set
    ''' directly with no check.
    ''' </summary>
    Dim m_EscanerAsociado As String


    Private Const C_EXPORTAR_TXT As String = "exportartxt"
    Private Const C_EXPORTAR_XML As String = "exportarxml"
    Private Const C_EXPORTAR_FACTURAE As String = "exportarfacturae"
    Private Const C_EXPORTAR_HTML As String = "exportarhtml"
    Private Const C_EXPORTAR_CSV As String = "exportarcsv"

    Private Const C_CERTIFICADO As String = "certificado"

    Private Const C_DOCDIGITIZER As String = "docdigitizer"
    Private Const C_DOCDIGITIZER_URL As String = "docdigitizerurl"
    Dim m_DocDigitizerUrl As String
    Private Const C_DOCDIGITIZER_PASS As String = "docdigitizerpass"
    Dim m_DocDigitizerPass As String
    Private Const C_DOCDIGITIZER_CONCEPTOS As String = "docdigitizerconceptos"
    ''' <summary>
    ''' Starts as the string "0", not Nothing, so reading DocDigitizerConceptos before any
    ''' assignment gives "0". The setter stores any string, null included.
    ''' </summary>
    Dim m_DocDigitizerConceptos As String = "0"

    Private Const C_MOSTRAR_DRIVER_TWAIN As String = "mostrardrivertwain"
    Private Const C_DUPLEX As String = "duplex"
    Dim m_Duplex As Integer
    Private Const C_OMITIR_TIFF As String = "omitirtiff"

    'Configuración Extendida
    'Opcionalmente se permite utilizar un archivo de configuración extendida
    'que permita personalizar aun más el funcionamiento de DigiFactIn
    Private Const C_CONFIGURACION_EXTENDIDA As String = "configuracionextendida"
    ''' <summary>
    ''' Assigned only at the end of a successful CambiarConfiguracionEx, so it always names a file
    ''' that existed and passed the schema check at that time.
    ''' </summary>
    Dim m_ConfiguracionExtendida As String


    'Sellado de tiempos

    Private Const C_MOSTRAR_INFO As String = "mostrarinfo"

    Private Const C_SELLADO_DE_TIEMPO As String = "selladotiempo"
    Private Const C_WEB_SELLADO_DE_TIEMPO As String = "webselladotiempo"
    Private m_WebSelladoTiempo As String
    Private Const C_USER_SELLADO_DE_TIEMPO As String = "userselladotiempo"
    Private m_UserSelladoTiempo As String
    Private Const C_PAS_SELLADO_DE_TIEMPO As String = "passelladotiempo"
    ''' <summary>
    ''' Starts as an empty string, unlike the user and web fields above, which start as Nothing
    ''' until assigned.
    ''' </summary>
    Private m_PasSelladoTiempo As String = ""

    Private Const C_RUTA_DE_EXPORTACION_FACTURAE As String = "rutaexportacionfacturae"
    Private m_rutaExportacionFacturaE As String

    Private Const C_RUTA_EXPORTACION_CSV As String = "rutaexportacioncsv"
    Private m_rutaExportacionCSV As String

    'OCR Inteligente
    Private Const C_OCR_INTELIGENTE As String = "ocrinteligente"
    Private Const C_AUTO_CORREGIR As String = "autocorregir"

    'Ruta de guardado para  plantillas 
    Private Const C_RUTA_GUARDAR_PLANTILLAS As String = "rutaguardarplantillas"
    Dim m_RutaGuardarPlantillas As String
    'Rutas de busqueda de plantillas 
    Private Const C_RUTAS_PLANTILLAS As String = "rutasplantillas"
    Dim m_RutasPlantillas As String

    Private Const C_ANYO_EN_CURSO As String = "anyocurso"
    Private m_AnyoCurso As Integer
    Private Const C_MES_CURSO As String = "mescurso"
    Private m_MesCurso As Integer

    Private Const C_ACTUALIZACION_AUTOMATICA As String = "actualizacionautomatica"
    Private m_Actualizador As CActualizador
    ''' <summary>
    ''' Exposed only through the Friend TiposIVA property, so it is reachable within the assembly
    ''' but not through the COM interface.
    ''' </summary>
    Private m_TiposIVA As ColTiposIVA

    Private Const C_INTEGRACION_SAP As String = "integracionsap"
    Private m_IntegracionSap As Integer

    Private Const C_LOG_MANTENIMIENTO As String = "logmantenimiento"
    Private m_LogMantenimiento As Integer
    Private Const C_NIVEL_LOG_MANTENIMIENTO As String = "nivellogmantenimiento"
    Private m_NivelLogMantenimiento As Integer

    'Constantes de Clasificación automática
    Private Const C_AUTODETECTARPROVEEDORES As String = "autodetectarproveedores"
    Private Const C_MOSTRARSIEMPREAUTOPROV As String = "mostrarsiempreautoprov"
    'Archivos de configuracion
    Private Const C_DIRCONFIGAUTOPROVEEDORES As String = "dirconfigautoproveedores"

    Private Const C_LEERIMPORTE As String = "leerimporte"

    Private Const C_XML_CONFIG_PROVEEDORES As String = "xmlconfigproveedores"
    Private m_XMLConfigProveedores As String
    Private Const C_XML_CONFIG_CUENTAS_EXPLOTACION As String = "xmlconfigcuentasexplotacion"
    Private m_XMLConfigCuentasExplotacion As String
    Private Const C_XML_CONFIG_IMPUESTOOS As String = "xmlconfigimpuestos"
    Private m_XMLConfigImpuestos As String
    Private Const C_XML_CONFIG_TIPO_DOCUMENTOS As String = "xmlconfigtipodocumentos"
    Private m_XMLConfigTiposDocumentos As String
    Private Const C_SELECCION_TIPO_IMPUESTOS As String = "selecciontipoimpuestos"
    Private m_SeleccionTipoImpuestos As String
    Private Const C_XML_CONFIG_TIPO_DATOS As String = "xmlconfigtipodatos"
    Private m_XMLConfigTiposDatos As String
    Private Const C_MOSTRAR_POR_NOMBRE As String = "mostrarpornombre"
    Private Const C_CUENTA_POR_DEFECTO As String = "cuentapordefecto"
    Private m_CuentaPorDefecto As String

    'Constante de configuración de extensiones
    Private Const C_EXTENDER_PLUGIN As String = "extenderplugin"
    Private Const C_EJECUTAR_PLUGINS_AL_REGISTRAR As String = "ejecutarpluginsalregistrar"

    'Coherencia Fiscal
    Private Const C_ORDENZONAS_NOCONTABLES_CONTABLES As String = "ordenzonasnocontablescontables"


    'Personalizacion de la aplicación
    Private Const C_ICONO As String = "icono"
    Private Const C_NOMBRE_PROGRAMA As String = "nombreprograma"
    Private Const C_COLORDEFONDO As String = "colordefondo"
    Private Const C_VERSION As String = "version"
    Private Const C_ADVERTENCIASOCR As String = "advertenciasocr"


    Private Const C_PAGINASEPARADORA As String = "paginaseparadora"

    Private Const C_RECARGARBUSQUEDA As String = "recargarbusqueda"

    Private Const C_SELECCIONARCERTIFICADOALESCANEAR As String = "seleccionarcertificadoalescanear"


    'Permisos

    'Firma Visible
#Region "Firma Visible"
    'Parametros Firma Visible
    Private Const C_HACERFIRMAVISIBLE As String = "hacerfirmavisble"
    Dim _hacerFirmaVisible As Boolean
    Private Const C_OCULTARINFORMACIONVALIDEZFIRMAVISBLE As String = "ocultarinformacionvalidezfirmavisble"
    Dim _ocultarInformacionValidezEnfirmaVisible As Boolean
    Private Const C_TEXTOPERSONALIZADOFIRMAVISIBLE As String = "textopersonalizadofirmavisible"
    Dim _textoPersonalizadoFirmaVisible As Boolean
    Private Const C_TEXTOPERSONALIZADO As String = "textopersonalizado"
    Dim _textoPersonalizado As String


    Private Const C_PAGINADONDEDIBUJARPRIMERAFIRMAPRIMERAPAGINA As String = "paginadondedibujarprimerafirmaprimerapagina"
    ''' <summary>
    ''' Together with _paginaDondeDibujarFirmaUltimaPagina and _paginaDondeDibujarFirmaNumeroFijo,
    ''' this flag selects the page that receives the visible signature. Only the fixed-number choice
    ''' has a companion value, _numeroPaginaDibujarFirma.
    ''' </summary>
    Dim _paginaDondeDibujarFirmaPrimeraPagina As Boolean

    Private Const C_PAGINADONDEDIBUJARFIRMAULTIMAPAGINA As String = "paginadondedibujarfirmaultimapagina"
    Dim _paginaDondeDibujarFirmaUltimaPagina As Boolean

    Private Const C_PAGINADONDEDIBUJARFIRMANUMEROFIJO As String = "paginadondedibujarfirmanumerofijo"
    Dim _paginaDondeDibujarFirmaNumeroFijo As Boolean
    Private Const C_NUMEROPAGINADIBUJARFIRMA As String = "numeropaginadibujarfirma"
    Dim _numeroPaginaDibujarFirma As Decimal


    Private Const C_INCLUIRINFORMACIONVISIBLEFIRMATODASPAGINAS As String = "incluirinformacionvisiblefirmatodaspaginas"
    Dim _incluirInformacionVisibleFirmaTodasPaginas As Boolean


    Private Const C_POSICIONTAMANORECTANGULOFIRMAPORDEFECTO As String = "posiciontamanorectangulofirmapordefecto"
    Dim _posicionTamanorectanguloFirmaPorDefecto As Boolean

    Private Const C_POSICIONTAMANORECTANGULOFIRMAPERSONALIZADO As String = "posiciontamanorectangulofirmapersonalizado"
    Dim _posicionTamanorectanguloFirmaPersonalizado As Boolean


    Private Const C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_COORDENADAHORIZONTAL As String = "posiciontamanorectangulocoordenadasdimensionescoordenadahorizontal"
    ''' <summary>
    ''' The rectangle's horizontal and vertical coordinates, with its width in
    ''' _posicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho, are Decimal so fractional
    ''' positions can be held.
    ''' </summary>
    Dim _posicionTamanoRectanguloCoordenadasDimensiones_CoordenaHorizontal As Decimal

    Private Const C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_COORDENADAVERTICAL As String = "posiciontamanorectangulocoordenadasdimensionescoordenadavertical"
    Dim _posicionTamanoRectanguloCoordenadasDimensiones_CoordenadaVertical As Decimal

    Private Const C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_DIMENSIONANCHO As String = "posiciontamanorectangulocoordenadasdimensionesdimensionancho"
    Dim _posicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho As Decimal
    Private Const C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_DIMENSIONALTO As String = "posiciontamanorectangulocoordenadasdimensionesdimensionalto"


    Private Const C_IMAGENFIRMAPATH As String = "imagenfirmapath"
#End Region

    'ENI
    Private Const C_ENI As String = "eni"
    Private Const C_ORGANO As String = "eni_organo"
    Private Const C_TIPODOCUMENTAL As String = "eni_tipodocumental"


    'PdfNet
    Private Const C_PDFENCRIPTAR As String = "pdfencriptar"
    Dim _pdfEncriptar As Boolean

    Private Const C_PDFSHA As String = "sha"
    Dim _pdfSha As String

    Private Const C_PDFENCRIPTARCONTRASENAPROPETARIO As String = "pdfencriptarcontrasenapropetario"
    Dim _pdfEncriptarContrasenaPropetario As String

    Private Const C_PDFENCRIPTARCONTRASENAUSUARIO As String = "pdfencriptarcontrasenausuario"
    Dim _pdfEncriptarContrasenaUsuario As String

    Private Const C_PDFADDMETADATOS As String = "pdfaddmetadatos"
    Dim _pdfAddMetadatos As Boolean

    Private Const C_CONVERTIRPDFA As String = "convertirpdfa"
    Dim _convertirPdftoPdfA As Boolean

    Private Const C_RUTAARCHIVOMETADATOS As String = "rutaarchivometadatos"
    Dim _rutaArchivoMetadatos As String

    'Separación por Código de barras
    Private Const C_SeparacionPorCodigoDeBarras As String = "separacionporcodigodebarras"
    Private Const C_PosicioncodigoBarras As String = "posicioncodigodebarras"
    Private Const C_TipoEsperadoCodigoBarras As String = "tipoesperadocodigodebarras"
    Private Const C_TipoCompresionTif As String = "tipocompresiontif"
    Private Const C_MascaraBusquedaCodeBar As String = "mascarabusquedacodebar"

    'Tratamiento de periodos cerrados
    Private Const C_GESTIONPERIODOSCERRADOS As String = "gestionperiodoscerrados"

    'Facturas o Abonos
    Private Const C_FACTURASONOTAS As String = "facturasonotas"

    'CopiarOMoverFicherosOrigen
    Private Const C_COPIAROMOVER As String = "copiaromover"

    'ControlDeDuplicados
    Private Const C_CONTROLDUPLICADOS As String = "controlduplicados"

    'BaseDeDatos por defecto
    Private Const C_BASEDEDATOS As String = "basededatos"
    Private m_basededatos As Integer
    Private Const C_BBDD_CONFIG As String = "pathbasedatos"
    Private m_BBDDConfig As String

    'Avisos de memoria
    Private Const C_NO_MOSTRAR_AVISO_90 As String = "nomostraraviso90"
    Private Const C_NO_MOSTRAR_AVISO_95 As String = "nomostraraviso95"
    Private Const C_MOSTRAR_AVISO_CADA_DIA As String = "mostraravisocadadia"

    'parámetro para mostrar o no el cuadro de zoom a los datos
    Private Const C_MOSTRAR_CUADRO_ZOOM As String = "mostrarcuadrozoom"

    'Parametros de OCR Cognitivo Reconocimiento
    Private Const C_UTILIZAR_OCR_COGNITIVO As String = "utilizarocrcognitivo"
    Private Const C_OCR_COGNITIVO_KEY As String = "ocrcognitivokey"
    Private Const C_OCR_COGNITIVO_EXTREMO As String = "ocrcognitivoextremo"

    'Parametros de OCR Form Recognizer Reconocimiento
    Private Const C_UTILIZAR_OCR_FormRecognizer As String = "utilizarocrformrecognizer"
    Private Const C_OCR_FormRecognizer_KEY As String = "ocrformrecognizerkey"
    Private Const C_OCR_FormRecognizer_EXTREMO As String = "ocrformrecognizerextremo"


    'Parametros de ConteptosAutomaticos en OCR_FormRecognizer
    Private Const C_GetConceptos_OCR_FormRecognizer As String = "getconceptosocrformrecognizer"


    Private Const C_TIPO_DOCUMENTO As String = "tipodocumento"
    ''' <summary>
    ''' Shared, so one value is common to every instance of the class. Assigning it through one
    ''' object changes what all the others see, and its starting value is "Factura Certificada".
    ''' </summary>
    Private Shared m_TipoDocumento As String = "Factura Certificada"

    'Contador de separador, si hay una secuencia de número que se repiten.
    Private Const C_CONTADOR_SEPARADOR As String = "contadorseparador"

    Private Const C_USARTWAIN32 As String = "usartwain32"
#End Region


    ''' <summary>
    ''' Return captures the message before Finally runs, so the caller gets it and the field is
    ''' emptied afterwards. Two reads in a row give the message and then "".
    ''' </summary>
    Public ReadOnly Property UltimaExcepcion() As String Implements _CConfiguracion.UltimaExcepcion
        Get
            Try
                Return m_UltimaExcepcion
            Finally
                m_UltimaExcepcion = ""
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Code 500 returns the stored free-text message without clearing it. Any other code indexes
    ''' Excepciones directly, so a code outside the array's bounds throws IndexOutOfRangeException.
    ''' </summary>
    Public Function CasoExcepcion(ByVal Codigo As Integer) As String Implements _CConfiguracion.CasoExcepcion
        If Codigo = 500 Then
            Return m_UltimaExcepcion
        Else
            Return Excepciones(Codigo)
        End If
    End Function
    ''' <summary>
    ''' Inverse of the Integer overload. Null or empty gives 0. A known message gives its first
    ''' index in Excepciones, because Array.IndexOf stops at the first match. An unknown message is
    ''' stored in m_UltimaExcepcion and 500 is returned, so CasoExcepcion(500) can recover it later.
    ''' </summary>
    Public Function CasoExcepcion(ByVal strExcepcion As String) As Integer Implements _CConfiguracion.CasoExcepcion
        If String.IsNullOrEmpty(strExcepcion) Then Return 0
        Dim index As Integer = Array.IndexOf(Excepciones, strExcepcion)
        If index > -1 Then
            Return index
        Else
            m_UltimaExcepcion = strExcepcion
            Return 500
        End If
    End Function


    Public Property TipoGestion() As Integer Implements _CConfiguracion.TipoGestion
        Get
            Return m_TipoGestion
        End Get
        Set(ByVal Value As Integer)
            ' Accepts only 0 or 1. For example, assigning 2 or -1 leaves the previous value in
            ' place.
            If Value >= 0 And Value < 2 Then m_TipoGestion = Value
        End Set
    End Property

    Public Property ProgramaImagenes() As Integer Implements _CConfiguracion.ProgramaImagenes
        Get
            Return m_ProgramaImagenes
        End Get
        Set(ByVal Value As Integer)
            m_ProgramaImagenes = Value
        End Set
    End Property

    Public Property CompresionImagenes() As Integer Implements _CConfiguracion.CompresionImagenes
        Get
            Return m_CompresionImagenes
        End Get
        Set(ByVal Value As Integer)
            ' Bounds are exclusive: 200 and 600 are accepted, while 199 or 601 are ignored.
            If Value > 199 And Value < 601 Then m_CompresionImagenes = Value
        End Set
    End Property

    Public ReadOnly Property NoProcesadas() As String Implements _CConfiguracion.NoProcesadas
        Get
            Return m_NoProcesadas
        End Get
    End Property

    ''' <summary>
    ''' Returns 4 and sets the message from Excepciones(4) when the folder does not exist.
    ''' Directory.Exists also returns False for a null or empty path, so those inputs give 4 as
    ''' well. On success the function ends without a Return and yields the Integer default 0.
    ''' Unexpected errors are logged and give 500.
    ''' </summary>
    Public Function CambiarNoProcesadas(ByVal Carpeta As String) As Integer Implements _CConfiguracion.CambiarNoProcesadas
        Try
            If IO.Directory.Exists(Carpeta) = False Then
                m_UltimaExcepcion = Excepciones(4)
                Return 4
            End If
            m_NoProcesadas = Carpeta
        Catch ex As Exception
            Log(ex)
            m_UltimaExcepcion = ex.Message
            Return 500
        End Try
    End Function
    Public ReadOnly Property Procesadas() As String Implements _CConfiguracion.Procesadas
        Get
            Return m_Procesadas
        End Get
    End Property
    ''' <summary>
    ''' Same contract as CambiarNoProcesadas, applied to the processed-documents folder: 4 for a
    ''' missing folder, 0 on success, 500 on an exception.
    ''' </summary>
    Public Function CambiarProcesadas(ByVal Carpeta As String) As Integer Implements _CConfiguracion.CambiarProcesadas
        Try
            If IO.Directory.Exists(Carpeta) = False Then
                m_UltimaExcepcion = Excepciones(4)
                Return 4
            End If
            m_Procesadas = Carpeta
        Catch ex As Exception
            Log(ex)
            m_UltimaExcepcion = ex.Message
            Return 500
        End Try
    End Function

    Public Property utilizarADF() As Integer Implements _CConfiguracion.utilizarADF
        Get
            Return m_utilizarADF
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 And Value < 2 Then m_utilizarADF = Value
        End Set
    End Property

    Public Property APartirDE() As Integer Implements _CConfiguracion.APartirDE
        Get
            Return m_APartirDE
        End Get
        Set(ByVal value As Integer)
            ' Accepts -1 or any positive number and rejects 0 and anything below -1. For example,
            ' -1 and 5 are stored, while 0 and -3 are ignored.
            If value >= -1 AndAlso value <> 0 Then
                m_APartirDE = value
            End If
        End Set
    End Property

    Public Property NoMostrarForm() As Integer Implements _CConfiguracion.NoMostrarForm
        Get
            Return m_NoMostrarForm
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 And Value < 2 Then m_NoMostrarForm = Value
        End Set
    End Property

    Public Property EscanerAsociado() As String Implements _CConfiguracion.EscanerAsociado
        Get
            Return m_EscanerAsociado
        End Get
        Set(ByVal Value As String)
            m_EscanerAsociado = Value
        End Set
    End Property

    ''' <summary>
    ''' First checks for a compatible scanning device. If none is found, the user sees a warning and
    ''' 0 is returned. If the check itself throws, the error is only logged and the selection dialog
    ''' still opens. Accepting the dialog returns 1, and cancelling returns 0.
    ''' </summary>
    Public Function SeleccionarEscaner() As Integer Implements _CConfiguracion.SeleccionarEscaner
        Try
            If ComprobarEscaner() = False Then
                Advertencia("No se ha localizado dispositivo de digitalización compatible")
                Return 0
            End If
        Catch ex As Exception
            Log(ex)
        End Try

        Dim frm As FrmSelecDspUtilizar
        frm = New FrmSelecDspUtilizar

        If frm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' The chosen device is written to the configuration held in CUserFact.m_Configuracion,
            ' not necessarily to this instance. It goes through EscanerAsociado, whose setter
            ' stores any string.
            CUserFact.m_Configuracion.EscanerAsociado = frm.DispositivoAUtilizar
            Return 1
        Else
            Return 0
        End If
    End Function

    Public Property ExportarTXT() As Integer Implements _CConfiguracion.ExportarTXT
        Get
            Return m_ExportarTXT
        End Get
        Set(ByVal Value As Integer)
            ' The bounds -1 and 2 are exclusive, so only 0 and 1 are kept. ExportarXML,
            ' ExportarFacturaE, ExportarCSV and MostrarDriverTwain use the same check.
            If Value > -1 AndAlso Value < 2 Then m_ExportarTXT = Value
        End Set
    End Property

    Public Property ExportarXML() As Integer Implements _CConfiguracion.ExportarXML
        Get
            Return m_ExportarXML
        End Get
        Set(ByVal Value As Integer)
            If Value > -1 AndAlso Value < 2 Then m_ExportarXML = Value
        End Set
    End Property

    Public Property ExportarFacturaE() As Integer Implements _CConfiguracion.ExportarFacturaE
        Get
            Return m_ExportarFacturaE
        End Get
        Set(ByVal Value As Integer)
            If Value > -1 AndAlso Value < 2 Then m_ExportarFacturaE = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter always reports 0 and the setter discards its value, so this format can never be
    ''' switched on through this property.
    ''' </summary>
    Public Property ExportarHTML() As Integer Implements _CConfiguracion.ExportarHTML
        Get 'Devolvemos siempre cero
            Return 0
        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    Public Property ExportarCSV() As Integer Implements _CConfiguracion.ExportarCSV
        Get
            Return m_ExportarCSV
        End Get
        Set(ByVal Value As Integer)
            If Value > -1 AndAlso Value < 2 Then m_ExportarCSV = Value
        End Set
    End Property


    ''' <summary>
    ''' Read-only from outside. It changes only through AsignarCertificado, which also resets it to
    ''' "" when the certificate is rejected.
    ''' </summary>
    Public ReadOnly Property Certificado() As String Implements _CConfiguracion.Certificado
        Get
            Return m_certificado
        End Get
    End Property

    Public Property DocDigitizer() As Integer Implements _CConfiguracion.DocDigitizer
        Get
            Return m_DocDigitizer
        End Get
        Set(ByVal Value As Integer)
            m_DocDigitizer = Value
        End Set
    End Property

    Public Property DocDigitizerUrl() As String Implements _CConfiguracion.DocDigitizerUrl
        Get
            Return m_DocDigitizerUrl
        End Get
        Set(ByVal Value As String)
            m_DocDigitizerUrl = Value
        End Set
    End Property

    Public Property DocDigitizerPass() As String Implements _CConfiguracion.DocDigitizerPass
        Get
            Return m_DocDigitizerPass
        End Get
        Set(ByVal Value As String)
            m_DocDigitizerPass = Value
        End Set
    End Property

    Public Property DocDigitizerConceptos() As String Implements _CConfiguracion.DocDigitizerConceptos
        Get
            Return m_DocDigitizerConceptos
        End Get
        Set(ByVal Value As String)
            m_DocDigitizerConceptos = Value
        End Set
    End Property

    ''' <summary>
    ''' Shows an agreement that the user must accept before the certificate is taken. It returns 1
    ''' if the user declines, 9 if AceptaCertificado rejects the file, 500 on an unexpected error
    ''' and 0 on success. The inner Try swallows any failure to open the file as an X509
    ''' certificate. In that case the file is treated as a normal certificate and the standard
    ''' agreement text is shown.
    ''' </summary>
    Public Function AsignarCertificado(ByVal CertificadoDigital As String) As Integer Implements _CConfiguracion.AsignarCertificado
        Dim CertificadoDemo As Boolean
        Try

            Try
                If IO.File.Exists(CertificadoDigital) Then
                    Dim cert As New System.Security.Cryptography.X509Certificates.X509Certificate2(CertificadoDigital)
                    ' An exact, case-sensitive comparison of the subject string decides whether
                    ' the demo agreement is shown instead of the standard one.
                    If cert.Subject = "CN=Certificado de prueba Lorvivex" Then CertificadoDemo = True
                End If
            Catch
            End Try

            Dim datosAcuerdo() As Byte
            If CertificadoDemo Then
                datosAcuerdo = Text.Encoding.UTF8.GetBytes(My.Resources.CertificadoDemo)
            Else
                datosAcuerdo = Text.Encoding.UTF8.GetBytes(My.Resources.AcuerdoUsarCertificado)
            End If
            ' The chosen agreement text is turned into UTF-8 bytes and handed to the dialog as an
            ' in-memory stream, so no temporary file is written.
            Dim MemStream As New IO.MemoryStream(datosAcuerdo)


            Dim frm As New FrmAcuerdo(MemStream)
            If frm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                ' The path is stored before AceptaCertificado runs and emptied again if the check
                ' fails. After a rejection, Certificado is therefore "" rather than the earlier
                ' certificate.
                m_certificado = CertificadoDigital
                If AceptaCertificado(CertificadoDigital) = False Then
                    m_UltimaExcepcion = Excepciones(9)
                    m_certificado = ""
                    Return 9
                End If
            Else
                m_UltimaExcepcion = Excepciones(1)
                Return 1
            End If
        Catch ex As Exception
            Log(ex)
            m_UltimaExcepcion = ex.Message
            Return 500
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Delegates to CertificarDoc and folds its result into two codes. Any positive result becomes
    ''' 1, with a message box showing the helper's error except when the code is 5. Zero or a
    ''' negative result becomes 0. The ByRef parameter is passed straight through, so whatever the
    ''' helper assigns reaches the caller.
    ''' </summary>
    Public Function SeleccionarCertificado(ByRef CertificadoDigital As String) As Integer Implements _CConfiguracion.SeleccionarCertificado
        Dim CodRespuesta As Integer
        Dim Certificar As New CertificarDoc

        CodRespuesta = Certificar.SeleccionarCertificado(CertificadoDigital)
        If CodRespuesta > 0 Then
            If CodRespuesta <> 5 Then MsgBox(Certificar.UltimoError)
            Return 1
        Else
            Return 0
        End If
    End Function

    Friend Property TiposIVA() As ColTiposIVA
        Get
            Return m_TiposIVA
        End Get
        Set(ByVal Value As ColTiposIVA)
            m_TiposIVA = Value
        End Set
    End Property

    Public Property MostrarDriverTwain() As Integer Implements _CConfiguracion.MostrarDriverTwain
        Get
            Return m_MostrarDriverTwain
        End Get
        Set(ByVal Value As Integer)
            If Value > -1 AndAlso Value < 2 Then m_MostrarDriverTwain = Value
        End Set
    End Property

    Public Property Duplex() As Integer Implements _CConfiguracion.Duplex
        Get
            Return m_Duplex
        End Get
        Set(ByVal Value As Integer)
            ' Duplex and OmitirTIFF store any Integer without a range check.
            m_Duplex = Value
        End Set
    End Property
    Public Property OmitirTIFF() As Integer Implements _CConfiguracion.OmitirTIFF
        Get
            Return m_OmitirTIFF
        End Get
        Set(ByVal Value As Integer)
            m_OmitirTIFF = Value
        End Set
    End Property
    Public ReadOnly Property ConfiguracionExtendida() As String Implements _CConfiguracion.ConfiguracionExtendida
        Get
            Return m_ConfiguracionExtendida
        End Get
    End Property

    ''' <summary>
    ''' Points the extended configuration at a new XML file, with a backup file named
    ''' backup.configuracionextendida.xml in DirectorioConfiguracionUsuario as the fallback. It
    ''' returns 3 if the file and the backup are both missing, 2 if the file fails the schema check
    ''' and no usable backup remains, 500 on an unexpected error and 0 on success. The CRegFuncion
    ''' log object is disposed in Finally, so every early Return still releases it.
    ''' </summary>
    Public Function CambiarConfiguracionEx(ByVal ArchivoConfiguracion As String) As Integer Implements _CConfiguracion.CambiarConfiguracionEx
        Try
            Dim reg As CRegFuncion
            reg = Registrar("CConfiguracion", "CambiarConfiguracionEx", 3, "Se procede a cambiar la ruta del archivo de configuración", 1, 509)
            Try

                Dim Reintentar As Boolean
                Do

                    ' Each pass checks that the file exists and then validates it, and it repeats
                    ' only after a backup has been substituted. For example: the requested file is
                    ' missing, the backup exists and moving it succeeds, so the second pass finds
                    ' a valid file and the loop ends. A move empties the backup location, and the
                    ' schema fallback skips the case where the current path already is the backup.
                    ' As a result a second failure returns 2 or 3 instead of looping again.
                    Reintentar = False
                    'Comprobamos que el archivo Parametro existe y tiene un formato adecuado
                    If IO.File.Exists(ArchivoConfiguracion) = False Then
                        If IO.File.Exists(IO.Path.Combine(DirectorioConfiguracionUsuario, "backup.configuracionextendida.xml")) Then
                            Reintentar = True
                            Try
                                'Si existe una copia lo copiamos en el sitio correcto 
                                IO.File.Move(IO.Path.Combine(DirectorioConfiguracionUsuario, "backup.configuracionextendida.xml"), ArchivoConfiguracion)
                            Catch
                                ' If the backup cannot be moved to the requested path, the
                                ' requested path is remembered and the backup is used where it is.
                                ' The next pass then validates the backup path itself.
                                m_ConfiguracionExtendida_Real = ArchivoConfiguracion 'Será más fácil reemplazarlo en nuestra aplicación que en cualquier otro lado
                                ArchivoConfiguracion = IO.Path.Combine(DirectorioConfiguracionUsuario, "backup.configuracionextendida.xml")
                                'y le decimos que la nueva configuracion se encuentra en nuestro directorio
                            End Try
                        Else
                            reg.Escribir(3, "El archivo de configuracion: " & ArchivoConfiguracion & " NO EXISTE", 1, 511)
                            m_UltimaExcepcion = Excepciones(3)
                            Return 3
                        End If
                    End If

                    If ValidarContraEsquema(ArchivoConfiguracion, My.Resources.esqvalidacion) = False Then
                        reg.Escribir(3, "El archivo de configuracion: " & ArchivoConfiguracion & " NO TIENE UN ESQUEMA VÁLIDO", 1, 515)
                        ' The fallback is tried only when the current file is not already the
                        ' backup and a backup exists. Otherwise an invalid backup would be swapped
                        ' for itself.
                        If ArchivoConfiguracion <> IO.Path.Combine(DirectorioConfiguracionUsuario, "backup.configuracionextendida.xml") AndAlso IO.File.Exists(IO.Path.Combine(DirectorioConfiguracionUsuario, "backup.configuracionextendida.xml")) Then
                            Reintentar = True
                            Try
                                ' The invalid file is deleted before the move so that the backup
                                ' can take its name. If either step throws, the Catch switches to
                                ' the backup path as above.
                                IO.File.Delete(ArchivoConfiguracion)
                                'Si existe una copia lo copiamos en el sitio correcto 
                                IO.File.Move(IO.Path.Combine(DirectorioConfiguracionUsuario, "backup.configuracionextendida.xml"), ArchivoConfiguracion)
                            Catch
                                m_ConfiguracionExtendida_Real = ArchivoConfiguracion 'Será más fácil reemplazarlo en nuestra aplicación que en cualquier otro lado
                                ArchivoConfiguracion = IO.Path.Combine(DirectorioConfiguracionUsuario, "backup.configuracionextendida.xml")
                                'y le decimos que la nueva configuracion se encuentra en nuestro directorio
                            End Try

                        Else
                            m_UltimaExcepcion = Excepciones(2)
                            Return 2
                        End If
                    End If


                Loop While Reintentar
                reg.Escribir(3, "Todo Coreecto el nuevo archivo de configuración es: " + ArchivoConfiguracion, 1, 511)
                'Hacemos una copia de seguridad de la configuración
                Try
                    ' After validation the accepted file is copied over the backup with overwrite
                    ' on, so the backup always mirrors the last file that passed. Any copy error
                    ' is ignored so that a failed backup never fails the change.
                    IO.File.Copy(ArchivoConfiguracion, IO.Path.Combine(DirectorioConfiguracionUsuario, "backup.configuracionextendida.xml"), True)
                Catch
                End Try
                m_ConfiguracionExtendida = ArchivoConfiguracion
            Finally
                reg.dispose()
            End Try
        Catch ex As Exception
            Log(ex)
            m_UltimaExcepcion = ex.Message
            Return 500
        End Try
        Return 0
    End Function

    Public Property MostrarInfo() As Integer Implements _CConfiguracion.MostrarInfo
        Get
            Return m_MostarInfo
        End Get
        Set(ByVal Value As Integer)
            ' Accepts only 0 or 1. Any other value is ignored.
            If Value = 0 OrElse Value = 1 Then m_MostarInfo = Value
        End Set
    End Property

    Public Property SelladoTiempo() As Integer Implements _CConfiguracion.SelladoTiempo
        Get
            Return m_SelladoTiempo
        End Get
        Set(ByVal Value As Integer)
            ' Accepts 0, 1 or 2 inclusive. For example, 3 or -1 leaves the previous value
            ' unchanged.
            If Value >= 0 AndAlso Value <= 2 Then m_SelladoTiempo = Value
        End Set
    End Property


    ''' <summary>
    ''' WebSelladoTiempo and UserSelladoTiempo store any string, null included, without validation.
    ''' </summary>
    Public Property WebSelladoTiempo() As String Implements _CConfiguracion.WebSelladoTiempo
        Get
            Return m_WebSelladoTiempo
        End Get
        Set(ByVal Value As String)
            m_WebSelladoTiempo = Value
        End Set
    End Property

    Public Property UserSelladoTiempo() As String Implements _CConfiguracion.UserSelladoTiempo
        Get
            Return m_UserSelladoTiempo
        End Get
        Set(ByVal Value As String)
            m_UserSelladoTiempo = Value
        End Set
    End Property

End Class
End Namespace
