''' <summary>
''' Holds output and signing settings as public members with no logic of its own, so whatever
''' receives an instance decides how they are read and applied. UnidadMedida is a field and the rest
''' are auto-properties; PosicionTamannoPersonalizadoFirmaVisible starts as a new PosTamFV rather
''' than Nothing. Defaults are centimetres, signature page 1, Requisitos True, TipoPDFA 0 and the
''' other initialized flags False. Strings, FirmaVisible, Firmar and AnguloRotacionFV start at their
''' type defaults.
''' </summary>
Public Class Configuracion

    Public UnidadMedida As UnidadMedida = UnidadMedida.Centimetros
    Public Property PaswordPDF As String
    Public Property Firmar As Boolean
    Public Property Certificado As String
    Public Property ShaAlgorithm As String
    Public Property Destino As String
    Public Property Extension As String
    Public Property TextoPersonalizadoEnFirmaVisible As Boolean
    Public Property sTxtPersonalizadoVisible As String
    Public Property SaveAsPDFA As Boolean = False
    Public Property SincROA As Boolean = False
    Public Property Encriptar As Boolean = False
    Public Property PasswordAdmin As String
    Public Property PasswordUser As String
    Public Property FirmaVisible As Boolean
    Public Property AgnadirMetadatos As Boolean = False
    Public Property AgnadirMetadatosENI As Boolean = False
    Public Property PaginaFirma As Integer = 1
    Public Property Selladotiempo As Boolean = False
    Public Property UrlSelladoTiempo As String
    Public Property UserSelladoTiempo As String
    Public Property PassSelladoTiempo As String
    Public Property IncluirInformacionVisibleFirmaTodasPaginas As Boolean = False
    Public Property PosicionTamannoPersonalizadoFirmaVisible As New PosTamFV
    Public Property RotarFirmaVisible As Boolean = False
    Public Property AnguloRotacionFV As Double
    Public Property RutaImagen As String
    Public Property CrearTif As Boolean = False
    Public Property Requisitos As Boolean = True
    Public Property CertifySignature As Boolean = False
    Public Property TipoPDFA As Integer = 0
End Class
