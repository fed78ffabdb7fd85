' Drives a TWAIN scanning session from a hidden, off-screen form and turns each transferred page
' into bitmaps, image files, or per-document TIFF and PDF output. Load dispatches on peticion to
' list sources, show the selector, probe capabilities, show only the driver dialog, or enable
' acquisition. ScanCallback runs on the UI thread, queues itself again after each full pass and
' calls CaptureNativeImages, which hands each image to Procesar and calls Transferir after the
' last. In batch mode separator classes read each page from memorystream and decide when
' CerrarImagen closes a document, signing it locally or through a named-pipe helper process.
#Region "Imports"

Imports TWAINWorkingGroup
Imports TWAINWorkingGroup.TWAIN
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports FreeImageAPI
Imports System.IO
Imports GalreTec
Imports RalraNix
Imports System.Threading

#End Region

<ComVisible(False)>
Partial Friend Class ProxyWnd
    Inherits System.Windows.Forms.Form
    Implements IMessageFilter

    ''' <summary>
    ''' Converts dots per inch to dots per metre in Procesar; a 300 dpi page gives 300 × 39.37 =
    ''' 11811 dots per metre in each direction.
    ''' </summary>
    Private Const C_PULGADAXMETRO As Double = 39.37
    Private Const C_CMXPULGADA As Double = 2.54
    ''' <summary>
    ''' The form's own record of how far the session got, separate from m_twain.GetState. The open
    ''' helpers raise it and the close helpers lower it, and every check compares with &lt;, so the
    ''' order of EstadosTwain matters.
    ''' </summary>
    Private nEstado As EstadosTwain = EstadosTwain.NTN_PRESESION
    ''' <summary>
    ''' Used only to send DISABLEDS from Rollback and DeshabilitarDispositivo; enabling builds its
    ''' own TW_USERINTERFACE from a CSV string.
    ''' </summary>
    Private twUI As New TWAIN.TW_USERINTERFACE
    Private gArchivo As String
    ''' <summary>
    ''' Page position within the current acquisition: the insertion index into FMultiPagina when not
    ''' appending, and the number suffix of file names after the first page. While it is 0,
    ''' CaptureNativeImages treats the image as the first of the session.
    ''' </summary>
    Private iterador As Integer = 0
    ''' <summary>
    ''' Set by IniciarTiFF; when True, non-batch TIFF pages are appended instead of inserted at
    ''' iterador.
    ''' </summary>
    Private AnnadeAlFinal As Boolean
    ''' <summary>
    ''' Counts the pages the helper process accepted for the current document;
    ''' CertificarDocumentoGrandes waits until it reaches itPgCertAdd.
    ''' </summary>
    Friend imagenesEnviadas As Integer = 0
    ''' <summary>
    ''' Set by Transferir on the large-document path so the wait loop in CertificarDocumentoGrandes
    ''' can end even if not every page was accepted.
    ''' </summary>
    Private digitalizacionTerminada As Boolean = False
    Private nombreParaGuardar As String = ""
    ''' <summary>
    ''' True once the helper process has been started and the channel object created; the calls on
    ''' canal are guarded by it or by a Try.
    ''' </summary>
    Friend canalAbierto As Boolean = False
    ''' <summary>
    ''' Page threshold: documents above it show the waiting window, and from it upwards
    ''' ArchivosGrandes can hand signing to the helper process.
    ''' </summary>
    Private maxPagsArchivo As Integer = 20
    ''' <summary>
    ''' Bits per pixel of the most recent transfer, read by ArchivosGrandes.
    ''' </summary>
    Private bitsPerPixel As Integer = 0
    ''' <summary>
    ''' Created once by NuevoTwain and reused; while it is Nothing, ScanCallback returns FAILURE and
    ''' Rollback does nothing.
    ''' </summary>
    Private m_twain As TWAIN
    ''' <summary>
    ''' Shared by the ENDXFER and RESET calls in Rollback.
    ''' </summary>
    Private twpendingxfers As New TWAIN.TW_PENDINGXFERS
    Private osignpdf As New SignPdf
    Private oPdf As New PdfNet
    ''' <summary>
    ''' Holds the current page's bytes from Procesar until ProcesarTiff and the separator classes
    ''' read it through PaginaStream; each new page replaces it.
    ''' </summary>
    Private memorystream As MemoryStream

#Region "VariablesExternas"
    ''' <summary>
    ''' Source to open: when Nothing, AbrirDispositivo takes the first or default source, otherwise
    ''' it searches by this identity's ProductName. Rollback and CerrarDispositivo refresh it from
    ''' the open source before CLOSEDS.
    ''' </summary>
    Public SourceId As TWAIN.TW_IDENTITY
    ''' <summary>
    ''' Receives the user's choice from the source selector in SeleccionarDispositivo.
    ''' </summary>
    Public DefSourceId As TWAIN.TW_IDENTITY
    ''' <summary>
    ''' Honoured only when PuedeOcultarDT is True: 1 shows the driver dialog, any other value hides
    ''' it.
    ''' </summary>
    Public bShowUI As Integer = 1
    ''' <summary>
    ''' NegociarCapacidades sends CAP_FEEDERENABLED True when this is -1 and False for any other
    ''' value.
    ''' </summary>
    Public bActivarADF As Integer = -1
    Public EstadoADF As Integer
    Public nResolucion As Integer = -1
    Public nBrillo As Integer = -101
    Public nContraste As Integer = -101
    Public nProfBit As Integer = -1
    Public Compresion As Integer = 0
    ''' <summary>
    ''' Blank-page threshold in percent; only values above 0 enable detection in Procesar, so the
    ''' default -2 keeps every page.
    ''' </summary>
    Public DescartarVacuos As Double = -2
    ''' <summary>
    ''' Where pages go in an existing TIFF: Integer.MaxValue creates a new file, -1 appends, other
    ''' negatives count back from the end, and non-negatives are a page index; see IniciarTiFF.
    ''' </summary>
    Public AnnadirAtiff As Integer = Integer.MaxValue
    ''' <summary>
    ''' Chooses what Load does and, for acquisition, how Procesar stores each page.
    ''' </summary>
    Public peticion As EnPeticiones = EnPeticiones.AdquirirArchivo
    Public FlujoDatos As Stream
    Public Dispositivos() As TWAIN.TW_IDENTITY
    Public NombreArchivo As String
    Public oBitmaps() As System.Drawing.Bitmap
    Public hDib() As IntPtr
    Public bActivarDuplex As Integer = -1
    Public EstadoDuplex As Integer
    ''' <summary>
    ''' Set by a Comprobar run from CAP_UICONTROLLABLE; HabilitarDispositivo honours bShowUI only
    ''' when it is True.
    ''' </summary>
    Public PuedeOcultarDT As Boolean = False
    ''' <summary>
    ''' Set True by a Comprobar run only when both the feeder and automatic feed accept True;
    ''' NegociarCapacidades touches the feeder only when it is True.
    ''' </summary>
    Public TieneADF As Boolean = False
    ''' <summary>
    ''' Set by a Comprobar run from the current CAP_DUPLEXENABLED value; NegociarCapacidades changes
    ''' duplex only when it is True.
    ''' </summary>
    Public HaceDuplex As Boolean = False
    Public ActivaSoloUI As Boolean = False
    ''' <summary>
    ''' Error code left for the caller: 6 when a certified TIFF scan is below 200 dpi, 9 when a page
    ''' could not be converted to PDF, and 10 when page processing failed, which CaptureNativeImages
    ''' turns into ending the session.
    ''' </summary>
    Public ErrorRetornado As Integer = 0

    ''' <summary>
    ''' PDF paths of documents with at least one page that could not be converted; filled by
    ''' CovertirListStreamToPdfByte.
    ''' </summary>
    Public FacturasNoDigitalizadas As New List(Of String)
    Public OpcionesFV As OpcionesFirma.PropiedadesFirma
    Public OpcionesENI As OpcionesFirma.PropiedadesENI
    Public Compression_type As FREE_IMAGE_SAVE_FLAGS = FREE_IMAGE_SAVE_FLAGS.TIFF_LZW
    ''' <summary>
    ''' Pages per document in batch mode when above 0; crearPDFConMetadatoSeguro also treats -1 as
    ''' taking every page.
    ''' </summary>
    Public nSeparacionDocumentos As Integer
    Public porLote As Boolean
    Public loteConDirectorio As Boolean
    Public directorioLote As String
    Friend nombreArchivoPorLote As String 'Crea los nombre de archivo sin el directorio para crear grandes
    ''' <summary>
    ''' The last entry is the output TIFF path of the current document; crearPDFConMetadatoSeguro
    ''' writes its PDF beside it with the extension changed.
    ''' </summary>
    Public ImagenesTiff() As String
    Public Certificar As Boolean
    Public Certificado As String
    Public password As String
    Public FirmaVisible As String
    Public Metadatos() As ScanDoc.TMetadatos
    ''' <summary>
    ''' The last entry is the output path of the current signed PDF.
    ''' </summary>
    Public PDFCertificados() As String
    ''' <summary>
    ''' Multipage TIFF of the current document. CrearTIFF opens it on the last ImagenesTiff path, it
    ''' is closed there or in CerrarImagenSinCertificar, and CerrarImagen sets it to Nothing.
    ''' </summary>
    Friend FMPaginaCert As FIMULTIBITMAP
    ''' <summary>
    ''' Page count of the current document. EnviarImagenEjecutable64 sends a page as index
    ''' itPgCertAdd - 1, so the count must already include that page. Reset to 0 after each document
    ''' and in Transferir.
    ''' </summary>
    Friend itPgCertAdd As Integer
    ''' <summary>
    ''' One stream per page of the current document, read by the PDF conversion and by CrearTIFF;
    ''' CerrarImagen replaces the list after each document.
    ''' </summary>
    Friend ListFimgStream As New List(Of System.IO.Stream)
    Friend ListBMP As New List(Of System.Drawing.Bitmap)
    ''' <summary>
    ''' Handshake with the waiting window's thread: the label text is handed over here, and the
    ''' event is set once the window is shown, so ComenzarEsperaPlain returns only after it is
    ''' visible.
    ''' </summary>
    Private EsperaPlainLabelText As String = ""
    Private EsperaPlainMostrada As New ManualResetEvent(False)
    Public integracionSAP As Boolean
    Public paginaSeparacion As Boolean
    Public paginaSeparacionCodigoDeBarras As Boolean
    Public LocalizacionCodigoDeBarras As ValneRo.ConfiguracionSeparacionPorCodigoDeBarras = Nothing
    Public omitirTIFF As Boolean = False
    Public CrearPDFMetadatoSecure As Boolean = False
    ''' <summary>
    ''' Waiting window; AbrirEsperaPlain recreates it on its own thread each time it is shown.
    ''' </summary>
    Public EsperaPlain As New Form1
    Public ArchivoContadorSeparador As Integer = 0
    ''' <summary>
    ''' UsarTwain32 is passed to the TWAIN constructor and forced to False on a 64-bit word size;
    ''' UsarSistema32bit decides in Load whether the helper process is started.
    ''' </summary>
    Public Property UsarTwain32() As Boolean = False
    Public Property UsarSistema32bit() As Boolean = False
#End Region

#Region "Declaraciones"

    ''' <summary>
    ''' With True the form appears without taking focus from the active window.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowWithoutActivation() As Boolean
        Get
            Return True ' para prevenir que se active la ventana
        End Get
    End Property

    ''' <summary>
    ''' Reading Handle here creates the window handle when the instance is constructed; this value
    ''' is the parent window given to the TWAIN object and to CLOSEDSM.
    ''' </summary>
    Private m_intptrHwnd As IntPtr = Me.Handle
    ''' <summary>
    ''' Set once a disable or rollback has been requested for the session, so ScanCallback stops
    ''' capturing and sends no second rollback. ClearEvents resets both flags before enabling.
    ''' </summary>
    Private m_blDisableDsSent As Boolean = False
    ''' <summary>
    ''' Set when TWAIN reports transfer ready; from then on each ScanCallback pass captures an image
    ''' until m_blDisableDsSent is set.
    ''' </summary>
    Private m_blXferReadySent As Boolean = False
    Private m_intptrXfer As IntPtr = IntPtr.Zero
    Private m_intptrImage As IntPtr = IntPtr.Zero
    Private m_iImageBytes As Integer = 0
    Private m_twsetupmemxfer As TWAIN.TW_SETUPMEMXFER
    Private ultimoResultadoCodigodebarras As String = String.Empty
    Private resultaCodigoTemporal As String = String.Empty
    Private bloqueoPrimeraPasada As Boolean = False
    Private nombreDeArchivoAGuardar As String = String.Empty
    Private deboCerrarArchivo As Boolean = False
    Private ListaStreamActuales As New List(Of System.IO.Stream)
    Friend EsprimeraPaginaDigitalizada As Boolean = True
    ''' <summary>
    ''' Dots per metre of the current page, from the whole part of the reported resolution.
    ''' </summary>
    Friend PuntosPorMetroHorizontal As Double
    Friend PuntosPorMetroVertical As Double
    ''' <summary>
    ''' Multipage TIFF for non-batch acquisition, opened by IniciarTiFF and filled by ProcesarTiff.
    ''' </summary>
    Private FMultiPagina As FIMULTIBITMAP
    ''' <summary>
    ''' Set just before the source is enabled; while True, a Rollback that leaves state S5 also
    ''' closes the manager and the form.
    ''' </summary>
    Private cierrame As Boolean = False

#End Region

#Region "SoloExperimentos"
    ''' <summary>
    ''' Set to 0 just before the source is enabled.
    ''' </summary>
    Private m_iUseBitmap As Integer
    Private m_bitmapGraphic1 As Bitmap
    Private m_bitmapGraphic2 As Bitmap
    Private m_graphics1 As Graphics
    Private m_graphics2 As Graphics
    Private m_brushBackground As Brush
    Private m_rectangleBackground As Rectangle
    Private m_iImageCount As Integer = 0
#End Region

#Region "PROXY"
    ''' <summary>
    ''' WCF proxy to the helper process, created by wcfAbrirEjecutableFirma; it receives per-page
    ''' PDFs and signs documents.
    ''' </summary>
    Friend canal As WCF_Interprocess_Common.ITestServer
    ''' <summary>
    ''' Set to True by Transferir before closing the last document of the session.
    ''' </summary>
    Public Property ultimaFactura As Boolean = False

    ''' <summary>
    ''' Kernel32 calls that disable and restore WOW64 file system redirection around starting the
    ''' helper process.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32.dll", SetLastError:=True)> _
    Private Shared Function Wow64DisableWow64FsRedirection(ByRef ptr As IntPtr) As Boolean
    End Function
    <System.Runtime.InteropServices.DllImport("kernel32.dll", SetLastError:=True)> _
    Private Shared Function Wow64RevertWow64FsRedirection(ptr As IntPtr) As Boolean
    End Function

#End Region

    ''' <summary>
    ''' Request kinds that Load dispatches on; AdquirirBitMap, AdquirirHandles and AdquirirArchivo
    ''' all enable the source for acquisition.
    ''' </summary>
    <ComVisible(False)>
    Public Enum EnPeticiones As Integer
        TodosLosDispositvos = 0
        MostrarSeleccionador = 1
        AdquirirArchivo = 2
        AdquirirBitMap = 3
        AdquirirHandles = 4
        Comprobar = 5
        ModificarDT = 6
    End Enum

    ''' <summary>
    ''' Mirrors TWAIN states 1 to 7 in order; nEstado is compared with &lt;, so the values must stay
    ''' ascending.
    ''' </summary>
    <ComVisible(False)>
    Public Enum EstadosTwain As Integer
        NTN_PRESESION = 1
        NTN_SM_CARGADO = 2
        NTN_SM_ABIERTO = 3
        NTN_DISP_ABIERTO = 4
        NTN_DISP_HABILITADO = 5
        NTN_TRANSFER_LISTA = 6
        NTN_TRANSFIRIENDO = 7
    End Enum

    'Delegado. Este tipo sólo se usa en la aplicación Windows Forms.
    Public Delegate Sub ScanCallbackEvent()
    ' Delegado para ejecutar acciones en el hilo de la UI
    Public Delegate Sub RunInUiThreadDelegate(ByVal a_object As Object, ByVal a_action As System.Action)

    ''' <summary>
    ''' UsarTwain32 is still False here, so UsarSistema32bit is set only when GetMachineWordBitSize
    ''' reports 32.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        If UsarTwain32 Or TWAIN.GetMachineWordBitSize() = 32 Then UsarSistema32bit = True
    End Sub

    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)>
    Private Function PreFilterMessage(ByRef a_message As System.Windows.Forms.Message) As Boolean Implements IMessageFilter.PreFilterMessage
        ' Passes every application message to the TWAIN object so it can pick out messages from
        ' the data source. With no TWAIN object, True is returned, which under IMessageFilter
        ' stops the message from being dispatched.
        If m_twain IsNot Nothing Then
            Return m_twain.PreFilterMessage(a_message.HWnd, a_message.Msg, a_message.WParam, a_message.LParam)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Load adds the filter right after NuevoTwain, and the Closing handler removes it.
    ''' </summary>
    Public Sub SetMessageFilter(ByVal a_blAdd As Boolean)
        If a_blAdd Then
            Application.AddMessageFilter(Me)
        Else
            Application.RemoveMessageFilter(Me)
        End If
    End Sub

    Private Sub ScanCallbackEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Treats a missing TWAIN object or a state at or below S3 as closing, which makes
        ' ScanCallback return without work.
        ScanCallback(m_twain Is Nothing OrElse m_twain.GetState <= STATE.S3)
    End Sub


#Region "OverrideFuncs"
    'Llamadas desde el driver del escáner.
    Private Function ScanCallbackTrigger(ByVal a_blClosing As Boolean) As STS
        ' TWAIN may call this from any thread; BeginInvoke queues the real handling on the UI
        ' thread and returns SUCCESS at once.
        Me.BeginInvoke(New MethodInvoker(Sub() ScanCallbackEventHandler(Me, New EventArgs())))
        Return STS.SUCCESS
    End Function

    Private Function DeviceEventCallback() As STS
        Dim twsts As STS
        ' Reads queued device events with GET until the call stops returning SUCCESS; the events
        ' are read and discarded.
        Do
            Dim twdev As New TWAIN.TW_DEVICEEVENT
            twsts = m_twain.DatDeviceevent(TWAIN.DG.CONTROL, TWAIN.MSG.GET, twdev) 'Pide al Datasource/Escáner que envie el resto de eventos no procesados del dispositivo
            If twsts <> STS.SUCCESS Then Exit Do
            'Aquí se manejan los eventos, pero con este ejemplo borramos.
        Loop
        Return STS.SUCCESS
    End Function
    Private Function ScanCallback(ByVal a_blClosing As Boolean) As STS
        ' Early returns end the polling: only a pass that reaches the end queues itself again, so
        ' the loop stops once the state falls to S4 or below.
        If m_twain Is Nothing Then Return STS.FAILURE
        If m_twain.GetState <= STATE.S4 Then Return STS.SUCCESS
        If a_blClosing Then Return STS.SUCCESS
        ' From a non-UI thread the same call runs synchronously on the UI thread and its status is
        ' returned.
        If Me.InvokeRequired Then Return CType(Me.Invoke(New Func(Of STS)(Function() ScanCallback(a_blClosing))), STS)

        If m_twain.IsMsgXferReady AndAlso Not m_blXferReadySent Then
            m_blXferReadySent = True
        End If

        ' A close request or a close confirmation from the source each trigger a single rollback
        ' to S4; m_blDisableDsSent keeps either from running twice.
        If m_twain.IsMsgCloseDsReq AndAlso Not m_blDisableDsSent Then
            m_blDisableDsSent = True
            Rollback(STATE.S4)
        End If

        If m_twain.IsMsgCloseDsOk AndAlso Not m_blDisableDsSent Then
            m_blDisableDsSent = True
            Rollback(STATE.S4)
        End If

        ' Captures only between transfer ready and the rollback; the PDF licence is validated
        ' again before every capture.
        If m_blXferReadySent AndAlso Not m_blDisableDsSent Then
            osignpdf.ValidarLicencia(ScanDoc.LicVersionId, ScanDoc.LicMayorVersion, ScanDoc.LicModeId, ScanDoc.LicProgramName)
            CaptureNativeImages()
        End If
        ' Pumps pending messages, then queues the next pass, so the callback keeps polling while
        ' the source stays enabled.
        Application.DoEvents()
        Me.BeginInvoke(New MethodInvoker(Sub() ScanCallbackEventHandler(Me, New EventArgs())))
        Return STS.SUCCESS
    End Function

    ''' <summary>
    ''' Passed to TWAIN as its run-on-UI-thread delegate.
    ''' </summary>
    Private Sub RunInUiThread(ByVal a_action As System.Action)
        RunInUiThread(Me, a_action)
    End Sub

    Public Shared Sub RunInUiThread(ByVal a_object As Object, ByVal a_action As System.Action)
        Dim l_control As System.Windows.Forms.Control = DirectCast(a_object, System.Windows.Forms.Control)
        ' Invoke waits while the UI thread runs this method again with the same arguments, where
        ' InvokeRequired is False and the action runs.
        If l_control.InvokeRequired Then
            l_control.Invoke(New RunInUiThreadDelegate(AddressOf RunInUiThread), New Object() {a_object, a_action})
        Else
            a_action.Invoke()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Walks down one TWAIN state at a time; each If reads GetState again after the previous step,
    ''' so one call from S7 to S4 sends ENDXFER, then RESET if the source is still at S6, then
    ''' DISABLEDS. Lower targets also close the source and the manager.
    ''' </summary>
    Public Sub Rollback(ByVal a_state As STATE)
        If m_twain Is Nothing Then Return
        If m_twain.GetState = STATE.S7 And a_state < STATE.S7 Then m_twain.DatPendingxfers(TWAIN.DG.CONTROL, TWAIN.MSG.ENDXFER, twpendingxfers) ' esta condicion pasa muchas veces.
        If m_twain.GetState = STATE.S6 And a_state < STATE.S6 Then m_twain.DatPendingxfers(TWAIN.DG.CONTROL, TWAIN.MSG.RESET, twpendingxfers)
        If m_twain.GetState = STATE.S5 And a_state < STATE.S5 Then
            m_twain.DatUserinterface(TWAIN.DG.CONTROL, TWAIN.MSG.DISABLEDS, twUI) 'Deshabilitar el escaner
            ' Once the driver is disabled, a session started with cierrame set closes the manager
            ' and the form.
            If cierrame Then CerrarManejadorDispositivo() : Me.Close()
        End If
        If m_twain.GetState = STATE.S4 And a_state < STATE.S4 Then
            ' The identity is refreshed from the open source so CLOSEDS names the source that is
            ' actually open.
            TWAIN.CsvToIdentity(SourceId, m_twain.GetDsIdentity)
            m_twain.DatIdentity(TWAIN.DG.CONTROL, TWAIN.MSG.CLOSEDS, SourceId)
        End If
        If m_twain.GetState = STATE.S3 And a_state < STATE.S3 Then
            m_twain.DatParent(TWAIN.DG.CONTROL, TWAIN.MSG.CLOSEDSM, m_intptrHwnd)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing and returns True once nEstado has reached NTN_SM_ABIERTO. On an OPENDSM failure
    ''' it closes the manager, which also closes the form.
    ''' </summary>
    Private Function AbrirManejadorDispositivo() As Boolean
        Try
            'Inicializar Manejador del dispositivo 
            If nEstado < EstadosTwain.NTN_SM_ABIERTO Then
                Dim l_intptrHwnd As IntPtr = Me.Handle
                Dim twsts As STS
                NuevoTwain()
                twsts = m_twain.DatParent(TWAIN.DG.CONTROL, TWAIN.MSG.OPENDSM, l_intptrHwnd)
                If twsts <> STS.SUCCESS Then
                    ScanDoc.Log("Resultado de DSMparent_OpenDSM no exitoso. Función AbrirManejadorDispositivo() de ProxyWnd")
                    CerrarManejadorDispositivo()
                    Return False
                End If
                nEstado = EstadosTwain.NTN_SM_ABIERTO
            End If
            Return True
        Catch ex As Exception
            ScanDoc.Log("Excepción en Función AbrirManejadorDispositivo() de ProxyWnd: " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens the first listed source unless its product name is empty or contains WIA, in which
    ''' case it falls back to the default source; any failure closes the manager and returns False.
    ''' </summary>
    Private Function AbrirDispositivoXDefecto() As Boolean
        Try
            'Inicializar Manejador del dispositivo
            If nEstado < EstadosTwain.NTN_DISP_ABIERTO Then
                If nEstado < EstadosTwain.NTN_SM_ABIERTO Then
                    If Not AbrirManejadorDispositivo() Then
                        Return False
                    End If
                End If
                Dim esValido As Boolean = False
                Dim twsts As STS
                SourceId = Nothing
                twsts = m_twain.DatIdentity(TWAIN.DG.CONTROL, TWAIN.MSG.GETFIRST, SourceId)
                If twsts <> STS.SUCCESS Then
                    ScanDoc.Log("Resultado de DSMident_GetFirst no exitoso, el dispositivo no se ha podido abrir. Función AbrirDispositivoXDefecto() de ProxyWnd")
                    CerrarManejadorDispositivo()
                    Return False
                Else
                    If Not String.IsNullOrEmpty(SourceId.ProductName.Get) Then
                        If Not SourceId.ProductName.Get.Contains("WIA") Then
                            esValido = True
                        End If
                    End If
                End If
                If Not esValido Then
                    SourceId = Nothing
                    twsts = m_twain.DatIdentity(TWAIN.DG.CONTROL, TWAIN.MSG.GETDEFAULT, SourceId)
                    If twsts <> STS.SUCCESS Then
                        ScanDoc.Log("Resultado de DSMident_GetDefault no exitoso, el dispositivo no se ha podido abrir. Función AbrirDispositivoXDefecto() de ProxyWnd")
                        CerrarManejadorDispositivo()
                        Return False
                    End If
                End If
                ' nEstado moves to NTN_DISP_ABIERTO only after OPENDS succeeds.
                twsts = m_twain.DatIdentity(TWAIN.DG.CONTROL, TWAIN.MSG.OPENDS, SourceId)
                If twsts <> STS.SUCCESS Then
                    ScanDoc.Log("Resultado de DSMident_OpenDS no exitoso, el dispositivo no se ha podido abrir. Función AbrirDispositivoXDefecto() de ProxyWnd")
                    CerrarManejadorDispositivo()
                    Return False
                End If
                nEstado = EstadosTwain.NTN_DISP_ABIERTO
            End If
            Return True
        Catch ex As Exception
            ScanDoc.Log("Excepción en Función AbrirDispositivoXDefecto() de ProxyWnd: " & ex.ToString)
            CerrarManejadorDispositivo()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' With a saved SourceId, opens the source whose product name matches it instead of the
    ''' default.
    ''' </summary>
    Private Function AbrirDispositivo() As Boolean
        If IsNothing(SourceId) Then
            Return AbrirDispositivoXDefecto()
        End If
        Try
            'Inicializar Manejador del dispositivo
            If nEstado < EstadosTwain.NTN_DISP_ABIERTO Then
                If nEstado < EstadosTwain.NTN_SM_ABIERTO Then
                    If Not AbrirManejadorDispositivo() Then
                        Return False
                    End If
                End If
                Dim esValido As Boolean = False
                ' The name is read before SourceId is overwritten by the enumeration below.
                Dim NombreEscanerGuardado As String = SourceId.ProductName.Get
                Dim twsts As STS

                SourceId = Nothing
                twsts = m_twain.DatIdentity(TWAIN.DG.CONTROL, TWAIN.MSG.GETFIRST, SourceId)
                If twsts <> STS.SUCCESS Then
                    ScanDoc.Log("Resultado de DSMident_GetFirst no exitoso, el dispositivo no se ha podido abrir. Función AbrirDispositivo() de ProxyWnd")
                    CerrarManejadorDispositivo()
                    Return False
                Else
                    ' An empty saved name accepts whatever GETFIRST returned.
                    If NombreEscanerGuardado = "" Then
                        ' no hace nada
                    Else
                        If SourceId.ProductName.Get = NombreEscanerGuardado Then
                            esValido = True
                        Else
                            twsts = STS.SUCCESS
                            ' Walks GETNEXT until a product name matches or the status stops being
                            ' SUCCESS; no match logs, closes the manager and returns False.
                            While twsts = STS.SUCCESS
                                twsts = m_twain.DatIdentity(TWAIN.DG.CONTROL, TWAIN.MSG.GETNEXT, SourceId)
                                If SourceId.ProductName.Get = NombreEscanerGuardado Then
                                    esValido = True
                                    Exit While
                                End If
                            End While
                        End If
                        If Not esValido Then
                            ScanDoc.Log("No se ha encontrado el escáner. No se puede seleccionar el escáner. Función AbrirDispositivo() de ProxyWnd")
                            CerrarManejadorDispositivo()
                            Return False
                        End If
                    End If

                End If
                twsts = m_twain.DatIdentity(TWAIN.DG.CONTROL, TWAIN.MSG.OPENDS, SourceId)
                If twsts <> STS.SUCCESS Then
                    If SourceId.Manufacturer.ToString = "RICOH" Then
                    End If
                    ScanDoc.Log("Resultado de DSMident_OpenDS no exitoso, el dispositivo no se ha podido abrir. Función AbrirDispositivo() de ProxyWnd")
                    CerrarManejadorDispositivo()
                    Return False
                End If
                nEstado = EstadosTwain.NTN_DISP_ABIERTO
            End If
            Return True
        Catch ex As Exception
            ScanDoc.Log("Excepción en Función AbrirDispositivo() de ProxyWnd: " & ex.ToString)
            CerrarManejadorDispositivo()
            Return False
        End Try
    End Function
    Public Sub ClearEvents()
        m_blXferReadySent = False
        m_blDisableDsSent = False
    End Sub

    ''' <summary>
    ''' Shows only the driver's own settings dialog through ENABLEDSUIONLY for the ModificarDT
    ''' request; no capabilities are negotiated here.
    ''' </summary>
    Private Function HabilitarDriverTwain() As Boolean
        Const l_twcans As String = "TRUE,FALSE" ' Equivale a mostrar la interfaz y que te incluya la pestaña del Driver

        Try
            If nEstado < EstadosTwain.NTN_DISP_ABIERTO Then
                If Not AbrirDispositivo() Then
                    Return False
                End If
            End If
            'Mostrar la pestaña desde mi App
            Dim l_strEnable As String = l_twcans & "," & Me.Handle.ToString

            ClearEvents()
            Dim twsts As STS, l_twui As New TWAIN.TW_USERINTERFACE
            m_twain.CsvToUserinterface(l_twui, l_strEnable)
            twsts = m_twain.DatUserinterface(TWAIN.DG.CONTROL, TWAIN.MSG.ENABLEDSUIONLY, l_twui)
            ' Set whatever the result, so leaving S5 later closes the manager and the form.
            cierrame = True
            If twsts <> STS.SUCCESS Then
                ScanDoc.Log("Resultado de Twain.DSuserif no exitoso en función HabilitarDriverTwain de ProxyWnd")
                ' Marks the disable as sent so the callback does not roll back a second time.
                m_blDisableDsSent = True
                Rollback(STATE.S4)
                Return False
            End If

        Catch ex As Exception
            ScanDoc.Log("Excepción en HabilitarDriverTwain() de ProxyWnd: " & ex.ToString)
            CerrarDispositivo()
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Sends only capabilities that differ from what a Comprobar run recorded; each failed set is
    ''' logged by PonCapacidad, and the function always returns True.
    ''' </summary>
    Private Function NegociarCapacidades() As Boolean
        Dim l_strCapacidad As String = ""
        If TieneADF Then
            ' CInt of a Boolean gives -1 for True and 0 for False, so EstadoADF is compared with
            ' -1 when bActivarADF is 1 and with 0 otherwise; EstadoADF is not updated after the
            ' set.
            If Not EstadoADF = CInt(bActivarADF = 1) Then
                Dim cap As New TWAIN.TW_CAPABILITY
                Try
                    cap = Nothing
                    If bActivarADF = -1 Then
                        m_twain.CsvToCapability(cap, l_strCapacidad, "CAP_FEEDERENABLED,TWON_ONEVALUE,TWTY_BOOL,True")
                    Else
                        m_twain.CsvToCapability(cap, l_strCapacidad, "CAP_FEEDERENABLED,TWON_ONEVALUE,TWTY_BOOL,False")
                    End If
                    If PonCapacidad(cap) Then
                    End If
                Finally
                    cap = Nothing
                End Try

            End If
        End If
        If HaceDuplex Then
            ' Duplex is left alone while bActivarDuplex is -1; 0 or 1 is sent only when it differs
            ' from EstadoDuplex, which is updated when the set succeeds.
            If bActivarDuplex > -1 Then
                If Not EstadoDuplex = bActivarDuplex Then
                    Dim cap As New TWAIN.TW_CAPABILITY
                    Try
                        cap = Nothing
                        l_strCapacidad = ""
                        If bActivarDuplex = 1 Then
                            m_twain.CsvToCapability(cap, l_strCapacidad, "CAP_DUPLEXENABLED,TWON_ONEVALUE,TWTY_BOOL,True")
                        Else
                            m_twain.CsvToCapability(cap, l_strCapacidad, "CAP_DUPLEXENABLED,TWON_ONEVALUE,TWTY_BOOL,false")
                        End If
                        If PonCapacidad(cap) Then EstadoDuplex = bActivarDuplex
                    Finally
                        cap = Nothing
                    End Try

                End If

            End If


        End If
        Return True
    End Function

    ''' <summary>
    ''' Order matters: the TWAIN object and open source must exist before capabilities are
    ''' negotiated, and the event flags are cleared before ENABLEDS so the callback starts a fresh
    ''' session. After success, images arrive through ScanCallback; on failure the device and the
    ''' form are closed.
    ''' </summary>
    Private Function HabilitarDispositivo() As Boolean
        Dim l_strHandle As String 'Habilitar Driver Twain
        Try
            NuevoTwain()
            If nEstado < EstadosTwain.NTN_DISP_ABIERTO Then
                If Not AbrirDispositivo() Then
                    Return False
                End If
            End If
            NegociarCapacidades()
            ClearEvents()
            ' The driver dialog can be hidden only when the source reported CAP_UICONTROLLABLE and
            ' bShowUI is not 1; every other case shows it.
            If PuedeOcultarDT Then
                If bShowUI = 1 Then
                    l_strHandle = "TRUE,FALSE," & Me.Handle.ToString.Trim 'Equivale a mostrar la interfaz no incluye configuracion del dispositivo 
                Else
                    l_strHandle = "FALSE,FALSE," & Me.Handle.ToString
                End If
            Else
                l_strHandle = "TRUE,FALSE," & Me.Handle.ToString
            End If
            'Antes de llamar al Enable guarda el modo bitmap y asegúrate de ponerlo en 0
            m_iUseBitmap = 0
            Dim twsts As STS, l_twui As New TWAIN.TW_USERINTERFACE
            m_twain.CsvToUserinterface(l_twui, l_strHandle)

            cierrame = True
            twsts = m_twain.DatUserinterface(TWAIN.DG.CONTROL, TWAIN.MSG.ENABLEDS, l_twui)
            If twsts <> STS.SUCCESS Then
                CerrarDispositivo()
                Me.Close()
                Return False
            End If

        Catch ex As Exception
            CerrarDispositivo()
            Me.Close()
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Lists the sources into Dispositivos, dropping any later one named "TWAIN2 Software Scanner"
    ''' while storing the first identity unfiltered. Returns True whenever Dispositivos holds an
    ''' array, including one left from an earlier call.
    ''' </summary>
    Public Function TodosLosDispositivos() As Boolean
        Dim twIdentidad As New TWAIN.TW_IDENTITY
        Dim twsts As STS
        If nEstado >= EstadosTwain.NTN_SM_ABIERTO OrElse AbrirManejadorDispositivo() Then
            Try
                twIdentidad = Nothing
                twsts = m_twain.DatIdentity(TWAIN.DG.CONTROL, TWAIN.MSG.GETFIRST, twIdentidad)
                If twsts = STS.SUCCESS Then
                    ReDim Dispositivos(0)
                    Dispositivos(0) = twIdentidad
                    Dim contador As Integer = 1
                    Do Until twsts = STS.ENDOFLIST
                        twsts = m_twain.DatIdentity(TWAIN.DG.CONTROL, TWAIN.MSG.GETNEXT, twIdentidad)
                        If twsts = STS.SUCCESS Then
                            If twIdentidad.ProductName.Get <> "TWAIN2 Software Scanner" Then
                                ReDim Preserve Dispositivos(contador)
                                Dispositivos(contador) = twIdentidad
                                contador += 1
                            End If
                        Else
                            Exit Do
                        End If
                    Loop
                Else
                    ScanDoc.Log("DSMident no exitoso en función TodoLosDispositivos de ProxyWnd. No se han podido obtener los dispositivos")
                End If
            Catch ex As Exception
                ScanDoc.Log("Excepción en función TodoLosDispositivos de ProxyWnd. No se han podido obtener los dispositivos: " & ex.ToString)
            End Try
        End If
        ' Closing the manager also closes the form, so a listing request ends the window.
        If Not nEstado < EstadosTwain.NTN_SM_ABIERTO Then CerrarManejadorDispositivo()
        Return Dispositivos IsNot Nothing
    End Function

    ''' <summary>
    ''' Preselects the default source and shows the TWAIN selection dialog, leaving the choice in
    ''' DefSourceId. Cancel and other failures throw to the caller after the Finally has closed the
    ''' manager and the form.
    ''' </summary>
    Public Sub SeleccionarDispositivo()
        Try
            If nEstado >= EstadosTwain.NTN_SM_ABIERTO OrElse AbrirManejadorDispositivo() Then
                DefSourceId = Nothing
                Dim twsts As STS = m_twain.DatIdentity(TWAIN.DG.CONTROL, TWAIN.MSG.GETDEFAULT, DefSourceId)
                If twsts = STS.SUCCESS Then
                    Dim twstsSeleccion As STS = m_twain.DatIdentity(TWAIN.DG.CONTROL, TWAIN.MSG.USERSELECT, DefSourceId)
                    If twstsSeleccion <> STS.SUCCESS Then
                        If twstsSeleccion = STS.CANCEL Then Throw New Exception("Acción Cancelada por el usuario")
                        Throw New Exception(twstsSeleccion.ToString)
                    End If
                Else
                    If twsts = STS.CANCEL Then Throw New Exception("Acción Cancelada por el usuario")
                    Throw New Exception(twsts.ToString)
                End If
            End If
        Finally
            If Not nEstado < EstadosTwain.NTN_SM_ABIERTO Then CerrarManejadorDispositivo()
        End Try
    End Sub

    ''' <summary>
    ''' Succeeds without a call while nEstado is below NTN_DISP_HABILITADO; after a successful
    ''' DISABLEDS nEstado drops to NTN_DISP_ABIERTO.
    ''' </summary>
    Public Function DeshabilitarDispositivo() As Boolean
        If nEstado < EstadosTwain.NTN_DISP_HABILITADO OrElse m_twain.DatUserinterface(TWAIN.DG.CONTROL, TWAIN.MSG.DISABLEDS, twUI) = STS.SUCCESS Then
            If Not nEstado < EstadosTwain.NTN_DISP_HABILITADO Then nEstado = EstadosTwain.NTN_DISP_ABIERTO
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Disables first, then closes the source with its identity refreshed; returns True at once
    ''' when no source is open.
    ''' </summary>
    Public Function CerrarDispositivo() As Boolean
        DeshabilitarDispositivo()
        If nEstado < EstadosTwain.NTN_DISP_ABIERTO Then
            Return True
        Else
            TWAIN.CsvToIdentity(SourceId, m_twain.GetDsIdentity)
            If m_twain.DatIdentity(TWAIN.DG.CONTROL, TWAIN.MSG.CLOSEDS, SourceId) = STS.SUCCESS Then
                If Not nEstado < EstadosTwain.NTN_DISP_ABIERTO Then nEstado = EstadosTwain.NTN_SM_ABIERTO
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Closes source and manager in turn and leaves nEstado at NTN_SM_CARGADO. The Finally always
    ''' closes the form, and exceptions are swallowed into False.
    ''' </summary>
    Private Function CerrarManejadorDispositivo() As Boolean
        Try
            If CerrarDispositivo() Then
                If nEstado < EstadosTwain.NTN_SM_ABIERTO Then Return True
                If m_twain.DatParent(TWAIN.DG.CONTROL, TWAIN.MSG.CLOSEDSM, m_intptrHwnd) = STS.SUCCESS Then
                    If Not nEstado < EstadosTwain.NTN_SM_ABIERTO Then nEstado = EstadosTwain.NTN_SM_CARGADO
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
        Finally
            Me.Close()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reads a capability's current value; success also needs a non-zero container handle, and
    ''' nothing is read before a source is open.
    ''' </summary>
    Private Function ObtenActualCapacidad(ByRef cap As TWAIN.TW_CAPABILITY) As Boolean
        Try
            If nEstado < EstadosTwain.NTN_DISP_ABIERTO Then Return False
            Dim twsts As STS = m_twain.DatCapability(TWAIN.DG.CONTROL, TWAIN.MSG.GETCURRENT, cap)
            If twsts = STS.SUCCESS AndAlso cap.hContainer <> IntPtr.Zero Then Return True
            ScanDoc.Log("Resultado de Twain1.DScap_GetCurrent no exitoso, no se ha podido obtener la capacidad actual. Función ObtenActualCapacidad() de ProxyWnd")
        Catch ex As Exception
            ScanDoc.Log("Excepción en Twain1.DScap_GetCurrent, no se ha podido obtener la capacidad actual. Función ObtenActualCapacidad() de ProxyWnd: " & ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Sets a capability and returns whether the source accepted it; it refuses before a source is
    ''' open.
    ''' </summary>
    Private Function PonCapacidad(ByRef cap As TWAIN.TW_CAPABILITY) As Boolean
        Try
            If nEstado < EstadosTwain.NTN_DISP_ABIERTO Then Return False
            Dim twsts As STS = m_twain.DatCapability(TWAIN.DG.CONTROL, TWAIN.MSG.[SET], cap)
            If twsts <> STS.SUCCESS Then ScanDoc.Log("Resultado de Twain1.DScap_Set no exitoso :(. Función PonCapacidad de ProxyWnd")
            Return twsts = STS.SUCCESS
        Catch ex As Exception
            ScanDoc.Log("Excepción en Twain1.DScap_Set. Función PonCapacidad de ProxyWnd: " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates the TWAIN object once per form and reuses it; on a 64-bit word size the 32-bit TWAIN
    ''' option is forced off. If construction throws, m_twain stays Nothing.
    ''' </summary>
    Private Sub NuevoTwain()
        Try
            Dim UseAlternateDSM As Boolean
            UseAlternateDSM = False

            'Instanciar Twain
            If Not TWAIN.GetMachineWordBitSize() = 32 Then
                UsarTwain32 = False
            End If

            If m_twain Is Nothing Then

                Dim l_runinuithreaddelegate As New TWAIN.RunInUiThreadDelegate(AddressOf RunInUiThread)
                Dim l_devicecallback As New TWAIN.DeviceEventCallback(AddressOf DeviceEventCallback)
                Dim l_scancallback As New TWAIN.ScanCallback(AddressOf ScanCallbackTrigger)
                ' Registers the application identity and the device-event, scan and
                ' run-on-UI-thread callbacks, with the form's handle as parent.
                m_twain = New TWAIN("NtnTwainNet", "DigiFactIn", "Lorvivex",
                        2, 4, &H20000003UI,
                        TWAIN.TWCY.SPAIN, "TWAIN CS Scan App", TWAIN.TWLG.SPANISH, 2, 4, UsarTwain32, UseAlternateDSM, l_devicecallback, l_scancallback, l_runinuithreaddelegate, m_intptrHwnd)

            End If

        Catch ex As Exception
            ScanDoc.Log("Excepción en Nuevo Twain): " & ex.Message.ToString)
            m_twain = Nothing
        End Try
    End Sub

    Private Sub ProxiWnd_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Validates the PDF licence and logs the outcome before anything else; a failed validation
        ' is only logged.
        oPdf.ValidarLicencia(ScanDoc.LicVersionId, ScanDoc.LicMayorVersion, ScanDoc.LicModeId, ScanDoc.LicProgramName)
        ScanDoc.Log(String.Format("Validado PDFNET: {0} {1}-{2}-{3}-{4}", oPdf.estadoValidacion, ScanDoc.LicVersionId, ScanDoc.LicMayorVersion, ScanDoc.LicModeId, ScanDoc.LicProgramName))
        If oPdf.estadoValidacion = False Then
            ScanDoc.Log(oPdf.UltimoError)
        End If
        NuevoTwain() 'Instanciar Twain
        ' The filter is installed after the TWAIN object exists, so source messages reach
        ' PreFilterMessage.
        SetMessageFilter(True)

        Select Case peticion

            Case EnPeticiones.MostrarSeleccionador
                SeleccionarDispositivo()

            Case EnPeticiones.TodosLosDispositvos
                TodosLosDispositivos()

            Case EnPeticiones.AdquirirBitMap, EnPeticiones.AdquirirHandles, EnPeticiones.AdquirirArchivo

                ' The helper process is started only on a 32-bit word size and only once per form;
                ' a failure is logged and acquisition continues without the channel.
                If UsarSistema32bit = True AndAlso canalAbierto = False Then
                    canalAbierto = wcfAbrirEjecutableFirma()
                    If canalAbierto = False Then
                        ScanDoc.Log("Error al abrir servicio de firma.")
                    End If
                End If
                Dim habilitaDriver = HabilitarDispositivo()
                If habilitaDriver = False Then
                    ScanDoc.Log("Dispositivo no habilitado. ProxyWnd_Load. EnPeticiones.AdquirirArchivo, EnPeticiones.AdquirirBitMap, EnPeticiones.AdquirirHandles")
                End If

            ' Probes the open source and stores what it supports in PuedeOcultarDT, TieneADF,
            ' EstadoADF, HaceDuplex, EstadoDuplex and ActivaSoloUI; the Finally closes the manager
            ' and the form whatever happens.
            Case EnPeticiones.Comprobar
                If AbrirDispositivo() Then
                    Dim nConfigPath As String = GartaRia.M_UtlConfiguracion.DirectorioConfiguracionUsuario()
                    Dim l_strCapacidad As String = ""
                    Try
                        Dim cap As New TWAIN.TW_CAPABILITY
                        Dim capvaluecsv As String  'Valor de una capacidad
                        m_twain.CsvToCapability(cap, l_strCapacidad, "CAP_UICONTROLLABLE,TWON_ONEVALUE")
                        If ObtenActualCapacidad(cap) Then
                            capvaluecsv = m_twain.CapabilityToCsv(cap, True)
                            ' The CSV form of a capability counts as true when it ends in ,1 or
                            ' ,TRUE; anything else, or a failed read, counts as false.
                            If capvaluecsv.EndsWith(",1") OrElse capvaluecsv.EndsWith(",TRUE") Then
                                PuedeOcultarDT = True
                            Else
                                PuedeOcultarDT = False
                            End If
                        Else
                            PuedeOcultarDT = False
                        End If


                        'Comprobar el ADF
                        cap = Nothing
                        Dim l_estadoADF As Integer = 0 ' Descativado
                        Dim EstadoAutomatico As Integer = 0
                        m_twain.CsvToCapability(cap, l_strCapacidad, "CAP_FEEDERENABLED,TWON_RANGE")
                        cap.ConType = TWAIN.TWON.RANGE
                        If ObtenActualCapacidad(cap) Then
                            capvaluecsv = m_twain.CapabilityToCsv(cap, True)
                            If capvaluecsv.EndsWith(",1") OrElse capvaluecsv.EndsWith(",TRUE") Then
                                l_estadoADF = 1
                            Else
                                l_estadoADF = 0
                            End If
                            cap = Nothing
                            ' The feeder is enabled only to test automatic feeding; the feeder and
                            ' autofeed values read beforehand are restored afterwards.
                            m_twain.CsvToCapability(cap, l_strCapacidad, "CAP_FEEDERENABLED,TWON_ONEVALUE,TWTY_BOOL,TRUE")
                            If PonCapacidad(cap) Then
                                'Devuelve si puede o no enviar página a página
                                cap = Nothing
                                m_twain.CsvToCapability(cap, l_strCapacidad, "CAP_AUTOFEED,TWON_RANGE")
                                If ObtenActualCapacidad(cap) Then
                                    capvaluecsv = m_twain.CapabilityToCsv(cap, True)
                                    If capvaluecsv.EndsWith(",1") OrElse capvaluecsv.EndsWith(",TRUE") Then
                                        EstadoAutomatico = 1
                                    Else
                                        EstadoAutomatico = 0
                                    End If

                                Else
                                    EstadoAutomatico = 0
                                End If

                                cap = Nothing
                                m_twain.CsvToCapability(cap, l_strCapacidad, "CAP_AUTOFEED,TWON_ONEVALUE,TWTY_BOOL,TRUE")
                                ' TieneADF becomes True only when automatic feed also accepts
                                ' True.
                                If PonCapacidad(cap) Then
                                    'Hay ADF y se puede activar la digitalización automática página a página
                                    TieneADF = True
                                    ' EstadoADF is 1 only when both were on before probing; feeder
                                    ' on with autofeed off gives 0.
                                    EstadoADF = CInt(IIf(l_estadoADF > 0 AndAlso EstadoAutomatico > 0, 1, 0))
                                    cap = Nothing
                                    m_twain.CsvToCapability(cap, l_strCapacidad, "CAP_AUTOFEED,TWON_ONEVALUE,TWTY_BOOL," & EstadoAutomatico.ToString)
                                    PonCapacidad(cap)
                                Else
                                    TieneADF = False
                                End If

                                cap = Nothing
                                m_twain.CsvToCapability(cap, l_strCapacidad, "CAP_FEEDERENABLED,TWON_ONEVALUE,TWTY_BOOL," & l_estadoADF.ToString)
                                PonCapacidad(cap)
                                cap = Nothing
                            End If
                        End If
                        If IsNothing(cap) = False Then cap = Nothing

                        'Comprobar el Duplex
                        m_twain.CsvToCapability(cap, l_strCapacidad, "CAP_DUPLEX,TWON_ONEVALUE")
                        ' Duplex is checked only when CAP_DUPLEX can be read; HaceDuplex then
                        ' follows the current CAP_DUPLEXENABLED value, so a duplex-capable source
                        ' with duplex off reports False.
                        If ObtenActualCapacidad(cap) Then
                            cap = Nothing
                            m_twain.CsvToCapability(cap, l_strCapacidad, "CAP_DUPLEXENABLED,TWON_ONEVALUE")
                            If ObtenActualCapacidad(cap) Then
                                capvaluecsv = m_twain.CapabilityToCsv(cap, True)
                                If capvaluecsv.EndsWith(",1") OrElse capvaluecsv.EndsWith(",TRUE") Then
                                    EstadoDuplex = 1
                                    HaceDuplex = True
                                Else
                                    EstadoDuplex = 0
                                    HaceDuplex = False
                                End If
                            Else
                                EstadoDuplex = 0
                                HaceDuplex = False
                            End If
                        Else
                            EstadoDuplex = 0
                            HaceDuplex = False
                        End If
                        'Comprobar si el escáner solo puede mostrar la interfaz
                        cap = Nothing
                        m_twain.CsvToCapability(cap, l_strCapacidad, "CAP_ENABLEDSUIONLY,TWON_ONEVALUE")
                        If ObtenActualCapacidad(cap) Then
                            capvaluecsv = m_twain.CapabilityToCsv(cap, True)
                            If capvaluecsv.EndsWith(",1") OrElse capvaluecsv.EndsWith(",TRUE") Then
                                ActivaSoloUI = True
                            Else
                                ActivaSoloUI = False
                            End If
                        Else
                            ActivaSoloUI = False
                        End If
                        cap = Nothing

                    Catch ex As Exception
                        ScanDoc.Log("Excepción en ProxyWnd_Load. EnPeticiones.Comprobar (error al obtener las capacidades): " & ex.ToString)
                    Finally
                        CerrarManejadorDispositivo()
                    End Try

                End If

            ' Shows the driver's settings dialog; if that cannot be done, the manager and the form
            ' are closed.
            Case EnPeticiones.ModificarDT
                'Path para abrir el DriverTwain para cambiar la configuración
                If Not HabilitarDriverTwain() Then
                    CerrarManejadorDispositivo()
                    Me.Close()
                End If
        End Select

        ' Moves the form off-screen to (-100, -100) so it stays out of sight.
        Me.Location = New System.Drawing.Point(-100, -100)
    End Sub
    ''' <summary>
    ''' CaptureNativeImages calls this after the last pending transfer. If the current document
    ''' still has pages, it warns when there are fewer than nSeparacionDocumentos, lets the
    ''' large-document wait end, and closes the document. The Finally resets the counters, stops the
    ''' helper process and drops the image handles.
    ''' </summary>
    Public Sub Transferir()
        Try
            If itPgCertAdd > 0 Then

                If itPgCertAdd < nSeparacionDocumentos Then
                    MessageBox.Show("   El último documento digitalizado tiene un número   " & vbCrLf &
                        "   de páginas inferior del que se le ha asignado   " & vbCrLf &
                        "   por favor, revise que el documento esté completo   ",
                        "Digitalización Certificada", MessageBoxButtons.OK, MessageBoxIcon.Warning,
                        MessageBoxDefaultButton.Button2, MessageBoxOptions.ServiceNotification)

                End If
                If ArchivosGrandes() = True Then
                    digitalizacionTerminada = True
                End If
                ultimaFactura = True
                CerrarImagen()
            End If
        Catch ex As Exception
            ScanDoc.Log(ex.ToString)
        Finally
            terminarEsperaPlain()
            imagenesEnviadas = 0
            itPgCertAdd = 0
            If canalAbierto Then
                Try
                    canal.LimpiarLista()
                    wcfCerrarEjecutableFirma()
                Catch ex As Exception
                    ScanDoc.Log("Error Canal: " + ex.Message)
                End Try
            End If
            FMPaginaCert = Nothing
            FMultiPagina = Nothing
            ' oPdf is released here, so the PDF methods cannot be used again on this form.
            oPdf = Nothing
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Copies the native image into a byte array and frees the TWAIN memory straight away, so
    ''' everything after works on memorystream. Blank pages are dropped before anything is stored.
    ''' </summary>
    Public Sub Procesar(ByVal hImg As IntPtr, ByVal ImgInf As TWAIN.TW_IMAGEINFO, ByVal ImagenesPendientes As Integer)
        Dim fibImage As FIBITMAP
        Dim indiceBitmap As Integer
        If Not hImg = IntPtr.Zero Then
            Dim size As Integer = 0
            Dim byteArray() As Byte = m_twain.NativeToByteArray(hImg, True, size)
            m_twain.DsmMemUnlock(hImg)
            m_twain.DsmMemFree(hImg, False)

            memorystream = New MemoryStream(byteArray)
            memorystream.Position = 0

            ' A page at 300 dpi horizontally gives 300 × 39.37 = 11811 dots per metre; only the
            ' whole part of the resolution is used.
            PuntosPorMetroHorizontal = ImgInf.XResolution.Whole * C_PULGADAXMETRO
            PuntosPorMetroVertical = ImgInf.YResolution.Whole * C_PULGADAXMETRO

            Dim bmp As Bitmap
            'Detecta si la imagen esta en blanco 
            If DescartarVacuos > 0 Then
                Dim FMVacioDetecta As FIBITMAP
                FMVacioDetecta = FreeImage.LoadFromStream(memorystream)
                If FMVacioDetecta.IsNull = False AndAlso PaginaEnBlanco.EsPaginaEnBlanco(FMVacioDetecta, CInt(DescartarVacuos)) = True Then
                    ' CaptureNativeImages adds 1 to iterador after each page when there is a file
                    ' name, so this decrement keeps the index: with iterador 3, a blank page
                    ' leaves it at 3 for the next page.
                    iterador -= 1
                    FreeImage.Unload(FMVacioDetecta)
                    System.Runtime.InteropServices.Marshal.FreeHGlobal(hImg)
                    hImg = IntPtr.Zero
                    memorystream.Dispose()
                    GC.Collect()
                    Exit Sub
                End If
                FreeImage.Unload(FMVacioDetecta)
            End If

            ' AdquirirHandles has no case here, so such pages are not stored by this method.
            Select Case peticion
                Case EnPeticiones.AdquirirBitMap
                    bmp = Image.FromStream(memorystream)
                    bmp.SetResolution(ImgInf.XResolution.Whole, ImgInf.YResolution.Whole)

                    ' indiceBitmap is 0 for a new array and Length otherwise, so the array grows
                    ' by one with each page.
                    If Not oBitmaps Is Nothing Then indiceBitmap = oBitmaps.Length
                    ReDim Preserve oBitmaps(indiceBitmap)
                    oBitmaps(indiceBitmap) = bmp
                Case EnPeticiones.AdquirirArchivo
                    ' The extension of NombreArchivo decides the format; gArchivo holds the
                    ' numbered file name set by CaptureNativeImages.
                    Select Case IO.Path.GetExtension(NombreArchivo).ToLower
                        Case ".tif", ".tiff"
                            ProcesarTiff(ImgInf)

                        Case ".jpeg", ".jpg"
                            fibImage = FreeImage.LoadFromStream(memorystream)
                            ' Compresion is passed through as FreeImage save flags.
                            FreeImage.SaveEx(fibImage, gArchivo, CType(Compresion, FREE_IMAGE_SAVE_FLAGS))
                            FreeImage.Unload(fibImage)


                        Case ".bmp"
                            bmp = Image.FromStream(memorystream)

                            bmp.SetResolution(ImgInf.XResolution.Whole, ImgInf.YResolution.Whole)

                            bmp.Save(gArchivo)
                            bmp.Dispose()
                            bmp = Nothing
                            System.Runtime.InteropServices.Marshal.FreeHGlobal(hImg)
                            hImg = IntPtr.Zero


                        Case Else

                            fibImage = FreeImage.LoadFromStream(memorystream)
                            FreeImage.SaveEx(fibImage, gArchivo)
                            FreeImage.Unload(fibImage)


                    End Select
            End Select
            GC.Collect()
        Else 'Defensivo
            GC.Collect()
        End If
    End Sub
    ''' <summary>
    ''' Decodes the page into a bitmap so the barcode separator gets both it and the raw stream; its
    ''' verdict decides whether the page continues the document, starts a new one, or stops the
    ''' scan.
    ''' </summary>
    Public Sub ProcesarTiffSepCodBarras(ImgInf As TWAIN.TW_IMAGEINFO)

        Dim bmp As Bitmap = Image.FromStream(memorystream)
        bmp.SetResolution(ImgInf.XResolution.Whole, ImgInf.YResolution.Whole)
        Dim ExtraerTextoIni As String = String.Empty
        Dim buscarDatosIniciales As Boolean = False
        Dim sepCodBarra As New SepararPorCodigoBarras(Me)
        sepCodBarra.PaginaStream = memorystream
        sepCodBarra.paginabmp = bmp
        Dim result As EnumResultadoSeparador = sepCodBarra.ProcesarLotePaginas
        bmp.Dispose()
        bmp = Nothing

        Select Case result
            Case EnumResultadoSeparador.CerrarImagen
                ' The current document is closed before ConstruirDocumento runs for this page.
                CerrarImagen()
                If Not sepCodBarra.InciarNuevoDocumento Then
                End If
                sepCodBarra.ConstruirDocumento()

            Case EnumResultadoSeparador.Continuar
                sepCodBarra.ConstruirDocumento()

            ' Any separator error sets ErrorRetornado to 10 and rolls back, ending the session.
            Case EnumResultadoSeparador.ErrorSeparadorPrimeraPagina
                RetornarErrorProcesarTiff()
            Case EnumResultadoSeparador.ErrorSeparadorJuntos
                RetornarErrorProcesarTiff()
            Case Else
                RetornarErrorProcesarTiff()
        End Select

    End Sub
    ''' <summary>
    ''' Same flow as the barcode variant, except that two separator sheets in a row do not stop the
    ''' scan: a waiting window shows the message with the page count and ConstruirDocumento still
    ''' runs.
    ''' </summary>
    Public Sub ProcesarTifSepHojaSeparadora()
        Dim sepHojaSeparadora As New SepararPorHojaSeparadora(Me)
        sepHojaSeparadora.PaginaStream = memorystream
        Select Case sepHojaSeparadora.ProcesarLotePaginas

            Case EnumResultadoSeparador.CerrarImagen
                CerrarImagen()
                sepHojaSeparadora.InciarNuevoDocumento()
                sepHojaSeparadora.ConstruirDocumento()

            Case EnumResultadoSeparador.Continuar
                sepHojaSeparadora.ConstruirDocumento()

            Case EnumResultadoSeparador.ErrorSeparadorPrimeraPagina
                ScanDoc.Log("La primera página no es una hoja Separadora")
                RetornarErrorProcesarTiff()

            Case EnumResultadoSeparador.ErrorSeparadorJuntos
                ComenzarEsperaPlain("HOJA SEPARADORA DUPLICADA: " + itPgCertAdd.ToString)
                ScanDoc.Log("Se han detectado dos Separadores Juntos")
                sepHojaSeparadora.ConstruirDocumento()
            Case Else
                RetornarErrorProcesarTiff()
        End Select
    End Sub
    Public Sub ProcesarTiffPorNumPaginas()
        Dim SepPages As New SepararPorpaginas(Me)
        SepPages.PaginaStream = memorystream
        Select Case SepPages.ProcesarLotePaginas
            Case EnumResultadoSeparador.CerrarImagen
                ' Here ConstruirDocumento runs before the document is closed.
                SepPages.ConstruirDocumento()
                CerrarImagen()
            Case EnumResultadoSeparador.Continuar
                SepPages.ConstruirDocumento()
            Case Else
                RetornarErrorProcesarTiff()
        End Select

    End Sub
    ''' <summary>
    ''' Every page goes into one document; any result other than Continuar stops the scan.
    ''' </summary>
    Public Sub ProcesarTiffSinSeparar()
        Dim SinSeparar As New SepararNadaUnDocumento(Me)
        SinSeparar.PaginaStream = memorystream

        Select Case SinSeparar.ProcesarLotePaginas
            Case EnumResultadoSeparador.Continuar
                SinSeparar.ConstruirDocumento()
            Case Else
                RetornarErrorProcesarTiff()
        End Select
    End Sub

    ''' <summary>
    ''' Error 10 makes CaptureNativeImages roll back instead of ending the transfer normally.
    ''' </summary>
    Public Sub RetornarErrorProcesarTiff()
        ErrorRetornado = 10
        GC.Collect()
        ScanDoc.Log("Error al Procesar imágenes")
        m_blDisableDsSent = True
        Rollback(STATE.S4)
    End Sub
    ''' <summary>
    ''' In batch mode the split rule is chosen in priority order: barcode, separator sheet, page
    ''' count when nSeparacionDocumentos is above 0, otherwise none. Outside batch mode the page
    ''' goes into FMultiPagina at iterador or at the end.
    ''' </summary>
    Public Sub ProcesarTiff(ImgInf As TWAIN.TW_IMAGEINFO)

        If porLote = True Then
            If paginaSeparacionCodigoDeBarras Then
                ProcesarTiffSepCodBarras(ImgInf)
            Else
                If paginaSeparacion Then
                    ProcesarTifSepHojaSeparadora()

                Else
                    If nSeparacionDocumentos > 0 Then
                        ProcesarTiffPorNumPaginas()

                    Else
                        ProcesarTiffSinSeparar()

                    End If
                End If
            End If

        Else
            'Entra si porLote = False
            Dim fibImage = FreeImage.LoadFromStream(memorystream)

            If AnnadeAlFinal Then
                FreeImage.AppendPage(FMultiPagina, fibImage)
            Else
                FreeImage.InsertPage(FMultiPagina, iterador, fibImage)
            End If

            FreeImage.Unload(fibImage)
        End If
    End Sub

    ''' <summary>
    ''' Writes the current document's pages as a new multipage TIFF at the last ImagenesTiff path,
    ''' disposing each page stream after use; omitirTIFF skips it and leaves the streams alone.
    ''' </summary>
    Private Sub CrearTIFF()
        If omitirTIFF Then Return
        FMPaginaCert = FreeImage.OpenMultiBitmap(FreeImageAPI.FREE_IMAGE_FORMAT.FIF_TIFF, ImagenesTiff(ImagenesTiff.Count - 1), True, False, True, FREE_IMAGE_LOAD_FLAGS.DEFAULT)
        Dim page As Integer = 0

        For Each DatosMemoria As System.IO.Stream In ListFimgStream
            If DatosMemoria.CanRead = True Then
                If DatosMemoria Is Nothing Then
                    MessageBox.Show("Error al obtener stream de la página " & page.ToString & vbCr & "Error: " & oPdf.UltimoError, "Error en Twain", MessageBoxButtons.OK, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, MessageBoxOptions.ServiceNotification)
                    Continue For
                End If
                Dim fibImage As New FIBITMAP
                DatosMemoria.Position = 0
                fibImage = FreeImage.LoadFromStream(DatosMemoria)

                If Not fibImage.IsNull Then
                    FreeImage.AppendPage(FMPaginaCert, fibImage)
                    FreeImage.Unload(fibImage)
                End If
                DatosMemoria.Dispose()

            End If
            page = 1
        Next
        ' Compresion 0 gives LZW; any other value gives CCITT Group 4.
        If Compresion = 0 Then
            FreeImage.CloseMultiBitmap(FMPaginaCert, FREE_IMAGE_SAVE_FLAGS.TIFF_LZW)
        Else
            FreeImage.CloseMultiBitmap(FMPaginaCert, FREE_IMAGE_SAVE_FLAGS.TIFF_CCITTFAX4)
        End If

    End Sub

    ''' <summary>
    ''' Waits until the helper process has accepted every page or Transferir flags the end, then has
    ''' it sign the last PDF path and creates the TIFF from the signed PDF through crearTifDesdePDF.
    ''' Channel errors are logged, and the waiting window is closed either way.
    ''' </summary>
    Public Sub CertificarDocumentoGrandes()
        ComenzarEsperaPlain("Certificando documento...")

        'Debido al uso de recursos. Espera a que se genere la última imagen
        'y sigue certificando.
        Try

            ' Polls without sleeping; imagenesEnviadas is raised by EnviarImagenEjecutable64 and
            ' digitalizacionTerminada by Transferir.
            While imagenesEnviadas < itPgCertAdd
                If digitalizacionTerminada = True Then Exit While
            End While
            canal.FirmarDocumento(Nothing, PDFCertificados.Last, Certificado, OpcionesFV)
            If omitirTIFF = False Then
                osignpdf.crearTifDesdePDF(PDFCertificados(PDFCertificados.Count - 1), ImagenesTiff(ImagenesTiff.Count - 1), "", 1)
            End If

            canal.LimpiarLista()
        Catch ex As Exception
            ScanDoc.Log("Error Canal: " + ex.Message)
        End Try
        terminarEsperaPlain()
    End Sub

    ''' <summary>
    ''' Converts each page stream to PDF and joins the results: two or more pages are combined, one
    ''' page is returned as is, and none yields Nothing. A page that still fails after the retries
    ''' is logged, sets ErrorRetornado to 9 and records the document path.
    ''' </summary>
    Public Function CovertirListStreamToPdfByte() As Byte()
        Dim listPdfBytes As New List(Of Byte())
        Dim Combinado As Byte() = Nothing
        Dim page As Integer = 0
        If oPdf.estadoValidacion = False Then
            oPdf.ValidarLicencia(ScanDoc.LicVersionId, ScanDoc.LicMayorVersion, ScanDoc.LicModeId, ScanDoc.LicProgramName)
        End If
        For Each DatosMemoria As System.IO.Stream In ListFimgStream
            DatosMemoria.Position = 0
            Dim bytesPdf As Byte() = oPdf.ConvertirStreamAPDF(DatosMemoria, False)

            ' Up to five retries after waits of 50, 100, 150, 200 and 250 ms, 750 ms in total.
            For i As Integer = 50 To 250 Step 50
                If IsNothing(bytesPdf) = False Then Exit For
                Threading.Thread.Sleep(i)
                bytesPdf = oPdf.ConvertirStreamAPDF(DatosMemoria, False)
            Next
            If Not IsNothing(bytesPdf) Then
                listPdfBytes.Add(bytesPdf)

            Else
                ScanDoc.Log(itPgCertAdd.ToString & ". No se ha convertido el PDF " & PDFCertificados.Last & "." & oPdf.UltimoError)
                ErrorRetornado = 9
                FacturasNoDigitalizadas.Add(PDFCertificados.Last)
            End If

            page += 1

        Next
        If listPdfBytes.Count > 1 Then
            Combinado = osignpdf.CombinarPdfs(listPdfBytes, 0, -1, "")
        End If
        If listPdfBytes.Count = 1 Then
            Combinado = listPdfBytes(0)
        End If

        listPdfBytes = Nothing

        Return Combinado

    End Function
    ''' <summary>
    ''' Builds the document PDF from the page streams and signs it locally, passing the last
    ''' PDFCertificados path and ENI metadata when enabled. If signing fails or no PDF could be
    ''' built, the helper process signs instead when the channel is open. The TIFF is written
    ''' afterwards from the same streams.
    ''' </summary>
    Public Sub CertificarDocumento()

        If ListFimgStream.Count > maxPagsArchivo Then ComenzarEsperaPlain("Certificando documento...")

        Dim Combinado = CovertirListStreamToPdfByte()

        Try
            If Not IsNothing(Combinado) Then
                ' Location and reason for the signature come from the PDF metadata object.
                osignpdf.ps_location = oPdf.oMetaDatos.ObtenerMetadato("Localizacion")
                osignpdf.ps_reason = oPdf.oMetaDatos.ObtenerMetadato("RazonFirma")

                Dim result As Boolean
                If OpcionesENI.ENI Then
                    Dim lista As New List(Of SignPdf.MetadatosENI)
                    Dim meta As New SignPdf.MetadatosENI
                    meta.Campo = "Organo"
                    meta.Valor = OpcionesENI.Organo
                    lista.Add(meta)
                    meta.Campo = "Tipo Documental"
                    meta.Valor = OpcionesENI.TipoDocumental
                    lista.Add(meta)
                    osignpdf.ENI_Metadata = lista
                End If

                result = osignpdf.SignPDF(Combinado, OpcionesFV.pdf_pass, True, Certificado, OpcionesFV.sha, PDFCertificados.Last, ".pdf", OpcionesFV.textoPersonalizado, OpcionesFV.txt_textoPersonalizado, OpcionesFV.convertirPDFA, OpcionesFV.sincROA, OpcionesFV.encriptar, OpcionesFV.encriptarAdministador, OpcionesFV.encriptarUsuario, OpcionesFV.firmavisible, OpcionesFV.agnadirmetadatos, OpcionesENI.ENI, OpcionesFV.pagFirmaVisible, OpcionesFV.selladoTiempo, OpcionesFV.url_selladoTiempo, OpcionesFV.user_selladoTiempo, OpcionesFV.password_selladoTiempo, OpcionesFV.IncluirInfoVisibleTodasPags, OpcionesFV.posicionFirmaVisible, OpcionesFV.coordVFV, OpcionesFV.coordHFV, OpcionesFV.anchoFV, OpcionesFV.altoFV, False, 0, OpcionesFV.rutaImagenFV, OpcionesFV.crearTIF, False, False, 0, Nothing)
                Combinado = Nothing
                If result = True Then
                    ScanDoc.Log("firmado")
                Else
                    ScanDoc.Log("NO firmado")
                    If canalAbierto Then canal.FirmarDocumento(Nothing, PDFCertificados.Last, Certificado, OpcionesFV)
                End If
            Else
                If canalAbierto Then canal.FirmarDocumento(Nothing, PDFCertificados.Last, Certificado, OpcionesFV)
            End If
            CrearTIFF()

        Catch ex As Exception
            ScanDoc.Log("No se ha podido firmar el documento. " & ex.Message)
        End Try

        Combinado = Nothing

        terminarEsperaPlain()

    End Sub
    ''' <summary>
    ''' Documents that ArchivosGrandes accepts are signed through the helper process; all others are
    ''' signed locally.
    ''' </summary>
    Public Sub CerrarImagenCertificar()
        ScanDoc.Log("va a certificar una factura")
        If ArchivosGrandes() = True Then
            CertificarDocumentoGrandes()
        Else
            CertificarDocumento()
        End If

    End Sub
    ''' <summary>
    ''' With page streams and CrearPDFMetadatoSecure set, writes a secured PDF and the TIFF;
    ''' otherwise it only closes the document's TIFF, saving with TIFF_JPEG flags.
    ''' </summary>
    Public Sub CerrarImagenSinCertificar()
        If ListFimgStream.Count > 0 AndAlso CrearPDFMetadatoSecure Then
            If ListFimgStream.Count > maxPagsArchivo Then
                ComenzarEsperaPlain("Generando documento...")
            End If
            crearPDFConMetadatoSeguro()
            CrearTIFF()
        Else
            If itPgCertAdd > maxPagsArchivo Then
                ComenzarEsperaPlain("Generando documento...")
            End If
            If Not FMPaginaCert.IsNull Then FreeImage.CloseMultiBitmap(FMPaginaCert, FREE_IMAGE_SAVE_FLAGS.TIFF_JPEG)

        End If
        terminarEsperaPlain()
    End Sub

    ''' <summary>
    ''' Closes the current document and then resets the per-document state; the reset must come
    ''' after, since both close paths read ListFimgStream and itPgCertAdd.
    ''' </summary>
    Private Sub CerrarImagen()

        If Certificar Then
            CerrarImagenCertificar()
        Else
            CerrarImagenSinCertificar()
        End If
        'Reiniciar los valores de certificar
        ListFimgStream = New List(Of IO.Stream)
        Try
            If canalAbierto Then
                canal.LimpiarLista()
            End If
        Catch ex As Exception
            ScanDoc.Log("NO FUNCIONA EL CANAL")
        End Try
        imagenesEnviadas = 0
        itPgCertAdd = 0
        FMPaginaCert = Nothing
    End Sub

    ''' <summary>
    ''' Closes any earlier waiting window, then shows a new one on its own STA background thread and
    ''' blocks until it has been shown or has failed.
    ''' </summary>
    Public Function ComenzarEsperaPlain(Optional labeltext As String = "Cargando contenido...") As Boolean
        ' EsperaPlain is created with the form, so this close runs on every call.
        If EsperaPlain IsNot Nothing Then terminarEsperaPlain()
        EsperaPlainLabelText = labeltext
        Dim hilo As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf AbrirEsperaPlain))

        hilo.IsBackground = True
        hilo.SetApartmentState(System.Threading.ApartmentState.STA)
        EsperaPlainMostrada.Reset()
        hilo.Start()
        EsperaPlainMostrada.WaitOne()
        Return True

    End Function
    ''' <summary>
    ''' Runs on the waiting window's thread, where ShowDialog blocks until the window is closed. On
    ''' an exception the event is still set, so ComenzarEsperaPlain does not wait forever.
    ''' </summary>
    Public Sub AbrirEsperaPlain()
        Try
            EsperaPlain = New Form1
            EsperaPlain.TopMost = False
            EsperaPlain.changeLabel(EsperaPlainLabelText)
            AddHandler EsperaPlain.Shown, Sub(sender As Object, e As System.EventArgs) EsperaPlainMostrada.Set()
            EsperaPlain.ShowDialog()

        Catch ex As Exception
            EsperaPlainMostrada.Set()
            Try
                terminarEsperaPlain()
            Catch ex2 As Exception
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Asks the waiting window to close through its cerrar method and resets the label text for the
    ''' next use.
    ''' </summary>
    Public Sub terminarEsperaPlain()

        If Not EsperaPlain Is Nothing Then
            EsperaPlain.cerrar()
            EsperaPlainLabelText = "Cargando..."

        End If
    End Sub

    ''' <summary>
    ''' Ends a running instance of the helper process, starts a fresh one from a configured or
    ''' default path, and creates a named-pipe channel to it. CreateChannel does not connect, so a
    ''' missing server shows up only on the first call through canal.
    ''' </summary>
    Public Function wcfAbrirEjecutableFirma() As Boolean
        Try
            ' Only the first running instance found is ended.
            Dim Numprocess = Process.GetProcessesByName("DigiSignDocs").Count
            If Numprocess > 0 Then
                Dim runningProcesses = Process.GetProcessesByName("DigiSignDocs")
                runningProcesses(0).Kill()

            End If

            Dim Wow64Value As IntPtr = IntPtr.Zero
            ' WOW64 redirection is reverted before the process starts and disabled again
            ' afterwards.
            Wow64RevertWow64FsRedirection(Wow64Value)
            Dim pathToExe As String = "D:\Proyectos\WCFSignDoc\WCF_Interprocess_Server\bin\Debug\DigiSignDocs.exe"
            ' If the configpath file exists under the user's application data, its last line
            ' becomes the executable path; otherwise a fixed path under the common application
            ' data folder is used.
            If File.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\QuabeTra", "configpath")) Then
                Dim sr As New StreamReader(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\QuabeTra", "configpath"))
                While sr.Peek() >= 0
                    pathToExe = sr.ReadLine()
                End While
                sr.Close()
            Else
                pathToExe = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvivex", "DigiFactIn 4", "DigiSignDocs", "DigiSignDocs.exe")
            End If
            Dim processStartInfo As New ProcessStartInfo With {
            .FileName = pathToExe,
            .UseShellExecute = True,
            .WindowStyle = ProcessWindowStyle.Normal
            }
            Dim testProcess As New Process()
            'Not used, but useful if you need a handle to the new process
            Dim processHandle As Process = Process.Start(processStartInfo)
            Wow64DisableWow64FsRedirection(Wow64Value)
            Dim address As String = "net.pipe://localhost/lorvivex/digisigndocs"
            ' The pipe uses no transport security, and the helper must listen on this same
            ' address.
            Dim binding As New System.ServiceModel.NetNamedPipeBinding(System.ServiceModel.NetNamedPipeSecurityMode.None)
            Dim wcfcanel As New System.ServiceModel.EndpointAddress(address)
            canal = System.ServiceModel.ChannelFactory(Of WCF_Interprocess_Common.ITestServer).CreateChannel(binding, wcfcanel)
            Return (True)

        Catch ex As Exception

            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Asks the helper process to quit; canalAbierto is cleared only when that call does not throw.
    ''' </summary>
    Public Function wcfCerrarEjecutableFirma() As Boolean
        Try

            If canal IsNot Nothing Then canal.Quit()
            canalAbierto = False

            Return True

        Catch ex As Exception
            ScanDoc.Log("Error Cerrar Canal: " + ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Converts one page stream to PDF on a task and waits for it, then sends the bytes under page
    ''' index itPgCertAdd - 1 and counts the page as sent. Failures are logged and the page is not
    ''' counted.
    ''' </summary>
    Friend Sub EnviarImagenEjecutable64(imageStream As MemoryStream)

        Try
            Dim t As Task = Task.Factory.StartNew(Sub()
                                                      Try
                                                          imageStream.Position = 0
                                                          Dim bytetiff As Byte() = oPdf.ConvertirStreamAPDF(imageStream, False)
                                                          If IsNothing(bytetiff) Then
                                                              ScanDoc.Log("Error al convertir imagen a pdf")
                                                          Else
                                                              canal.GuardarImagenEnLista(bytetiff, itPgCertAdd - 1)
                                                              imagenesEnviadas += 1
                                                          End If
                                                          bytetiff = Nothing
                                                      Catch ex As Exception
                                                          ScanDoc.Log("Se ha producido un error en el canal.")
                                                      End Try
                                                  End Sub)
            t.Wait()
        Catch ex As Exception
            ScanDoc.Log("Error en enviar archivoejecutable 64 " & ex.ToString)
        End Try


    End Sub
    ''' <summary>
    ''' Saves and unloads the image on a background task without waiting, so the caller must not use
    ''' Fimg after the call.
    ''' </summary>
    Private Sub crearTifdesdeImagenEscaner(Fimg As FIBITMAP, rutaarchivoGrande As String)
        Task.Factory.StartNew(Sub()
                                  Try
                                      Dim b As Boolean = FreeImage.Save(FREE_IMAGE_FORMAT.FIF_TIFF, Fimg, rutaarchivoGrande, Compression_type)
                                      FreeImage.Unload(Fimg)
                                  Catch ex As Exception
                                  End Try
                              End Sub)


    End Sub


    ''' <summary>
    ''' True only for documents of at least maxPagsArchivo pages, more than 20 bits per pixel, and
    ''' an open helper channel: 20 pages at 24 bits give True, while 19 pages or 8-bit pages give
    ''' False.
    ''' </summary>
    Friend Function ArchivosGrandes() As Boolean
        If itPgCertAdd >= maxPagsArchivo AndAlso bitsPerPixel > 20 AndAlso canalAbierto Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Converts the selected pages to secured PDFs, combines them and writes the result beside the
    ''' document's TIFF with a .pdf extension.
    ''' </summary>
    Private Function crearPDFConMetadatoSeguro() As Boolean
        If CrearPDFMetadatoSecure Then
            Dim page As Integer = 0
            Dim listPdfBytes As New List(Of Byte())
            Dim Combinado As Byte() = Nothing
            Dim bytesReferencia As Byte() = New Byte(31) {} ' clave de referencia (32 bytes)
            Dim ValueEncrypt As Byte() = New Byte(15) {} ' vector de cifrado (16 bytes)
            For Each DatosMemoria As System.IO.Stream In ListFimgStream
                ' With nSeparacionDocumentos at -1, or with barcode separation, every page is
                ' used; otherwise only the last nSeparacionDocumentos pages, so 10 streams with 3
                ' give pages 7, 8 and 9.
                If (page >= ListFimgStream.Count - nSeparacionDocumentos AndAlso nSeparacionDocumentos <> -1) Or nSeparacionDocumentos = -1 Or paginaSeparacionCodigoDeBarras Then
                    DatosMemoria.Position = 0
                    Dim bytesPdf As Byte()
                    Dim ocSecure As New PrileZo.SecureDoc
                    bytesPdf = ocSecure.SecurePDF(oPdf.ConvertirStreamAPDF(DatosMemoria, True), "")

                    ' Up to four retries after 50 to 200 ms; the retries convert with False where
                    ' the first attempt passed True.
                    For i As Integer = 50 To 200 Step 50
                        If IsNothing(bytesPdf) = False Then Exit For
                        Threading.Thread.Sleep(i)
                        bytesPdf = ocSecure.SecurePDF(oPdf.ConvertirStreamAPDF(DatosMemoria, False), "")
                    Next

                    If Not IsNothing(bytesPdf) Then
                        listPdfBytes.Add(bytesPdf)

                    Else
                        ScanDoc.Log(itPgCertAdd.ToString & ". No se ha convertido el PDF ")
                    End If

                End If
                page += 1

            Next
            If listPdfBytes.Count > 1 Then
                Dim firmaMeta As New GalreTec.SignPdf
                firmaMeta.ValidarLicencia(ScanDoc.LicVersionId, ScanDoc.LicMayorVersion, ScanDoc.LicModeId, ScanDoc.LicProgramName)
                oPdf.oMetaDatos.AnnadirMetaDato("Referencia Homologacion", "0520A319F218D85C")
                Combinado = firmaMeta.CombinarPdfs(listPdfBytes, 0, -1, DigifactinCrypt.M_Encriptar.Encriptar("Digitalizar.ST.lorvivex.es", bytesReferencia, ValueEncrypt))
            End If
            ' When nothing was combined, the first page's PDF is written as is.
            If IsNothing(Combinado) Then Combinado = listPdfBytes(0)

            IO.File.WriteAllBytes(System.IO.Path.ChangeExtension(ImagenesTiff(ImagenesTiff.Length - 1), "pdf"), Combinado)
            Combinado = Nothing
        End If

        Return True
    End Function

    ''' <summary>
    ''' Removes the message filter added in Load.
    ''' </summary>
    Private Sub ProxyWnd_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        SetMessageFilter(False)
    End Sub

#Region "Fiminales Nuevas"

    ''' <summary>
    ''' Opens FMultiPagina and decides where pages go. A new file is created when NombreArchivo does
    ''' not exist or AnnadirAtiff is Integer.MaxValue. For an existing 5-page file, -1 appends, -2
    ''' gives iterador 3, -7 appends, 2 gives iterador 2 and 9 appends.
    ''' </summary>
    Public Sub IniciarTiFF()

        Dim booleanNew As Boolean
        If File.Exists(NombreArchivo) Then
            If AnnadirAtiff < Integer.MaxValue Then
                booleanNew = False
            Else
                booleanNew = True
            End If
        Else
            booleanNew = True
        End If

        ' Opened writable with caching in memory; pages then go in through AppendPage or
        ' InsertPage.
        FMultiPagina = FreeImage.OpenMultiBitmap(FREE_IMAGE_FORMAT.FIF_TIFF, NombreArchivo, booleanNew, False, True, FREE_IMAGE_LOAD_FLAGS.DEFAULT)
        If booleanNew = False Then
            If AnnadirAtiff + 1 = 0 Then
                AnnadeAlFinal = True
            Else
                Dim numPagesAll As Integer = FreeImage.GetPageCount(FMultiPagina)
                If AnnadirAtiff < 0 Then
                    If numPagesAll + AnnadirAtiff < 0 Then
                        AnnadeAlFinal = True
                    Else
                        iterador = numPagesAll + AnnadirAtiff

                    End If
                Else
                    If AnnadirAtiff > numPagesAll Then
                        AnnadeAlFinal = True
                    Else
                        iterador = AnnadirAtiff
                    End If
                End If
            End If
        Else
            AnnadeAlFinal = True
        End If
    End Sub


    ''' <summary>
    ''' Obtiene la imagen escaneada en formato nativo de Twain (DIB) y la procesa en memoria.
    ''' </summary>
    Private Sub CaptureNativeImages()
        Dim twrc As STS
        Dim twpxfr As TWAIN.TW_PENDINGXFERS

        Dim twimageinfo As TWAIN.TW_IMAGEINFO
        Dim tmp As String = ""
        Dim sSetupMemXferInfo As String = ""
        Dim intptrMemory As IntPtr = IntPtr.Zero
        Dim intptrMemoryLocked As IntPtr = IntPtr.Zero
        ' Only S6 has an image ready; at S5 the transfers are over and the session is rolled back
        ' to S4.
        Select Case m_twain.GetState
            Case STATE.S5 'Reset the image transfer flags and the image count
                m_blDisableDsSent = True
                Rollback(STATE.S4)
                twpxfr = Nothing
                twimageinfo = Nothing

            Case STATE.S6 'Here we'll try to get image info and / or image data   
                tmp = "0"
                sSetupMemXferInfo = ""
                Dim handleImagen As IntPtr = IntPtr.Zero

                ' Asks for one image as a native handle; XFERDONE is the only status that carries
                ' an image.
                twrc = m_twain.DatImagenativexferHandle(TWAIN.DG.IMAGE, TWAIN.MSG.GET, handleImagen)
                tmp = handleImagen.ToString()
                If Not String.IsNullOrEmpty(tmp) Then
                    Dim resultHandle As ULong
                    ' The handle is turned into an IntPtr through its decimal text.
                    If ULong.TryParse(tmp, resultHandle) Then
                        intptrMemory = New IntPtr(CLng(resultHandle))
                    End If

                End If
                'Seguir con el scan -------------------------
                If twrc <> STS.XFERDONE Then 'No hay mas datos disponibles.
                    ' Any other status means there is no more data, so the session ends.
                    m_blDisableDsSent = True
                    Rollback(STATE.S4)
                Else 'Transferencia realizada
                    If intptrMemory = IntPtr.Zero Then  'Defensivo no debería dar null
                        m_blDisableDsSent = True
                        Rollback(STATE.S4)
                    Else
                        If twrc = STS.XFERDONE Then 'Sólo cuando se de la Transferencia hay imagen, info y píxeles para gestionar
                            m_iImageCount += 1
                            intptrMemoryLocked = m_twain.DsmMemLock(intptrMemory)

                            'Lock memory 
                            If intptrMemoryLocked = IntPtr.Zero Then   'Defensivo no debería dar null
                                m_blDisableDsSent = True
                                Rollback(STATE.S4)
                            Else
                                twrc = m_twain.DatImageinfo(TWAIN.DG.IMAGE, TWAIN.MSG.GET, twimageinfo)
                                bitsPerPixel = twimageinfo.BitsPerPixel

                                ' Checks made once per session, on the first image saved under a
                                ' TIF name: certification needs at least 200 dpi on both axes, or
                                ' error 6 ends the scan, and outside batch mode the TIFF is
                                ' opened.
                                If iterador = 0 _
                                AndAlso Not NombreArchivo Is Nothing _
                                AndAlso Path.GetExtension(NombreArchivo).ToLower.Contains("tif") _
                             Then
                                    If Certificar = True _
                                   Then
                                        If twimageinfo.XResolution.Whole < 200 _
                                           OrElse twimageinfo.YResolution.Whole < 200 _
                                           Then
                                            m_blDisableDsSent = True
                                            ErrorRetornado = 6
                                            Rollback(STATE.S4)
                                            Exit Select
                                        End If
                                    End If
                                    If porLote = False Then
                                        IniciarTiFF()
                                    End If

                                End If

                                If iterador > 0 Then
                                    ' Pages after the first get a four-digit number before the
                                    ' extension: doc.jpg with iterador 3 gives doc0003.jpg in the
                                    ' same folder.
                                    gArchivo = Path.Combine(Path.GetDirectoryName(NombreArchivo), Path.GetFileNameWithoutExtension(NombreArchivo) & Format(iterador, "0000") & Path.GetExtension(NombreArchivo))
                                Else
                                    gArchivo = NombreArchivo
                                End If

                                'Here we'll try to get file info
                                m_iImageCount += 1
                                Procesar(intptrMemoryLocked, twimageinfo, twpxfr.Count)

                                ' A failed page ends the session without sending ENDXFER.
                                If ErrorRetornado = 10 Then
                                    ErrorRetornado = 10
                                    m_blDisableDsSent = True
                                    Rollback(STATE.S4)
                                Else
                                    If Not String.IsNullOrEmpty(NombreArchivo) Then
                                        ' iterador advances only when there is a file name, so
                                        ' bitmap acquisition keeps it at 0.
                                        iterador += 1
                                    End If

                                    tmp = "0,0"
                                    sSetupMemXferInfo = ""
                                    ' ENDXFER fills twpxfr.Count with the transfers still pending;
                                    ' at 0 Transferir finishes the last document before the
                                    ' rollback, otherwise the next callback pass fetches the next
                                    ' image.
                                    m_twain.DatPendingxfers(TWAIN.DG.CONTROL, TWAIN.MSG.ENDXFER, twpxfr)
                                    If twpxfr.Count = 0 Then
                                        m_blDisableDsSent = True
                                        Transferir()
                                        Rollback(STATE.S4)
                                    End If

                                End If


                            End If
                        Else
                        End If
                    End If
                End If

            ' Other states need no action here.
            Case Else
                tmp = ""
                sSetupMemXferInfo = ""


        End Select

    End Sub

#End Region

End Class
