''' <summary>
''' Prepares one PDF dropped in a hot folder and hands it off for certification in the background.
''' ProcesarArchivoHotFolder checks the token and fills a DocumentoPDF from the path, the file name
''' and the hot-folder configuration. It then reads the bytes, runs the PDF and image validations,
''' and passes the document to UsepriviTix.UseUserfact.ProcesarArchivoHilo. Any step that throws
''' stops the chain. The error is logged next to the file and, when the settings ask for it, shown
''' as a not-processed notification.
''' </summary>
Public Class CertificarPdf


    Dim _PDFDoc As DocumentoPDF

    Public Sub Main()

    End Sub

    ''' <summary>
    ''' Returns as soon as the worker thread has started, so failures during certification are
    ''' reported by ntnUsepriviTix and never reach the Catch here.
    ''' </summary>
    Public Sub ProcesarArchivoHotFolder(Token As String, RutaFile As String, ConfHotFolder As Lorvivex.DigiFactIn.HotFolder.Config.HotFolderConfig)
        _PDFDoc = New DocumentoPDF
        Dim hayError As Boolean = False
        Dim mesError As String = String.Empty
        Try
            'Validar el token
            Dim ValToken As New ValidarTokenSeguro()
            ValToken.ValidarToken(Token)

            'Creamos el objeto DocumentoPDF
            _PDFDoc.RutaFile = RutaFile
            _PDFDoc.NomHotFolder = ConfHotFolder.NombreHotFolder
            _PDFDoc.DatosNomArchivo = New CanalHotFolderParametrosNombreArchivo
            _PDFDoc.DatosNomArchivo.ObtenerParametros(_PDFDoc.RutaFile)

            _PDFDoc.DatosFile = New DatosArchivo
            ' Raised before ObtenerDatosArchivoPDF is called, so the larger value is already in
            ' place when the file data are read.
            If (UsepriviTix.UseUserfact.CUSerF.OpcionesSubirWebApi.FirmarWebApi = True Or UsepriviTix.UseUserfact.CUSerF.OpcionesSubirWebApi.SubirWebApiFirmado = True) Then
                _PDFDoc.DatosFile.TimeOutCreacion = _PDFDoc.DatosFile.TimeOutCreacion + 2
            End If
            _PDFDoc.DatosFile.ObtenerDatosArchivoPDF(_PDFDoc.RutaFile)

            'Obtenemos los bytes del pdf
            _PDFDoc.PDFByte = UseLibrerias.UsePdfSing.GetPDFBytes(_PDFDoc.RutaFile)
            Dim ValPdf As New ValidarDocumentoPDFConfigHotFolder(_PDFDoc, ConfHotFolder.DispositivoDefecto)
            ValPdf.ValidarDocPdf()

            _PDFDoc.PassWord = ConfHotFolder.DispositivoDefecto.PassWordEncriptacion

            'Se realizan las validaciones propias del canal de HotFolder
            Dim ValImagen As New ValidarImagenesPDF(_PDFDoc)
            ValImagen.ValidarCalidadImagen()


            ' ProcesarArchivoDigiFactIn reads DatosImagen.DPI, so DatosImagen must be set on the
            ' document by this point.
            UsepriviTix.UseUserfact.ProcesarArchivoHilo(_PDFDoc)
        Catch ex As Exception
            hayError = True
            mesError = "Error: " & ex.Message
            ' If ValidarToken throws, RutaFile is still Nothing, which VB compares equal to ""
            ' inside AñadirLog, so both lines go to the timestamped general log instead of the
            ' per-document one.
            AñadirLog("Error ProcesarArchivoHotFolder: " & ex.Message + vbCrLf, _PDFDoc.RutaFile)
            AñadirLog("Error ProcesarArchivoHotFolder: " & ex.ToString, _PDFDoc.RutaFile)
        Finally
            Try
                If hayError Then
                    If My.Settings.NotificacionesNoProcesados Or My.Settings.NoProcesados Then
                        Dim MesSal As New GestionMensajesProcesamiento(_PDFDoc, mesError, False)
                        FormCert.UseFormCer.MostrarDocNoProcesados(MesSal)
                    End If
                End If
            Catch exE As Exception
                AñadirLog("Error en mostrar icono. Desactive Notificaciones en la Configuración del HotFolder. Error: " & exE.Message, _PDFDoc.RutaFile)
            End Try
        End Try

    End Sub

End Class
