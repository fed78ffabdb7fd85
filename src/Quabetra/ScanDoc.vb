Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography.X509Certificates
Imports FreeImageAPI
Imports OpcionesFirma
Imports TWAINWorkingGroup
Imports RalraNix

''' <summary>
''' Entry point of the library. Each scan runs in a modal ProxyWnd created for that call. Settings
''' collected on this object are copied onto that window before ShowDialog, and results are read
''' back after it closes. Public methods return an index into Excepciones, 0 for success, or 500 for
''' any other exception, whose text is kept in szEx.
''' </summary>
Public Class ScanDoc
#Region "atributos y propiedades"
    Public LicControl As New ScanDocLicControlador
    ''' <summary>
    ''' Shared by all instances. Log creates the folder on its first call if it is missing.
    ''' </summary>
    Private Shared LogSistema As String = IO.Path.Combine(
                                                             System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                                                             "Lorvivex/QuabeTra", "Registro.log")
    Private szEx As String
    ''' <summary>
    ''' Indexed by the error codes the public methods return, 0 to 10. Catch blocks call
    ''' Excepciones(num) for any exception whose message parses as an integer, so every code thrown
    ''' as text, and every ErrorRetornado from the proxy, must be a valid index here. Code 500 is
    ''' not in this array; CasoError serves it from szEx.
    ''' </summary>
    Private Excepciones() As String = New String() {"Éxito",
                                                    "Acción cancelada por el usuario",
                                                    "No se ha localizado el directorio",
                                                    "No se puede abrir Driver Twain para sólo ser modificado",
                                                    "Función no disponible para este tipo de Escaner",
                                                    "Contraseña de Certificado Incorrecta",
                                                    "La imagen del documento contable debe tener al menos una resolución de 200PPP",
                                                    "No se tiene licencia correcta",
                                                    "Certificado Caducado",
                                                    "No se han podido digitalizar todas las facturas. Si se está digitalizando en color, pruebe a digitalizar de nuevo en blanco y negro o escala de grises.",
                                                    "La primera página no es una página separadora de DigiFactIn"}


    ''' <summary>
    ''' -1 means not set. The setter accepts only values strictly between 0 and 100, so this field
    ''' is either -1 or inside that range.
    ''' </summary>
    Private PrctjDescarte As Double = -1
    ''' <summary>
    ''' Laid out for native interop: four 2-byte shorts followed by Info, packed on 2 bytes so no
    ''' padding appears between them.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=2)>
    Public Class TwVersion

        Public MajorNum As Short
        Public MinorNum As Short
        Public Language As Short
        Public Country As Short

        ''' <summary>
        ''' ByValTStr embeds Info in the structure as a fixed 34-character buffer instead of a
        ''' pointer, so a longer value does not fit.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=34)>
        Public Info As String

        Public Sub New(pMajorNum As Short, pMinorNum As Short, pLanguage As Short, pCountry As Short, pInfo As String)
            MajorNum = pMajorNum
            MinorNum = pMinorNum
            Language = pLanguage
            Country = pCountry
            Info = pInfo
        End Sub

    End Class
    Private Compresion As Integer = -1
    ''' <summary>
    ''' These values reach the proxy as a plain Integer, the same as CompresionTiff and the JPEG
    ''' quality byte, so the numbers overlap. &amp;H2000 is JPEG_PROGRESSIVE here and TIFF_CCITTFAX4
    ''' below, and &amp;H80 equals a CalidadJPEG of 128. Only the extension each overload forces on
    ''' the file name differs between them.
    ''' </summary>
    Public Enum CompresionJPEG
        JPEG_QUALITYSUPERB = &H80
        JPEG_QUALITYGOOD = &H100
        JPEG_QUALITYNORMAL = &H200
        JPEG_QUALITYAVERAGE = &H400
        JPEG_QUALITYBAD = &H800
        JPEG_PROGRESSIVE = &H2000
    End Enum
    ''' <summary>
    ''' Passed through unchanged as the compression Integer. 0 is not a member and means "no
    ''' compression setting" in the Adquirir overload that takes this enum.
    ''' </summary>
    Public Enum CompresionTiff
        TIFF_CMYK = &H1
        TIFF_PACKBITS = &H100
        TIFF_DEFLATE = &H200
        TIFF_ADOBE_DEFLATE = &H400
        TIFF_NONE = &H800
        TIFF_CCITTFAX3 = &H1000
        TIFF_CCITTFAX4 = &H2000
        TIFF_LZW = &H4000
        TIFF_JPEG = &H8000
    End Enum
    Public Structure TMetadatos
        Public Titulo As String
        Public Descripcion As String
    End Structure


    Private disposed As Boolean
    Private wProxy As ProxyWnd

    ''' <summary>
    ''' Tri-state: -1 not set, 0 hide, 1 show. Only 0 or 1 ever reach the proxy.
    ''' </summary>
    Private bShowUI As Integer = -1
    ''' <summary>
    ''' Same tri-state as bShowUI. Stays -1 when the device has no ADF, because ActivarADF ignores
    ''' writes then.
    ''' </summary>
    Private bActivarADF As Integer = -1
    ''' <summary>
    ''' Device state from ComprobarCap, where a value above 0 means on. Only refreshed when the
    ''' device reports an ADF.
    ''' </summary>
    Private bEstadoADF As Integer
    Private bActivarDuplex As Integer = -1
    Private bEstadoDuplex As Integer
    Private nResolucion As Integer = -1 'valor defecto en la adquisición
    ''' <summary>
    ''' -101 means not set, for contrast too. cargarCapacidades forwards any larger value, so -100
    ''' is a real setting.
    ''' </summary>
    Private nBrillo As Integer = -101
    Private nContraste As Integer = -101
    Private nProfBit As Integer = -1
    Private tiDispositivo As TWAIN.TW_IDENTITY

    ''' <summary>
    ''' All False until ComprobarCap has run. Until then the ADF and duplex setters ignore every
    ''' write and MostrarUI ignores False.
    ''' </summary>
    Private bPuedeOcultarUI, bTieneADF, bTieneDuplex, bModificaDT As Boolean
    ''' <summary>
    ''' Integer.MaxValue means not set.
    ''' </summary>
    Private nAnnadirATiff As Integer = Integer.MaxValue

    ''' <summary>
    ''' True is always stored. False is stored only if the probed device can hide its UI; otherwise
    ''' the previous value stays. Set Dispositivo before writing False, or the request is lost.
    ''' </summary>
    Public WriteOnly Property MostrarUI As Boolean
        Set(value As Boolean)
            If value Then
                bShowUI = 1
            Else
                If bPuedeOcultarUI Then bShowUI = 0
            End If
        End Set
    End Property

    ''' <summary>
    ''' Ignored entirely while bTieneADF is False, including before any device has been probed.
    ''' </summary>
    Public WriteOnly Property ActivarADF As Boolean
        Set(value As Boolean)
            If bTieneADF Then
                If value Then
                    bActivarADF = 1
                Else
                    bActivarADF = 0
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns True when the device has no ADF, so True alone does not mean a feeder is active;
    ''' check TieneADF as well.
    ''' </summary>
    Public ReadOnly Property EstadoADF As Boolean
        Get
            If bTieneADF Then
                Return bEstadoADF > 0
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Ignored when the device has no duplex. When not stored, cargarCapacidades sends
    ''' bEstadoDuplex instead.
    ''' </summary>
    Public WriteOnly Property ActivarDuplex As Boolean
        Set(value As Boolean)
            If bTieneDuplex Then
                If value Then
                    bActivarDuplex = 1
                Else
                    bActivarDuplex = 0
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' As with EstadoADF, True is also returned when duplex is not supported.
    ''' </summary>
    Public ReadOnly Property EstadoDuplex As Boolean
        Get
            If bTieneDuplex Then
                Return bEstadoDuplex > 0
            Else
                Return True
            End If
        End Get
    End Property

    Public Property Dispositivo As TWAIN.TW_IDENTITY
        Get
            Return tiDispositivo
        End Get
        Set(value As TWAIN.TW_IDENTITY)
            ' The device is stored and re-probed only when exactly one of the old and new values
            ' is Nothing, or when both exist with different Id. Assigning the same device again,
            ' or Nothing over Nothing, skips ComprobarCap, so the capability flags are not read
            ' again.
            If (Not IsNothing(tiDispositivo) OrElse Not IsNothing(value)) AndAlso
                (Not (Not IsNothing(tiDispositivo) AndAlso Not IsNothing(value)) OrElse tiDispositivo.Id <> value.Id) Then
                tiDispositivo = value
                ' ComprobarCap rewrites tiDispositivo from what the proxy reports. Afterwards the
                ' field holds the identity the driver returned, which need not be the value passed
                ' in.
                ComprobarCap(tiDispositivo)
            End If
        End Set
    End Property

    Public ReadOnly Property PuedeOcultarUI As Boolean
        Get
            Return bPuedeOcultarUI
        End Get
    End Property

    Public ReadOnly Property TieneADF As Boolean
        Get
            Return bTieneADF
        End Get
    End Property

    Public ReadOnly Property SoportaDuplex As Boolean
        Get
            Return bTieneDuplex
        End Get
    End Property

    Public ReadOnly Property ModificaDT As Boolean
        Get
            Return bModificaDT
        End Get
    End Property

    ''' <summary>
    ''' Values outside the open range 0 to 100, including 0 and 100 themselves, are dropped silently
    ''' and the previous setting stays.
    ''' </summary>
    Public WriteOnly Property PrctjDescartePagEnBlanco As Double
        Set(value As Double)
            If value > 0 And value < 100 Then PrctjDescarte = value
        End Set
    End Property

    ''' <summary>
    ''' Every value other than Integer.MaxValue, negative ones included, is sent to the proxy.
    ''' </summary>
    Public WriteOnly Property AnnadirATiff As Integer
        Set(value As Integer)
            nAnnadirATiff = value
        End Set
    End Property

    Public OpcionesFV As New OpcionesFirma.PropiedadesFirma
    Public OpcionesENI As New OpcionesFirma.PropiedadesENI

    Public CrearPDFMetadatoSeguro As Boolean = False
    Public Property PaginaSeparacionCodigoDeBarras As Boolean
    Public Property PaginaSeparacion As Boolean
    ''' <summary>
    ''' Nothing unless set. Forwarded unchanged to every batch proxy as LocalizacionCodigoDeBarras.
    ''' </summary>
    Public Property ConfiguracionSeparacionPorCodigoDeBarras As ValneRo.ConfiguracionSeparacionPorCodigoDeBarras = Nothing
    ''' <summary>
    ''' Only the batch methods forward this, as Compression_type. Single-image Adquirir uses its
    ''' compression argument instead.
    ''' </summary>
    Public Property TipoCompresionTif As FREE_IMAGE_SAVE_FLAGS = FREE_IMAGE_SAVE_FLAGS.TIFF_LZW
    Public Property UsarTwain32 As Boolean = False

    ''' <summary>
    ''' Shared by all instances, so the last ValidarLicencia call on any ScanDoc wins. The
    ''' certification methods pass these to PdfNet.ValidarLicencia. Until the first call they hold
    ''' -100 and Nothing.
    ''' </summary>
    Friend Shared LicVersionId As Integer = -100
    Friend Shared LicMayorVersion As Integer = -100
    Friend Shared LicModeId As Integer = -100
    Friend Shared LicProgramName As String = Nothing

    ''' <summary>
    ''' Per instance. Every acquisition method returns code 7 while this is False. The device
    ''' listing, selection and driver dialogs do not check it.
    ''' </summary>
    Private validado As Boolean = False

    ''' <summary>
    ''' Kilobytes. Log multiplies by 1024, so the file rotates once it passes 2 * 1024 * 1024 =
    ''' 2,097,152 bytes.
    ''' </summary>
    Private Const TamañoMáximoLogSistema As Double = 2 * 1024

    ''' <summary>
    ''' Indica si se debe omitir la creación del archivo TIFF de salida.
    ''' 0: por defecto, se crea el TIFF de salida.
    ''' Cualquier otro valor: No crea el fichero TIFF de salida.
    ''' </summary>
    Private bOmitirTIFF As Boolean
    ''' <summary>
    ''' CBool maps 0 to False and any other value, negative included, to True. Only some batch
    ''' methods forward it to the proxy.
    ''' </summary>
    Public WriteOnly Property OmitirTiff As Integer
        Set(value As Integer)
            bOmitirTIFF = CBool(value)
        End Set
    End Property
#End Region
#Region "metodos privados"
    ''' <summary>
    ''' No device is probed here; the capability flags stay False until a probe runs.
    ''' </summary>
    Public Sub New()

        FreeImageHelper.Instance()

    End Sub
    ''' <summary>
    ''' Levantama ScanDoc con un dispositivo por defecto
    ''' </summary>
    ''' <param name="bcargaDispXDefecto"></param>
    Public Sub New(bcargaDispXDefecto As Boolean)
        If bcargaDispXDefecto Then
            ComprobarCap()
        End If

        FreeImageHelper.Instance()

    End Sub

    ''' <summary>
    ''' Levanta ScanDoc para ejecutarlo con un escnaer en concreto
    ''' </summary>
    ''' <param name="NombreEscaner">indica el nombre del escaner con el que queremos trabajar</param>
    ''' <exception cref="Exception"> si no se ha podido acceder a los dispositivos</exception>
    Public Sub New(NombreEscaner As String)
        ' Matches the trimmed product name exactly and case-sensitively. If several devices share
        ' a name the last one wins; if none matches, Dispositivo stays unset. The constructor
        ' throws when no list could be obtained at all or the chosen device's probe fails; an
        ' empty list is not an error.
        Dim devices() As TWAIN.TW_IDENTITY = Nothing
        ObtenerDispositivos(devices)
        If devices Is Nothing Then
            Throw New Exception("No se ha podido acceder al escáner seleccionado")
        End If
        For Each disp In devices
            If disp.ProductName.Get().Trim() = NombreEscaner.Trim() Then
                Me.Dispositivo = disp
            End If
        Next
        FreeImageHelper.Instance()

    End Sub
    ''' <summary>
    ''' servicio para validar la licencia y los módulos con los que se tienen acceso en esta sesión
    ''' </summary>
    ''' <param name="VersionId">Código del tipo de versión que se utiliza en estos momentos</param>
    ''' <param name="MayorVersion">Versión de QuabeTra</param>
    ''' <param name="ModeId">Identificador de modo de licencia</param>
    ''' <param name="ProgramName">Nombre del ejecutable que accede a la librería</param>
    <ComVisible(True)>
    Public Sub ValidarLicencia(VersionId As Integer, MayorVersion As Integer, ModeId As Integer, ProgramName As String)
        ' The shared Lic values are stored before Comprobar runs and are kept even when it fails.
        ' Only validado reflects the result.
        LicVersionId = VersionId
        LicMayorVersion = MayorVersion
        LicModeId = ModeId
        LicProgramName = ProgramName


        validado = LicControl.Comprobar(VersionId, MayorVersion, ModeId, ProgramName)
    End Sub
    ''' <summary>
    ''' Devuelve el texto de la excepción indicada
    ''' </summary>
    ''' <param name="indice">parámetro para definir la petición de excepcion</param>
    ''' <returns>El texto de la excepción indicada en el parámetro índice. 
    ''' En el caso de que se indique el parámetro índice con el valor 500 lanza la descripcion de la última excepción recibida.
    ''' </returns>
    ''' <remarks>Las difentes excepciones son:
    ''' <list>
    ''' <item>0-No existe con información referenciado de éxito, si el resultado de la función es cero, no se ha lanzado ninguna excepción</item> 
    ''' <item>1-Acción cancelada por el usuario</item> 
    ''' <item>2-No se ha localizado el directorio</item> 
    ''' <item>3-No se puede abrir Driver Twain para sólo ser modificado para el dispositivo elegido </item> 
    ''' <item>4-Función no disponible para el dispositivo elegido</item> 
    ''' <item>5-Contraseña de certificado incorrecta.</item> 
    ''' <item>6-Imagen digitalizada tiene poca resolución.</item> 
    ''' <item>7-No se tiene la licencia adecuada, en concreto para la opción que se ha elegido</item> 
    ''' <item>8-Certificado caducado</item> 
    ''' <item>9-No se han digitalizado todas las facturas</item>
    ''' <item>10-La primera página no es una página separadora de DigiFactIn</item> 
    ''' <item>500-Se ha producido una excepción del sistema, leer la descripcion de la última excepción capturada por ScanDoc</item>
    ''' </list></remarks>
    Public Function CasoError(ByVal indice As Integer) As String
        ' Any index other than 500 must lie in 0 to 10, or the array access throws
        ' IndexOutOfRangeException. Before any error szEx is Nothing, so CasoError(500) returns
        ' Nothing.
        If indice = 500 Then
            Return szEx
        Else
            Return Excepciones(indice)
        End If
    End Function
    ''' <summary>
    ''' Devuelve la descripcion de la última excepción detectada por la clase para obtener información más detallada del evento habido
    ''' </summary>
    ''' <returns>Descripcion de la última excepción</returns>
    Public Function UltimoError() As String
        ' szEx is overwritten by each failing call and never cleared on success, so this may
        ' describe an older call.
        Dim dev As String
        Try
            dev = szEx
        Catch ex As Exception
            dev = ex.Message
        End Try
        Return dev
    End Function

#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Before acquiring: the licence check (code 7), then a device probe if none is set, then the
    ''' capability settings.
    ''' </summary>
    Public Function Adquirir(ByRef hDib As IntPtr()) As Integer
        Try
            If Not validado Then
                szEx = Excepciones(7)
                Return 7
            End If
            If IsNothing(Dispositivo) Then
                ComprobarCap()
            End If
            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            If Not IsNothing(tiDispositivo) Then
                wProxy.SourceId = tiDispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32
            cargarCapacidades(wProxy)
            wProxy.peticion = ProxyWnd.EnPeticiones.AdquirirHandles
            wProxy.ShowDialog()
            ' Only written when ShowDialog returned without an exception; on error the caller's
            ' array is left as it was.
            hDib = wProxy.hDib
        Catch ex As Exception
            ' Codes travel as exception messages. A message that parses as an integer is taken as
            ' an index into Excepciones; anything else is kept in szEx and reported as 500.
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Devuelve un array de Bitmaps con lo adquirido en un lote por el scanner
    ''' </summary>
    ''' <param name="Objsbitmap">Es el parámetro que recibe el array</param>
    ''' <returns>Devuelve 0 si tod ha sido bien, devuelve el código de la excepcion, o 500 si la ha causado el sistema</returns>
    Public Function Adquirir(ByRef Objsbitmap As Bitmap()) As Integer
        Try
            If Not validado Then
                szEx = Excepciones(7)
                Return 7
            End If
            If IsNothing(Dispositivo) Then
                ComprobarCap()
            End If
            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            If Not IsNothing(tiDispositivo) Then
                wProxy.SourceId = tiDispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32
            cargarCapacidades(wProxy)
            wProxy.peticion = ProxyWnd.EnPeticiones.AdquirirBitMap
            wProxy.ShowDialog()
            Objsbitmap = wProxy.oBitmaps
        Catch ex As Exception
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Escanea la imagen desde el dispositivo de escaneo por defecto y guandolo a disco con la extension indicada en el nombre del fichero, 
    ''' en caso de tener un fichreo con extension no reconocida por las librerías la guardo como tif 
    ''' </summary>
    ''' <param name="comprimir">Devuelve <see cref="CompresionTiff"/> como parámetro entero de la compresión a aplicar</param>
    ''' <param name="nombreArchivo">Devuelve el nombre del archivo donde se guardó la imágen</param>
    ''' <returns>    0 si no hay error, en caso de error devuelve el indice de las excepciones
    ''' <seealso cref="CasoError"/>            
    ''' </returns>
    Public Function Adquirir(ByRef nombreArchivo As String, comprimir As CompresionTiff) As Integer
        Try
            nombreArchivo = CompletarRuta(nombreArchivo)
            ' An empty name or a missing directory is replaced by a random name in the temp
            ' folder. The final name goes back through the ByRef argument.
            If String.IsNullOrEmpty(nombreArchivo) OrElse Not IO.Directory.Exists(IO.Path.GetDirectoryName(nombreArchivo)) Then
                nombreArchivo = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetFileNameWithoutExtension(IO.Path.GetRandomFileName) + ".tif")
            End If
            ' The .tif extension is forced by a substring test: "scan.tiff" is kept, while
            ' "scan.png" becomes "scan.png.tif".
            If Not IO.Path.HasExtension(nombreArchivo) OrElse Not IO.Path.GetExtension(nombreArchivo).ToLower.Contains("tif") Then
                nombreArchivo = nombreArchivo + ".tif"
            End If
            If IsNothing(Dispositivo) Then
                ComprobarCap()
            End If
            ' 0 is not a CompresionTiff member; it selects the overload that sends no compression
            ' setting.
            If Not comprimir = 0 Then
                Return Adquirir(nombreArchivo, CInt(comprimir))
            Else
                Return Adquirir(nombreArchivo)
            End If


        Catch ex As DirectoryNotFoundException
            szEx = Excepciones(2)
            Return 2
        Catch ex As Exception
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
    End Function
    ''' <summary>
    ''' Escanea la imagen desde el dispositivo de escaneo por defecto y guandolo a disco con la extension indicada en el nombre del fichero, 
    ''' en caso de tener un fichreo con extension no reconocida por las librerías la guardo como jpeg 
    ''' </summary>
    ''' <param name="comprimir">Devuelve <see cref="CompresionJPEG"/> como parámetro entero de la compresión a aplicar</param>
    ''' <param name="nombreArchivo">Devuelve el nombre del archivo donde se guardó la imágen</param>
    ''' <returns>    0 si no hay error, en caso de error devuelve el indice de las excepciones
    ''' <seealso cref="CasoError"/>            
    ''' </returns>
    Public Function Adquirir(ByRef nombreArchivo As String, comprimir As CompresionJPEG) As Integer
        ' Unlike the TIFF overload this one has no Try, so an exception raised while building the
        ' name reaches the caller instead of becoming a code.
        nombreArchivo = CompletarRuta(nombreArchivo)
        If String.IsNullOrEmpty(nombreArchivo) OrElse Not IO.Directory.Exists(IO.Path.GetDirectoryName(nombreArchivo)) Then
            nombreArchivo = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetFileNameWithoutExtension(IO.Path.GetRandomFileName) + ".jpg")
        End If
        ' The substring test is on "jpg", so "scan.jpeg" becomes "scan.jpeg.jpg".
        If Not IO.Path.HasExtension(nombreArchivo) OrElse Not IO.Path.GetExtension(nombreArchivo).ToLower.Contains("jpg") Then
            nombreArchivo = nombreArchivo + ".jpg"
        End If
        If IsNothing(Dispositivo) Then
            ComprobarCap()
        End If
        If Not comprimir = 0 Then
            Return Adquirir(nombreArchivo, CInt(comprimir))
        Else
            Return Adquirir(nombreArchivo)
        End If
    End Function
    ''' <summary>
    ''' Escanea la imagen desde el dispositivo de escaneo por defecto y guandolo a disco con la extension indicada en el nombre del fichero, 
    ''' en caso de tener un fichreo con extension no reconocida por las librerías la guardo como jpeg 
    ''' </summary>
    ''' <param name="CalidadJPEG">indica la calidad de la compresión JPG</param>
    ''' <param name="nombreArchivo">Devuelve el nombre del archivo donde se guardó la imágen</param>
    ''' <returns>    0 si no hay error, en caso de error devuelve el indice de las excepciones
    ''' <seealso cref="CasoError"/>            
    ''' </returns>
    Public Function Adquirir(ByRef nombreArchivo As String, CalidadJPEG As Byte) As Integer
        nombreArchivo = CompletarRuta(nombreArchivo)
        If String.IsNullOrEmpty(nombreArchivo) OrElse Not IO.Directory.Exists(IO.Path.GetDirectoryName(nombreArchivo)) Then
            nombreArchivo = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetFileNameWithoutExtension(IO.Path.GetRandomFileName) + ".jpg")
        End If
        If Not IO.Path.HasExtension(nombreArchivo) OrElse Not IO.Path.GetExtension(nombreArchivo).ToLower.Contains("jpg") Then
            nombreArchivo = nombreArchivo + ".jpg"
        End If
        If IsNothing(Dispositivo) Then
            ComprobarCap()
        End If
        ' The quality byte is sent as the same Integer used for the flag enums, so 128 arrives
        ' identical to JPEG_QUALITYSUPERB (&H80). 0 means no compression setting.
        If Not CalidadJPEG = 0 Then
            Return Adquirir(nombreArchivo, CInt(CalidadJPEG))
        Else
            Return Adquirir(nombreArchivo)
        End If
    End Function

    ''' <summary>
    ''' Adquiere en disco la imagen desde el scaner, le aplica la compresión si es necesaria, 
    ''' el formato y la extensión son definidos por la extensión del archivo de entrada  (BMP,GIF,JPEG,PCX,PNG,TIFF,TGA)
    ''' </summary>
    ''' <param name="nombreArchivo">Devuelve el nombre del archivo donde se guardó la imágen</param>
    ''' <returns>0 si no hay error, en caso de error devuelve el indice de las excepciones
    ''' <seealso cref="CasoError"/>      
    ''' </returns>     
    Public Function Adquirir(ByRef nombreArchivo As String) As Integer
        If Not validado Then
            szEx = Excepciones(7)
            Return 7
        End If
        If IsNothing(Dispositivo) Then
            ComprobarCap()
        End If
        ' Integer.MinValue is the sentinel the private overload reads as "leave compression
        ' unset". That overload checks the licence again, so the check above only short-circuits.
        Return Adquirir(nombreArchivo, Integer.MinValue)
    End Function

    ''' <summary>
    ''' Common path for all single-image overloads. CompletarRuta runs again here, and names already
    ''' resolved to a drive path pass through unchanged. Only a name without an extension gets .bmp,
    ''' so any extension already present is kept.
    ''' </summary>
    Private Function Adquirir(ByRef nombreArchivo As String, comprimir As Integer) As Integer
        Try
            If Not validado Then
                szEx = Excepciones(7)
                Return 7
            End If
            nombreArchivo = CompletarRuta(nombreArchivo)
            If String.IsNullOrEmpty(nombreArchivo) OrElse Not IO.Directory.Exists(IO.Path.GetDirectoryName(nombreArchivo)) Then
                nombreArchivo = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetFileNameWithoutExtension(IO.Path.GetRandomFileName) + ".bmp")
            End If
            If Not IO.Path.HasExtension(nombreArchivo) Then
                nombreArchivo = nombreArchivo + ".bmp"
            End If
            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            If Not IsNothing(tiDispositivo) Then
                wProxy.SourceId = tiDispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32
            cargarCapacidades(wProxy)


            wProxy.NombreArchivo = nombreArchivo
            ' The public overloads pass 0 for "none" and map it to this sentinel before calling
            ' here.
            If Not comprimir = Integer.MinValue Then
                wProxy.Compresion = comprimir
            End If

            wProxy.ShowDialog()

        Catch ex As DirectoryNotFoundException
            szEx = Excepciones(2)
            Return 2
        Catch ex As Exception
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function


    ''' <summary>
    ''' Escanea un lote de documentos físicos, los creando imágenes TIFF 
    ''' </summary>
    ''' <param name="ImagenesTiff">Si el procedimiento se ejecuta con éxito en este parámetro devuelve la lista de nombres de cada imagen TIFF</param>
    ''' <param name="nSeparacionDocumentos">Indica cada cuantas imagenes de escaneo se debe crear un nuevo documento según una TypesSeparacionDocumento</param>
    ''' <param name="strDirArchivos">Indica el Directorio donde se van a dejar los archivos TIFF despues de escanearlos</param>
    ''' <returns> 0 si no hay error, en caso de error devuelve el indice de las excepciones
    ''' <seealso cref="CasoError"/>             
    ''' </returns>
    Public Function AdquirirLote(nSeparacionDocumentos As Integer, ByRef ImagenesTiff() As String, ByRef strDirArchivos As String) As Integer
        Try
            If Not validado Then
                szEx = Excepciones(7)
                Return 7
            End If
            If IsNothing(Dispositivo) Then
                ComprobarCap()
            End If
            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            If Not IsNothing(Dispositivo) Then
                wProxy.SourceId = tiDispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32
            cargarCapacidades(wProxy)


            wProxy.porLote = True
            wProxy.NombreArchivo = "PorLote.tif"
            wProxy.loteConDirectorio = True
            ' strDirArchivos goes to the proxy as given, with no fallback to the temp folder,
            ' unlike the overload that takes no ImagenesTiff.
            wProxy.directorioLote = strDirArchivos
            wProxy.nSeparacionDocumentos = nSeparacionDocumentos
            wProxy.paginaSeparacionCodigoDeBarras = PaginaSeparacionCodigoDeBarras
            wProxy.paginaSeparacion = PaginaSeparacion
            wProxy.LocalizacionCodigoDeBarras = ConfiguracionSeparacionPorCodigoDeBarras
            wProxy.omitirTIFF = bOmitirTIFF
            wProxy.EstadoDuplex = bEstadoDuplex
            wProxy.OpcionesFV = OpcionesFV
            wProxy.OpcionesENI = OpcionesENI
            wProxy.Compression_type = TipoCompresionTif
            wProxy.CrearPDFMetadatoSecure = CrearPDFMetadatoSeguro
            wProxy.ShowDialog()
            If wProxy.ErrorRetornado > 0 Then
                Throw New Exception(wProxy.ErrorRetornado)
            End If
            ImagenesTiff = wProxy.ImagenesTiff
        Catch ex As DirectoryNotFoundException
            szEx = Excepciones(2)
            Return 2
        Catch ex As Exception
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
        ' Reached only without an exception. ImagenesTiff has already been copied out above, so
        ' disposing the window here loses nothing.
        wProxy.Dispose()
        Return 0
    End Function


    ''' <summary>
    ''' Escanea un lote de documentos físicos, los creando imágenes TIFF en la temporal del sistema
    ''' </summary>
    ''' <param name="ImagenesTiff">Si el procedimiento se ejecuta con éxito en este parámetro devuelve la lista de nombres de cada imagen TIFF</param>
    ''' <param name="nSeparacionDocumentos">Indica cada cuantas imagenes de escaneo se debe crear un nuevo documento según una TypesSeparacionDocumento</param>
    ''' <returns>0 si no hay error, en caso de error devuelve el indice de las excepciones
    ''' <seealso cref="CasoError"/>      
    ''' </returns>     
    Public Function AdquirirLote(nSeparacionDocumentos As Integer, ByRef ImagenesTiff() As String) As Integer
        Try
            If Not validado Then
                szEx = Excepciones(7)
                Return 7
            End If
            If IsNothing(Dispositivo) Then
                ComprobarCap()
            End If
            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            If Not IsNothing(tiDispositivo) Then
                wProxy.SourceId = tiDispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32
            cargarCapacidades(wProxy)


            ' loteConDirectorio and directorioLote are not set, so the output location is the
            ' proxy's own default. OmitirTiff is not forwarded by this overload.
            wProxy.porLote = True
            wProxy.NombreArchivo = "PorLote.tif"
            wProxy.nSeparacionDocumentos = nSeparacionDocumentos
            wProxy.paginaSeparacionCodigoDeBarras = PaginaSeparacionCodigoDeBarras
            wProxy.paginaSeparacion = PaginaSeparacion
            wProxy.LocalizacionCodigoDeBarras = ConfiguracionSeparacionPorCodigoDeBarras
            wProxy.OpcionesFV = OpcionesFV
            wProxy.OpcionesENI = OpcionesENI
            wProxy.Compression_type = TipoCompresionTif
            wProxy.CrearPDFMetadatoSecure = CrearPDFMetadatoSeguro
            wProxy.ShowDialog()
            If wProxy.ErrorRetornado > 0 Then
                Throw New Exception(wProxy.ErrorRetornado)
            End If
            ImagenesTiff = wProxy.ImagenesTiff
        Catch ex As DirectoryNotFoundException
            szEx = Excepciones(2)
            Return 2
        Catch ex As Exception
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function


    ''' <summary>
    ''' Escanea un lote de documentos físicos, los creando imágenes TIFF, CADA índice TIFF, s decir cada archivo Nombre+i.tif contiene un conjunto de imágenes
    ''' </summary>    
    ''' <param name="nSeparacionDocumentos">Indica cada cuantas imagenes de escaneo se debe crear un nuevo documento según una TypesSeparacionDocumento</param>
    ''' <param name="strDirArchivos">Indica el Directorio donde se van a dejar los archivos TIFF despues de escanearlos</param>
    ''' <returns>0 si no hay error, en caso de error devuelve el indice de las excepciones
    ''' <seealso cref="CasoError"/>      
    ''' </returns>     
    Public Function AdquirirLote(nSeparacionDocumentos As Integer, ByRef strDirArchivos As String) As Integer
        Try
            If Not validado Then
                szEx = Excepciones(7)
                Return 7
            End If
            If IsNothing(Dispositivo) Then
                ComprobarCap()
            End If
            ' An empty or missing directory is replaced by the temp path and written back through
            ' the ByRef argument, so the caller learns where the files went. OmitirTiff is not
            ' forwarded here either.
            If String.IsNullOrEmpty(strDirArchivos) OrElse Not IO.Directory.Exists(strDirArchivos) Then
                strDirArchivos = IO.Path.GetTempPath
            End If
            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            If Not IsNothing(tiDispositivo) Then
                wProxy.SourceId = tiDispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32
            cargarCapacidades(wProxy)

            wProxy.porLote = True
            wProxy.NombreArchivo = "PorLote.tif"
            wProxy.loteConDirectorio = True
            wProxy.directorioLote = strDirArchivos
            wProxy.nSeparacionDocumentos = nSeparacionDocumentos
            wProxy.paginaSeparacionCodigoDeBarras = PaginaSeparacionCodigoDeBarras
            wProxy.paginaSeparacion = PaginaSeparacion
            wProxy.LocalizacionCodigoDeBarras = ConfiguracionSeparacionPorCodigoDeBarras
            wProxy.OpcionesFV = OpcionesFV
            wProxy.OpcionesENI = OpcionesENI
            wProxy.Compression_type = TipoCompresionTif
            wProxy.CrearPDFMetadatoSecure = CrearPDFMetadatoSeguro
            wProxy.ShowDialog()
            If wProxy.ErrorRetornado > 0 Then
                Throw New Exception(wProxy.ErrorRetornado)
            End If
        Catch ex As DirectoryNotFoundException
            szEx = Excepciones(2)
            Return 2
        Catch ex As Exception
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' paginaSeparacion is forced to True whatever the PaginaSeparacion property says.
    ''' ContadorSeparador is handed to the proxy as ArchivoContadorSeparador.
    ''' </summary>
    Public Function AdquirirLotePaginaSeparadora(nSeparacionDocumentos As Integer, ByRef ImagenesTiff() As String, ByRef strDirArchivos As String, ContadorSeparador As Integer) As Integer
        Try
            If Not validado Then
                szEx = Excepciones(7)
                Return 7
            End If
            If IsNothing(Dispositivo) Then
                ComprobarCap()
            End If
            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            If Not IsNothing(tiDispositivo) Then
                wProxy.SourceId = tiDispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32
            cargarCapacidades(wProxy)

            wProxy.porLote = True
            wProxy.NombreArchivo = "PorLote.tif"
            wProxy.loteConDirectorio = True
            wProxy.directorioLote = strDirArchivos
            wProxy.nSeparacionDocumentos = nSeparacionDocumentos
            wProxy.paginaSeparacion = True
            wProxy.OpcionesFV = OpcionesFV
            wProxy.OpcionesENI = OpcionesENI
            wProxy.Compression_type = TipoCompresionTif
            wProxy.paginaSeparacionCodigoDeBarras = PaginaSeparacionCodigoDeBarras
            wProxy.LocalizacionCodigoDeBarras = ConfiguracionSeparacionPorCodigoDeBarras
            wProxy.ArchivoContadorSeparador = ContadorSeparador
            wProxy.omitirTIFF = bOmitirTIFF
            wProxy.EstadoDuplex = bEstadoDuplex
            wProxy.CrearPDFMetadatoSecure = CrearPDFMetadatoSeguro
            wProxy.ShowDialog()
            If wProxy.ErrorRetornado > 0 Then
                Throw New Exception(wProxy.ErrorRetornado)
            End If
            ImagenesTiff = wProxy.ImagenesTiff
        Catch ex As DirectoryNotFoundException
            szEx = Excepciones(2)
            Return 2
        Catch ex As Exception
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Only the certificate path reaches the proxy. No password is passed, and no password or
    ''' expiry check runs here, unlike AdquirirLoteCertificar. certificar decides whether the proxy
    ''' signs.
    ''' </summary>
    Public Function AdquirirLoteCodigoDeBarras(nSeparacionDocumentos As Integer, ByRef ImagenesTiff() As String, ByRef CertificadosPDF() As String, Certificado As String, Metadatos() As TMetadatos, ByRef strDirArchivos As String, certificar As Boolean) As Integer
        Try
            If Not validado Then
                szEx = Excepciones(7)
                Return 7
            End If
            If IsNothing(Dispositivo) Then
                ComprobarCap()
            End If
            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            If Not IsNothing(tiDispositivo) Then
                wProxy.SourceId = tiDispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32
            cargarCapacidades(wProxy)


            wProxy.porLote = True
            wProxy.NombreArchivo = "PorLote.tif"
            wProxy.loteConDirectorio = True
            wProxy.directorioLote = strDirArchivos
            wProxy.nSeparacionDocumentos = nSeparacionDocumentos
            wProxy.paginaSeparacion = True
            wProxy.Certificar = certificar
            wProxy.paginaSeparacionCodigoDeBarras = PaginaSeparacionCodigoDeBarras
            ' This overrides the True set just above, so the PaginaSeparacion property decides in
            ' this method.
            wProxy.paginaSeparacion = PaginaSeparacion
            wProxy.EstadoDuplex = bEstadoDuplex
            wProxy.LocalizacionCodigoDeBarras = ConfiguracionSeparacionPorCodigoDeBarras
            wProxy.Certificado = Certificado
            wProxy.Metadatos = Metadatos
            wProxy.OpcionesFV = OpcionesFV
            wProxy.OpcionesENI = OpcionesENI
            wProxy.Compression_type = TipoCompresionTif
            wProxy.CrearPDFMetadatoSecure = CrearPDFMetadatoSeguro
            wProxy.ShowDialog()
            ImagenesTiff = wProxy.ImagenesTiff
            CertificadosPDF = wProxy.PDFCertificados
        Catch ex As DirectoryNotFoundException
            szEx = Excepciones(2)
            Return 2
        Catch ex As Exception
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Escribe una cadena de texto en el fichero log del sistema
    ''' </summary>
    ''' <param name="Cadena">Texto a registrar</param>
    Friend Shared Sub Log(ByVal Cadena As String)
        Dim archivo As StreamWriter

        ' Log never throws to its callers: rotation problems are ignored and a failed write goes
        ' to the console instead.
        Try
            Try
                If Not IO.Directory.Exists(IO.Path.GetDirectoryName(LogSistema)) Then
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(LogSistema))
                End If

                ' FileInfo.Length throws FileNotFoundException when the log does not exist yet,
                ' and the empty Catch absorbs that on the first write. Past the limit the file is
                ' renamed with a yyyyMMddHHmmss timestamp and a new one is started below. If the
                ' rename fails, writing simply continues in the same file.
                If New IO.FileInfo(LogSistema).Length > TamañoMáximoLogSistema * 1024 Then
                    IO.File.Move(LogSistema, IO.Path.Combine(IO.Path.GetDirectoryName(LogSistema), "LogSistema - " & Format(Now, "yyyyMMddHHmmss") & ".log"))
                End If

            Catch
            End Try

            ' Opened in append mode. Each entry is a timestamp line, the text, and a separator
            ' line of 50 slashes.
            archivo = New StreamWriter(LogSistema, True)
            archivo.WriteLine(New String("/"c, 15) & Now & New String("/"c, 15))
            archivo.WriteLine(Cadena)
            archivo.WriteLine(New String("/"c, 50))
            archivo.Close()
        Catch
            Console.WriteLine(Cadena & vbCrLf)
        End Try
    End Sub

    ''' <summary>
    ''' Servicio para genera lotes con separación por documentos con las imágenes adquiridas por el scanner y las certifica con un 
    ''' certificado digital, en este caso no genera salida en TIFF
    ''' </summary>
    ''' <param name="nSeparacionDocumentos">Indica cada cuantas imagenes de escaneo se debe crear un nuevo documento según una TypesSeparacionDocumento</param>
    ''' <param name="Certificado">Path del certificado y del Key, ambos comparten nombre y sólo se diferencia por la extensión</param>
    ''' <param name="password">contraseña del certificado, para poder accceder al al clave de firma del mismo</param>
    ''' <param name="FirmaVisible">Indica si la firma es visible o no</param>
    ''' <param name="MetaDatos">Indica los metadatos que se van a asignar a cada documento firmado como descripción del documento que se va a digitalizar</param>
    ''' <param name="ImagenesTiff">Si el procedimiento se ejecuta con éxito en este parámetro devuelve la lista de nombres de cada imagen TIFF</param>
    ''' <param name="CertificadosPDF">Si el procdimiento se ejecuta con éxito en este parámetro debvuelve la lista de nombres de cada PDF firmado</param>
    ''' <returns>0 si no hay error, en caso de error devuelve el indice de las excepciones
    ''' <seealso cref="CasoError"/>      
    ''' </returns>     
    Public Function AdquirirLoteCertificar(nSeparacionDocumentos As Integer, Certificado As String, password As String, FirmaVisible As Boolean, MetaDatos() As TMetadatos, ByRef ImagenesTiff() As String, ByRef CertificadosPDF() As String, ByRef strDirArchivos As String) As Integer
        Try
            If Not validado Then
                szEx = Excepciones(7)
                Return 7
            End If
            Log("Entra en AdquirirLoteCertificar")
            If IsNothing(Dispositivo) Then
                ComprobarCap()
            End If
            ' Both certificate checks run before the scanner is opened, so a wrong password or an
            ' expired certificate fails with code 5 or 8 before any page is fed.
            Log("comprueba el certificado")
            Dim PdfNet As New PdfNet

            Log("se ha creado el objeto PdfNet")
            PdfNet.ValidarLicencia(LicVersionId, LicMayorVersion, LicModeId, LicProgramName)

            Log("va a validar el password del certificado")
            ' The user is asked only once. If the dialog is cancelled the password stays unchanged
            ' and the second check fails with code 5. The password that passed is the one used for
            ' the expiry check and handed to the proxy.
            If Not PdfNet.validoPassword(Certificado, password) Then
                Dim frm As New FrmIntroPassword
                If frm.ShowDialog() = DialogResult.OK Then
                    password = frm.TextBox1.Text
                End If
                If Not PdfNet.validoPassword(Certificado, password) Then
                    Throw New Exception("5")
                End If
            End If
            Log("ha validado el password del certificado")

            Log("va a validar la caducidad del certificado")
            ' This is also True when the certificate is not a file and no match exists in the
            ' personal store.
            If CertificadoCaducado(Certificado, password) Then
                Throw New Exception("8")
            End If
            Log("ha validado la caducidad del certificado")

            Log("va a crear una nueva ventana para gestionar el TWAIN del dispositivo")

            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            If Not IsNothing(tiDispositivo) Then
                wProxy.SourceId = tiDispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32

            Log("carga las capacidades del dispositivo")
            cargarCapacidades(wProxy)

            wProxy.NombreArchivo = "Certificar.tif"
            wProxy.porLote = True
            wProxy.Certificar = True
            wProxy.loteConDirectorio = True
            wProxy.directorioLote = strDirArchivos
            wProxy.nSeparacionDocumentos = nSeparacionDocumentos
            wProxy.Certificado = Certificado
            wProxy.password = password
            wProxy.FirmaVisible = FirmaVisible
            wProxy.Metadatos = MetaDatos
            Log("ha cargado las propiedades del dispositivo")


            Log("Muestra el TWAIN")

            wProxy.paginaSeparacionCodigoDeBarras = PaginaSeparacionCodigoDeBarras
            wProxy.paginaSeparacion = PaginaSeparacion
            wProxy.LocalizacionCodigoDeBarras = ConfiguracionSeparacionPorCodigoDeBarras
            wProxy.OpcionesFV = OpcionesFV
            wProxy.OpcionesENI = OpcionesENI
            wProxy.Compression_type = TipoCompresionTif
            wProxy.CrearPDFMetadatoSecure = CrearPDFMetadatoSeguro
            wProxy.ShowDialog()
            ' ErrorRetornado becomes the exception message as its digits. The catch below then
            ' maps it back through Excepciones like the codes thrown above, so it must be a valid
            ' index there.
            If wProxy.ErrorRetornado > 0 Then
                Throw New Exception(wProxy.ErrorRetornado)
            End If
            Log("carga las imagenes TWAIN")
            ImagenesTiff = wProxy.ImagenesTiff
            CertificadosPDF = wProxy.PDFCertificados
            Log("salida sin excepciones")
        Catch ex As DirectoryNotFoundException
            Log(ex.ToString)
            szEx = Excepciones(2)
            Return 2
        Catch ex As Exception
            Log(ex.ToString)
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Servicio para genera lotes con separación por documentos con las imágenes adquiridas por el scanner y las certifica con un 
    ''' certigicado digital
    ''' </summary>
    ''' <param name="nSeparacionDocumentos">Indica cada cuantas imagenes de escaneo se debe crear un nuevo documento según una TypesSeparacionDocumento</param>
    ''' <param name="Certificado">Path del certificado y del Key, ambos comparten nombre y sólo se diferencia por la extensión</param>
    ''' <param name="password">contraseña del certificado, para poder accceder al al clave de firma del mismo</param>
    ''' <param name="FirmaVisible">Indica si la firma es visible o no</param>
    ''' <param name="MetaDatos">Indica los metadatos que se van a asignar a cada documento firmado como descripción del documento que se va a digitalizar</param>
    ''' <param name="CertificadosPDF">Este parámetro devuelve si el procedimiento ha sido correcto la lista de nombres de cada PDF firmado</param>
    ''' <returns>0 si no hay error, en caso de error devuelve el indice de las excepciones
    ''' <seealso cref="CasoError"/>      
    ''' </returns>     
    Public Function AdquirirLoteCertificar(nSeparacionDocumentos As Integer, Certificado As String, password As String, FirmaVisible As Boolean, MetaDatos() As TMetadatos, ByRef ImagenesTiff() As String, ByRef CertificadosPDF() As String, ByRef strDirArchivos As String, IntegradoASAP As Boolean) As Integer
        Try
            If Not validado Then
                szEx = Excepciones(7)
                Return 7
            End If

            Log("Entra en AdquirirLoteCertificar")

            If IsNothing(Dispositivo) Then
                ComprobarCap()
            End If

            Log("comprueba el certificado")
            Dim PdfNet As New PdfNet

            Log("se ha creado el objeto PdfNet")
            PdfNet.ValidarLicencia(LicVersionId, LicMayorVersion, LicModeId, LicProgramName)

            Log("va a validar el password del certificado")
            If Not PdfNet.validoPassword(Certificado, password) Then
                Dim frm As New FrmIntroPassword
                If frm.ShowDialog() = DialogResult.OK Then
                    password = frm.TextBox1.Text
                End If
                If Not PdfNet.validoPassword(Certificado, password) Then
                    Throw New Exception("5")
                End If
            End If
            Log("ha validado el password del certificado")

            Log("va a validar la caducidad del certificado")
            If CertificadoCaducado(Certificado, password) Then
                Throw New Exception("8")
            End If
            Log("ha validado la caducidad del certificado")

            Log("va a crear una nueva ventana para gestionar el TWAIN del dispositivo")

            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            If Not IsNothing(tiDispositivo) Then
                wProxy.SourceId = tiDispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32

            Log("carga las capacidades del dispositivo")
            Log("dispositivo: " & tiDispositivo.ToString)
            cargarCapacidades(wProxy)

            wProxy.NombreArchivo = "Certificar.tif"
            wProxy.porLote = True
            wProxy.Certificar = True
            wProxy.loteConDirectorio = True
            wProxy.directorioLote = strDirArchivos
            wProxy.nSeparacionDocumentos = nSeparacionDocumentos
            wProxy.Certificado = Certificado
            wProxy.password = password
            wProxy.FirmaVisible = FirmaVisible
            wProxy.Metadatos = MetaDatos
            wProxy.OpcionesFV = OpcionesFV
            wProxy.OpcionesENI = OpcionesENI
            wProxy.Compression_type = TipoCompresionTif
            wProxy.CrearPDFMetadatoSecure = CrearPDFMetadatoSeguro
            ' Unlike the other AdquirirLoteCertificar overloads, this one forwards integracionSAP
            ' and OmitirTiff and disposes wProxy in the Finally.
            wProxy.integracionSAP = IntegradoASAP
            wProxy.omitirTIFF = bOmitirTIFF
            wProxy.EstadoDuplex = bEstadoDuplex
            Log("ha cargado las propiedades del dispositivo")
            Log("capacidades: tiene adf = " & wProxy.TieneADF & " EstadoADF = " & wProxy.EstadoADF &
                " HaceDuplex = " & wProxy.HaceDuplex & " EstadoDuplex = " & wProxy.EstadoDuplex &
                " PuedeOcultarDT = " & wProxy.PuedeOcultarDT & " ActivaSoloUI = " & wProxy.ActivaSoloUI)
            Log("Muestra el TWAIN")
            wProxy.paginaSeparacionCodigoDeBarras = PaginaSeparacionCodigoDeBarras
            wProxy.paginaSeparacion = PaginaSeparacion
            wProxy.LocalizacionCodigoDeBarras = ConfiguracionSeparacionPorCodigoDeBarras
            wProxy.ShowDialog()
            ' This is called before ErrorRetornado is examined, so it runs even when the proxy
            ' reports an error. It does not run if ShowDialog itself threw.
            wProxy.wcfCerrarEjecutableFirma()
            If wProxy.ErrorRetornado > 0 Then
                Throw New Exception(wProxy.ErrorRetornado)
            End If
            ' Unscanned invoices do not change the result. szEx is cleared, their names are
            ' written to it and shown in a message box, and the method still returns 0.
            If wProxy.FacturasNoDigitalizadas.Count > 0 Then
                szEx = String.Empty
                For Each Factura As String In wProxy.FacturasNoDigitalizadas
                    szEx &= ". " + vbCrLf + Factura
                Next
                MessageBox.Show(Excepciones(9) + ". " + szEx)
            End If
            Log("carga las imagenes TWAIN")
            ImagenesTiff = wProxy.ImagenesTiff
            CertificadosPDF = wProxy.PDFCertificados
            Log("salida sin excepciones")
        Catch ex As DirectoryNotFoundException
            Log(ex.ToString)
            szEx = Excepciones(2)
            Return 2
        Catch ex As Exception
            Log(ex.ToString)
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        Finally
            ' This runs on every exit, including the licence return, which happens before any new
            ' window is created. In that case it disposes whatever window an earlier call left in
            ' wProxy.
            If wProxy IsNot Nothing Then wProxy.Dispose()
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Servicio para genera lotes con separación por documentos con las imágenes adquiridas por el scanner y las certifica con un 
    ''' certigicado digital
    ''' </summary>
    ''' <param name="nSeparacionDocumentos">Indica cada cuantas imagenes de escaneo se debe crear un nuevo documento según una TypesSeparacionDocumento</param>
    ''' <param name="Certificado">Path del certificado y del Key, ambos comparten nombre y sólo se diferencia por la extensión</param>
    ''' <param name="password">contraseña del certificado, para poder accceder al al clave de firma del mismo</param>
    ''' <param name="FirmaVisible">Indica si la firma es visible o no</param>
    ''' <param name="MetaDatos">Indica los metadatos que se van a asignar a cada documento firmado como descripción del documento que se va a digitalizar</param>
    ''' <param name="ImagenesTiff">Si el procedimiento se ejecuta con éxito en este parámetro devuelve la lista de nombres de cada imagen TIFF</param>
    ''' <param name="CertificadosPDF">Este parámetro devuelve si el procedimiento ha sido correcto la lista de nombres de cada PDF firmado</param>
    ''' <returns>0 si no hay error, en caso de error devuelve el indice de las excepciones
    ''' <seealso cref="CasoError"/>      
    ''' </returns>     
    Public Function AdquirirLoteCertificar(nSeparacionDocumentos As Integer, Certificado As String, password As String, FirmaVisible As Boolean, MetaDatos() As TMetadatos, ByRef ImagenesTiff() As String, ByRef CertificadosPDF() As String) As Integer
        Try
            If Not validado Then
                szEx = Excepciones(7)
                Return 7
            End If
            Log("Entra en AdquirirLoteCertificar")
            If IsNothing(Dispositivo) Then
                ComprobarCap()
            End If

            Log("comprueba el certificado")
            Dim PdfNet As New PdfNet

            Log("se ha creado el objeto PdfNet")
            PdfNet.ValidarLicencia(LicVersionId, LicMayorVersion, LicModeId, LicProgramName)

            Log("va a validar el password del certificado")
            If Not PdfNet.validoPassword(Certificado, password) Then
                Dim frm As New FrmIntroPassword
                If frm.ShowDialog() = DialogResult.OK Then
                    password = frm.TextBox1.Text
                End If
                If Not PdfNet.validoPassword(Certificado, password) Then
                    Throw New Exception("5")
                End If
            End If
            Log("ha validado el password del certificado")

            Log("va a validar la caducidad del certificado")
            If CertificadoCaducado(Certificado, password) Then
                Throw New Exception("8")
            End If
            Log("ha validado la caducidad del certificado")

            Log("va a crear una nueva ventana para gestionar el TWAIN del dispositivo")

            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            If Not IsNothing(tiDispositivo) Then
                wProxy.SourceId = tiDispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32

            Log("carga las capacidades del dispositivo")
            cargarCapacidades(wProxy)



            ' loteConDirectorio stays unset, so the files go to the proxy's default location.
            wProxy.NombreArchivo = "Certificar.tif"
            wProxy.porLote = True
            wProxy.Certificar = True
            wProxy.nSeparacionDocumentos = nSeparacionDocumentos
            wProxy.Certificado = Certificado
            wProxy.password = password
            wProxy.FirmaVisible = FirmaVisible
            wProxy.Metadatos = MetaDatos
            Log("ha cargado las propiedades del dispositivo")


            Log("Muestra el TWAIN")

            wProxy.paginaSeparacionCodigoDeBarras = PaginaSeparacionCodigoDeBarras
            wProxy.paginaSeparacion = PaginaSeparacion
            wProxy.LocalizacionCodigoDeBarras = ConfiguracionSeparacionPorCodigoDeBarras
            wProxy.OpcionesFV = OpcionesFV
            wProxy.OpcionesENI = OpcionesENI
            wProxy.Compression_type = TipoCompresionTif
            wProxy.CrearPDFMetadatoSecure = CrearPDFMetadatoSeguro
            wProxy.ShowDialog()
            If wProxy.ErrorRetornado > 0 Then
                Throw New Exception(wProxy.ErrorRetornado)
            End If
            Log("carga las imagenes TWAIN")
            ImagenesTiff = wProxy.ImagenesTiff
            CertificadosPDF = wProxy.PDFCertificados
            Log("salida sin excepciones")
        Catch ex As DirectoryNotFoundException
            Log(ex.ToString)
            szEx = Excepciones(2)
            Return 2
        Catch ex As Exception
            Log(ex.ToString)
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Servicio para genera lotes con separación por documentos con las imágenes adquiridas por el scanner y las certifica con un 
    ''' certigicado digital
    ''' </summary>    
    ''' <param name="nSeparacionDocumentos">Indica cada cuantas imagenes de escaneo se debe crear un nuevo documento según una TypesSeparacionDocumento</param>
    ''' <param name="Certificado">Path del certificado y del Key, ambos comparten nombre y sólo se diferencia por la extensión</param>
    ''' <param name="password">contraseña del certificado, para poder accceder al al clave de firma del mismo</param>
    ''' <param name="FirmaVisible">Indica si la firma es visible o no</param>
    ''' <param name="MetaDatos">Indica los metadatos que se van a asignar a cada documento firmado como descripción del documento que se va a digitalizar</param>
    ''' <param name="strDirArchivos">Indica el Directorio donde se van a dejar los archivos PDF firmados despues de escanearlos</param>
    ''' <returns>0 si no hay error, en caso de error devuelve el indice de las excepciones
    ''' <seealso cref="CasoError"/>      
    ''' </returns>     
    Public Function AdquirirLoteCertificar(nSeparacionDocumentos As Integer, Certificado As String, password As String, FirmaVisible As Boolean, MetaDatos() As TMetadatos, ByRef strDirArchivos As String, IntegradoASAP As Boolean) As Integer
        Try
            If Not validado Then
                szEx = Excepciones(7)
                Return 7
            End If
            If IsNothing(Dispositivo) Then
                ComprobarCap()
            End If

            Dim PdfNet As New PdfNet
            PdfNet.ValidarLicencia(LicVersionId, LicMayorVersion, LicModeId, LicProgramName)
            Dim frm As FrmIntroPassword

            If Not PdfNet.validoPassword(Certificado, password) Then
                frm = New FrmIntroPassword
                If frm.ShowDialog() = DialogResult.OK Then
                    password = frm.TextBox1.Text
                End If
                If Not PdfNet.validoPassword(Certificado, password) Then
                    Throw New Exception("5")
                End If
            End If

            If CertificadoCaducado(Certificado, password) Then
                Throw New Exception("8")
            End If

            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            If Not IsNothing(tiDispositivo) Then
                wProxy.SourceId = tiDispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32

            cargarCapacidades(wProxy)

            wProxy.NombreArchivo = "Certificar.tif"
            wProxy.porLote = True
            wProxy.Certificar = True
            wProxy.loteConDirectorio = True
            wProxy.directorioLote = strDirArchivos
            wProxy.nSeparacionDocumentos = nSeparacionDocumentos
            wProxy.Certificado = Certificado
            wProxy.password = password
            wProxy.FirmaVisible = FirmaVisible
            wProxy.Metadatos = MetaDatos
            ' Same certificate checks as the logged overloads, but nothing is logged and no file
            ' lists are returned.
            wProxy.integracionSAP = IntegradoASAP

            wProxy.paginaSeparacionCodigoDeBarras = PaginaSeparacionCodigoDeBarras
            wProxy.paginaSeparacion = PaginaSeparacion
            wProxy.LocalizacionCodigoDeBarras = ConfiguracionSeparacionPorCodigoDeBarras
            wProxy.OpcionesFV = OpcionesFV
            wProxy.OpcionesENI = OpcionesENI
            wProxy.Compression_type = TipoCompresionTif
            wProxy.CrearPDFMetadatoSecure = CrearPDFMetadatoSeguro
            wProxy.ShowDialog()
            If wProxy.ErrorRetornado > 0 Then
                Throw New Exception(wProxy.ErrorRetornado)
            End If

        Catch ex As DirectoryNotFoundException
            szEx = Excepciones(2)
            Return 2
        Catch ex As Exception
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Servicio para genera lotes con separación por documentos con las imágenes adquiridas por el scanner y las certifica con un 
    ''' certigicado digital
    ''' </summary>    
    ''' <param name="nSeparacionDocumentos">Indica cada cuantas imagenes de escaneo se debe crear un nuevo documento según una TypesSeparacionDocumento</param>
    ''' <param name="Certificado">Path del certificado y del Key, ambos comparten nombre y sólo se diferencia por la extensión</param>
    ''' <param name="password">contraseña del certificado, para poder accceder al al clave de firma del mismo</param>
    ''' <param name="FirmaVisible">Indica si la firma es visible o no</param>
    ''' <param name="MetaDatos">Indica los metadatos que se van a asignar a cada documento firmado como descripción del documento que se va a digitalizar</param>
    ''' <param name="strDirArchivos">Indica el Directorio donde se van a dejar los archivos PDF firmados despues de escanearlos</param>
    ''' <returns>0 si no hay error, en caso de error devuelve el indice de las excepciones
    ''' <seealso cref="CasoError"/>      
    ''' </returns>     
    Public Function AdquirirLoteCertificar(nSeparacionDocumentos As Integer, Certificado As String, password As String, FirmaVisible As Boolean, MetaDatos() As TMetadatos, ByRef strDirArchivos As String) As Integer
        Try
            If Not validado Then
                szEx = Excepciones(7)
                Return 7
            End If
            If IsNothing(Dispositivo) Then
                ComprobarCap()
            End If

            Dim PdfNet As New PdfNet
            PdfNet.ValidarLicencia(LicVersionId, LicMayorVersion, LicModeId, LicProgramName)
            Dim frm As FrmIntroPassword

            If Not PdfNet.validoPassword(Certificado, password) Then
                frm = New FrmIntroPassword
                If frm.ShowDialog() = DialogResult.OK Then
                    password = frm.TextBox1.Text
                End If
                If Not PdfNet.validoPassword(Certificado, password) Then
                    Throw New Exception("5")
                End If
            End If

            If CertificadoCaducado(Certificado, password) Then
                Throw New Exception("8")
            End If

            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            If Not IsNothing(tiDispositivo) Then
                wProxy.SourceId = tiDispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32

            cargarCapacidades(wProxy)

            wProxy.NombreArchivo = "Certificar.tif"
            wProxy.porLote = True
            wProxy.Certificar = True
            wProxy.loteConDirectorio = True
            wProxy.directorioLote = strDirArchivos
            wProxy.nSeparacionDocumentos = nSeparacionDocumentos
            wProxy.Certificado = Certificado
            wProxy.password = password
            wProxy.FirmaVisible = FirmaVisible
            wProxy.Metadatos = MetaDatos

            wProxy.paginaSeparacionCodigoDeBarras = PaginaSeparacionCodigoDeBarras
            wProxy.paginaSeparacion = PaginaSeparacion
            wProxy.LocalizacionCodigoDeBarras = ConfiguracionSeparacionPorCodigoDeBarras
            wProxy.OpcionesFV = OpcionesFV
            wProxy.OpcionesENI = OpcionesENI
            wProxy.Compression_type = TipoCompresionTif
            wProxy.CrearPDFMetadatoSecure = CrearPDFMetadatoSeguro
            wProxy.ShowDialog()
            If wProxy.ErrorRetornado > 0 Then
                Throw New Exception(wProxy.ErrorRetornado)
            End If

        Catch ex As DirectoryNotFoundException
            szEx = Excepciones(2)
            Return 2
        Catch ex As Exception
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Certifying variant of AdquirirLotePaginaSeparadora. Here paginaSeparacion follows the
    ''' property rather than being forced to True.
    ''' </summary>
    Public Function AdquirirLoteCertificarPaginaSeparadora(nSeparacionDocumentos As Integer, Certificado As String, password As String, FirmaVisible As Boolean, MetaDatos() As TMetadatos, ByRef ImagenesTiff() As String, ByRef CertificadosPDF() As String, ByRef strDirArchivos As String, ContadorSeparador As Integer) As Integer
        Try
            If Not validado Then
                szEx = Excepciones(7)
                Return 7
            End If
            Log("Entra en AdquirirLoteCertificar")
            If IsNothing(Dispositivo) Then
                ComprobarCap()
            End If
            Log("comprueba el certificado")
            Dim PdfNet As New PdfNet
            Log("se ha creado el objeto PdfNet")
            PdfNet.ValidarLicencia(LicVersionId, LicMayorVersion, LicModeId, LicProgramName)

            Log("va a validar el password del certificado")
            If Not PdfNet.validoPassword(Certificado, password) Then
                Dim frm As New FrmIntroPassword
                If frm.ShowDialog() = DialogResult.OK Then
                    password = frm.TextBox1.Text
                End If
                If Not PdfNet.validoPassword(Certificado, password) Then
                    Throw New Exception("5")
                End If
            End If
            Log("ha validado el password del certificado")

            Log("va a validar la caducidad del certificado")
            If CertificadoCaducado(Certificado, password) Then
                Throw New Exception("8")
            End If
            Log("ha validado la caducidad del certificado")

            Log("va a crear una nueva ventana para gestionar el TWAIN del dispositivo")

            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            If Not IsNothing(tiDispositivo) Then
                wProxy.SourceId = tiDispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32

            Log("carga las capacidades del dispositivo")
            cargarCapacidades(wProxy)

            wProxy.NombreArchivo = "Certificar.tif"
            wProxy.porLote = True
            wProxy.Certificar = True
            wProxy.loteConDirectorio = True
            wProxy.directorioLote = strDirArchivos
            wProxy.nSeparacionDocumentos = nSeparacionDocumentos
            wProxy.Certificado = Certificado
            wProxy.password = password
            wProxy.FirmaVisible = FirmaVisible
            wProxy.Metadatos = MetaDatos
            wProxy.omitirTIFF = bOmitirTIFF
            wProxy.EstadoDuplex = bEstadoDuplex
            wProxy.paginaSeparacion = PaginaSeparacion
            Log("ha cargado las propiedades del dispositivo")

            Log("Muestra el TWAIN")

            wProxy.paginaSeparacionCodigoDeBarras = PaginaSeparacionCodigoDeBarras
            wProxy.LocalizacionCodigoDeBarras = ConfiguracionSeparacionPorCodigoDeBarras
            wProxy.OpcionesFV = OpcionesFV
            wProxy.OpcionesENI = OpcionesENI
            wProxy.Compression_type = TipoCompresionTif
            wProxy.CrearPDFMetadatoSecure = CrearPDFMetadatoSeguro

            wProxy.ArchivoContadorSeparador = ContadorSeparador
            wProxy.ShowDialog()
            If wProxy.ErrorRetornado > 0 Then
                Throw New Exception(wProxy.ErrorRetornado)
            End If
            Log("carga las imagenes TWAIN")
            ImagenesTiff = wProxy.ImagenesTiff
            CertificadosPDF = wProxy.PDFCertificados
            Log("salida sin excepciones")
        Catch ex As DirectoryNotFoundException
            Log(ex.ToString)
            szEx = Excepciones(2)
            Return 2
        Catch ex As Exception
            Log(ex.ToString)
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' No licence check, and the choice made in the selector is not copied into Dispositivo.
    ''' </summary>
    Public Function MostarCuadroSeleccion() As Integer
        Try
            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            wProxy.peticion = ProxyWnd.EnPeticiones.MostrarSeleccionador
            wProxy.UsarTwain32 = UsarTwain32
            wProxy.ShowDialog()
        Catch ex As Exception
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function

    ''' <summary>
    '''  muestra el cuadro de selección del Scanner instalado en la maquina donde está funcionando la librería
    ''' </summary>
    ''' <param name="nomDispositivo">Te devuelve el nombre del dispositivo seleccionado</param>
    ''' <returns>0 si no hay error, en caso de error devuelve el indice de las excepciones
    ''' <seealso cref="CasoError"/>      
    ''' </returns> 
    ''' <remarks>si se ha abierto el cuadro de selección, pero no se ha seleccionado ningún dispositivo te devuelve cadena vacia</remarks>
    Public Function MostarCuadroSeleccion(ByRef nomDispositivo As String) As Integer
        Try
            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            wProxy.peticion = ProxyWnd.EnPeticiones.MostrarSeleccionador
            wProxy.UsarTwain32 = UsarTwain32
            wProxy.ShowDialog()
            ' nomDispositivo is written only when the proxy reports a DefSourceId; otherwise the
            ' caller's value stays as passed in.
            If Not IsNothing(wProxy.DefSourceId) Then
                nomDispositivo = wProxy.DefSourceId.ProductName.Get().ToString
            End If
        Catch ex As Exception
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Return num
            End If
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function

    ''' <summary>
    '''  asigna el dispositivo por defecto al que se pasa por parámetro
    ''' </summary>
    ''' <param name="nombreDispositivo">Escaner que selecciona como escaner por defecto</param>
    ''' <returns>True si se ha producido un error, False en caso contrario; 
    ''' la descripción del error se puede consultar con <see cref="UltimoError"/>
    ''' </returns>
    Public Function cargarDispositivo(nombreDispositivo As String) As Boolean
        ' Inverted result: True means failure. A numeric code of 0 would become False through
        ' CBool. The return code of the list call is not checked; an unavailable list leaves
        ' everything unchanged and returns False.
        Dim dispositivos() As TWAIN.TW_IDENTITY = Nothing
        Try
            If Not String.IsNullOrEmpty(nombreDispositivo) Then
                ObtenerDispositivos(dispositivos)
                If Not dispositivos Is Nothing Then
                    For Each disp In dispositivos
                        If disp.ProductName.Get().Trim() = nombreDispositivo.Trim() Then
                            Me.Dispositivo = disp
                        End If
                    Next
                    ' This runs even when no name matched, re-reading the capabilities of the
                    ' current device. When the setter above already probed, the device is probed a
                    ' second time.
                    ComprobarCap(Dispositivo)
                End If
            Else
                ' With an empty name, ComprobarCap hands the proxy Nothing as SourceId whenever a
                ' device was already chosen, so the probe falls back to the proxy's own choice.
                ComprobarCap(Nothing)
            End If
        Catch ex As Exception
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Log("Excepción en cargarDispositivo " & szEx)
                Return CBool(num)
            End If
            szEx = ex.Message
            Log("Excepción en cargarDispositivo " & szEx)
            Return True
        End Try
        Return False
    End Function

    ''' <summary>
    '''Obtine todos los dispositivos habiles en el sistema donde funciona QuabeTra
    ''' </summary>
    ''' <param name="dispositivos">array de los dispositivos disponibles en el sistema donde funciona</param>
    ''' <returns>0 si no hay error, en caso de error devuelve el indice de las excepciones
    ''' <seealso cref="CasoError"/>      
    ''' </returns>     
    Public Function ObtenerDispositivos(ByRef dispositivos() As TWAIN.TW_IDENTITY) As Integer
        Try
            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            wProxy.peticion = ProxyWnd.EnPeticiones.TodosLosDispositvos
            wProxy.UsarTwain32 = UsarTwain32
            wProxy.ShowDialog()

            Dim lDispositivo As New List(Of TWAIN.TW_IDENTITY)
            ' An empty array, not Nothing, comes back when every entry is filtered out. The name
            ' constructor checks only for Nothing, so in that case it leaves the device unset.
            If wProxy.Dispositivos Is Nothing Then
                dispositivos = Nothing
            Else
                For Each disp In wProxy.Dispositivos
                    ' Drops any product whose name contains WIA in any case, and the entry named
                    ' exactly TWAIN2 SOFTWARE SCANNER.
                    If Not disp.ProductName.Get().ToUpper.Contains("WIA") AndAlso disp.ProductName.Get().ToUpper <> "TWAIN2 SOFTWARE SCANNER" Then
                        lDispositivo.Add(disp)
                    End If
                Next
                dispositivos = lDispositivo.ToArray()
            End If
        Catch ex As Exception
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Log("Excepción en ObtenerDispositivos: " & szEx)
                Return num
            End If
            szEx = ex.Message
            Log("Excepción en ObtenerDispositivos: " & szEx)
            Return 500
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Abre el Driver Twain para poder ser modificado
    ''' </summary>
    ''' <returns>0 si no hay error, en caso de error devuelve el indice de las excepciones
    ''' <seealso cref="CasoError"/>      
    ''' </returns>     
    Public Function ModifcarDriverTwain() As Integer
        Try
            ' bModificaDT is False until a probe has run, so before any device is set this returns
            ' code 3 without opening the driver. There is no licence check here.
            If Not bModificaDT Then
                Throw New Exception("3")
            End If
            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd
            If Not IsNothing(tiDispositivo) Then
                wProxy.SourceId = Dispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32
            wProxy.peticion = ProxyWnd.EnPeticiones.ModificarDT
            wProxy.ShowDialog()
        Catch ex As Exception
            Dim num As Integer
            If Integer.TryParse(ex.Message, num) Then
                szEx = Excepciones(num)
                Log("Excepción en ModificarDriverTwain: " & szEx)
                Return num
            End If
            szEx = ex.Message
            Log("Excepción en ModificarDriverTwain: " & szEx)
            Return 500
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Nothing or an empty name returns an empty string, which every caller then replaces with a
    ''' random name in the temp folder.
    ''' </summary>
    Private Function CompletarRuta(NombreArchivo As String) As String
        If String.IsNullOrEmpty(NombreArchivo) Then Return ""
        ' A name starting with a slash is concatenated rather than combined, because Path.Combine
        ' treats it as rooted and would drop Application.StartupPath. With StartupPath C:\App,
        ' "scan.tif" gives C:\App\scan.tif, ".\scan.tif" gives C:\App\.\scan.tif, and
        ' "\out\scan.tif" gives C:\App\out\scan.tif. Names holding ":\" or ":/" come back
        ' unchanged, so calling this again on a result that already has a drive changes nothing.
        Return If(Not (NombreArchivo.Contains(":\") Or
                    NombreArchivo.Contains(":/")),
                        If(Not (NombreArchivo.StartsWith("\") Or NombreArchivo.StartsWith("/")) Or (NombreArchivo.StartsWith(".\") Or NombreArchivo.StartsWith("./") Or NombreArchivo.StartsWith("..\") Or NombreArchivo.StartsWith("../")),
                            Path.Combine(Application.StartupPath, NombreArchivo),
                            Application.StartupPath & NombreArchivo),
                        NombreArchivo)
    End Function
    ''' <summary>
    ''' Se cargan las capacidades de la clase al nuevo 
    ''' </summary>
    ''' <param name="wnd">Escaner que acepta el proxy de cargar capacidades</param>
    Private Sub cargarCapacidades(ByRef wnd As ProxyWnd)
        ' Probed capabilities are copied first, then only the options the caller actually set.
        ' Each option has its own "not set" sentinel: -1 for flags, resolution, bit depth and
        ' discard percentage, -101 for brightness and contrast, and Integer.MaxValue for
        ' AnnadirATiff. A field still at its sentinel is not sent, so the proxy keeps its own
        ' default.
        wnd.TieneADF = TieneADF
        wnd.EstadoADF = bEstadoADF
        wnd.HaceDuplex = SoportaDuplex
        wnd.EstadoDuplex = bEstadoDuplex
        wnd.PuedeOcultarDT = PuedeOcultarUI
        wnd.ActivaSoloUI = ModificaDT
        ' The value stored by ActivarDuplex is sent when present; otherwise the duplex state read
        ' by ComprobarCap. bEstadoDuplex starts at 0, so the check further down always passes and
        ' the proxy always receives a duplex value.
        Dim nActivarDuplex As Integer = If(bActivarDuplex > -1, bActivarDuplex, bEstadoDuplex)
        ' Not binds looser than =, so this reads Not (bShowUI = -1). The value is forwarded only
        ' once MostrarUI has been set.
        If Not bShowUI = -1 Then
            wnd.bShowUI = bShowUI
        End If
        If bActivarADF > -1 Then
            wnd.bActivarADF = bActivarADF
        End If
        If nResolucion > -1 Then
            wnd.nResolucion = nResolucion
        End If
        If nContraste > -101 Then
            wnd.nContraste = nContraste
        End If
        If nBrillo > -101 Then
            wnd.nBrillo = nBrillo
        End If
        If nProfBit > -1 Then
            wnd.nProfBit = nProfBit
        End If
        If nActivarDuplex > -1 Then
            wnd.bActivarDuplex = nActivarDuplex
        End If
        If PrctjDescarte > -1 Then
            wnd.DescartarVacuos = PrctjDescarte
        End If
        If nAnnadirATiff < Integer.MaxValue Then
            wnd.AnnadirAtiff = nAnnadirATiff
        End If
    End Sub
    ''' <summary>
    ''' Trae el scaner por defecto y comprueba sus capacidades
    ''' </summary>
    Private Sub ComprobarCap()
        ComprobarCap(Nothing)
    End Sub

    Public Function GetCopyrightMessage() As String
        Return My.Application.Info.ProductName.ToString() & " " & My.Application.Info.Version.ToString() & vbCrLf & "Copyright Lorvivex S.L." & vbCrLf & vbCrLf & FreeImage.GetCopyrightMessage()
    End Function

    ''' <summary>
    ''' Trae el scaner por defecto  y comprueba sus capacidades
    ''' </summary>
    ''' <param name="tDispositivo">Dispositivo Twain propio de Twain que devuelve un array con todas las capacidades que tiene</param>
    Private Sub ComprobarCap(tDispositivo As TWAIN.TW_IDENTITY)
        ' Probes the device in a modal proxy window and copies its capabilities into this
        ' instance. Errors are logged and passed on to the caller; the flags then keep their
        ' previous values.
        Try
            If wProxy IsNot Nothing Then wProxy.Dispose()
            wProxy = New ProxyWnd

            ' The guard tests the field, not the parameter. While tiDispositivo is still Nothing
            ' the parameter is not passed on, and the proxy picks the source itself.
            If Not IsNothing(tiDispositivo) Then
                wProxy.SourceId = tDispositivo
            End If
            wProxy.UsarTwain32 = UsarTwain32
            wProxy.peticion = ProxyWnd.EnPeticiones.Comprobar
            wProxy.ShowDialog()

            ' This writes the field directly, not through Dispositivo, so the setter does not call
            ' back into this method.
            tiDispositivo = wProxy.SourceId
            bPuedeOcultarUI = wProxy.PuedeOcultarDT
            bTieneADF = wProxy.TieneADF
            ' ADF and duplex states are refreshed only when the capability exists; otherwise the
            ' old state stays. EstadoADF and EstadoDuplex hide that by returning True.
            If bTieneADF Then bEstadoADF = wProxy.EstadoADF
            bTieneDuplex = wProxy.HaceDuplex
            If bTieneDuplex Then bEstadoDuplex = wProxy.EstadoDuplex
            bModificaDT = wProxy.ActivaSoloUI
        Catch ex As Exception
            Log(ex.ToString())
            Throw
        End Try
    End Sub
    Private Function cargaPropiedades() As String
        Return " -PrctjDescartePagEnBlanco """ & PrctjDescarte & """ -AnnadirATiff """ & nAnnadirATiff & """"
    End Function

    ''' <summary>
    ''' comprueba si un certificado de un usuario está caducado o no
    ''' </summary>
    ''' <param name="certificado">certificado a comprobar, puede ser urna ruta a un cerificado PKCS nº 12 o serial number en caso de 
    ''' certificado electrónico.</param>
    ''' <param name="password">contraseña del certificado, en caso de no existir se pasa vacío ""</param>
    ''' <returns>Si el certificado está caducado se devuelve True, en caso de no estarlo se devuelve False</returns>
    ''' <remarks>Este servicio tiene dos formas se utilizarlo, si la cadena de texo que hace referecia al certificado la encuentra 
    ''' comoe el una ruta a un fichero de datos del certificado, es decir, que devuelve true a es función File.Exist, se llamará al 
    ''' constructor de X509Certificate de sistema y se asignará a certifiacdo. En caso de no estarlo se asignará a certificado 
    ''' directamente  del Almacen personal del sistema, éste sólo se puede llevara cabo en Windows y en este caso la contraseña del 
    ''' certificado es siempre vacía "". El certificado se obtendrá accediendo a su número de serie única llamando a las clases de 
    ''' X509Certificate2.
    ''' <para>Para poder utilizar su número de serie debe asegurase de pasar el número de serie sin espacios</para>
    ''' <para>Si lo va a utilizar en Linux o quiere asignar el certificado utilizado en un fichero de datos, debe pasar LA RUTA al archivo como primer parámetro </para>
    ''' 
    ''' </remarks>
    Private Function CertificadoCaducado(certificado As String, Optional password As String = "") As Boolean
        Dim cert As X509Certificate2
        ' A string naming an existing file is loaded as a certificate file. Anything else is taken
        ' as a serial number in the current user's personal store, which the parameterless
        ' X509Store opens. No match, or any store error, counts as expired, so the caller reports
        ' code 8.
        If File.Exists(certificado) Then
            ' An empty or Nothing password uses the constructor without a password. A load failure
            ' in this branch is not caught here and reaches the caller's catch as code 500.
            If String.IsNullOrEmpty(password) Then
                cert = New X509Certificate2(certificado)
                If X509CertCaducado(cert) Then
                    Return True
                Else
                    Return False
                End If
            Else
                cert = New X509Certificate2(certificado, password)
                If X509CertCaducado(cert) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Else
            Dim store = New X509Store
            Try
                store.Open(OpenFlags.ReadOnly)
                ' validOnly False keeps expired certificates in the result so the date check can
                ' reject them. Only the first match is checked.
                Dim lcert = store.Certificates.Find(X509FindType.FindBySerialNumber, certificado, False)

                If lcert.Count > 0 Then
                    cert = lcert.Item(0)
                    If Not X509CertCaducado(cert) Then
                        Return False
                    End If
                End If
                Return True
            Catch ex As Exception
                Return True
            Finally
                store.Close()
            End Try
        End If
    End Function

    ''' <summary>
    ''' The certificate counts as expired when now is at or after its expiry date.
    ''' GetExpirationDateString gives local time in the current culture and Date.Parse reads it back
    ''' with the same culture, so both sides of the comparison are local time.
    ''' </summary>
    Private Function X509CertCaducado(cert As X509Certificate2) As Boolean
        Dim dateAfter As String = cert.GetExpirationDateString()
        Dim d2 As DateTime = Date.Parse(dateAfter)
        If DateTime.Compare(DateTime.Now, d2) < 0 Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region

End Class
