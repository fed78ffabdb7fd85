' Certifies one prepared DocumentoPDF through the CUserFact component and reports each result as a
' FormCert notification. It can also upload the certified PDFs with retries, and it removes the
' source folder when everything succeeded. ProcesarArchivoHilo starts a thread that calls
' ProcesarArchivoDigiFactIn. That method uses EnvioWebapiHotFolder and SubirUnDocumentoPDf for
' uploads and EliminarCarpetaPdfProcesado at the end. The component instance is shared by every
' call on this wrapper, and the notification choices come from My.Settings.
Imports PriviTix
Imports Lorvivex.DigiFactIn.HotFolder.Config

''' <summary>
''' Wraps the certification component. One shared instance is reached through
''' UsepriviTix.UseUserfact.
''' </summary>
Public Class ntnUsepriviTix
    Private _cUSerF As DLLCOM.CUserFact
    ''' <summary>
    ''' Every method of this wrapper goes through this one shared component instance.
    ''' </summary>
    Public ReadOnly Property CUSerF As DLLCOM.CUserFact
        Get
            If _cUSerF Is Nothing Then
                _cUSerF = New DLLCOM.CUserFact(ProgId_Name)
            End If
            Return _cUSerF
        End Get
    End Property
    Const ProgId_Name As String = "DigiFactIn.Digitalizar"
    ''' <summary>
    ''' A creation failure is only logged. The property retries on its next access, and the methods
    ''' below read it before using _cUSerF directly.
    ''' </summary>
    Sub New()
        Try
            If _cUSerF Is Nothing Then
                _cUSerF = New DLLCOM.CUserFact(ProgId_Name)
            End If
        Catch ex As Exception
            LogearApp.AñadirLog(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Procesa las opciones de configuracion del hotfolder y mostrar las opciones correspondientes.
    ''' </summary>
    ''' <returns>Indica si el documento se ha procesado correctamente</returns>
    Public Function ProcesarArchivoDigiFactIn(PdfDoc As DocumentoPDF) As Boolean
        ' Starts True and is cleared by an empty result, by any failure entry or by a failed
        ' upload; only a True result deletes the source folder.
        Dim ResulProceso = True

        Dim Mensresult As New List(Of String)
        ' The seventh argument joins the hot-folder and file names: hot folder "Entrada" with
        ' "C:\in\fact.pdf" gives "Entrada_fact".
        Mensresult = CUSerF.ProcesarArchivoHotFolder(PdfDoc.PDFByte,
                                                      "<CLAVE_CANAL_SEGURO>",
                                                      PdfDoc.DatosNomArchivo.TipoDocumento,
                                                      PdfDoc.DatosNomArchivo.Separador,
                                                      PdfDoc.PassWord,
                                                      PdfDoc.DatosImagen.DPI,
                                                      $"{PdfDoc.NomHotFolder}_{System.IO.Path.GetFileNameWithoutExtension(PdfDoc.RutaFile)}",
                                                      "",
                                                      PdfDoc.DatosNomArchivo.EniOrgano,
                                                      PdfDoc.DatosNomArchivo.EniTipoDocumental,
                                                      PdfDoc.DatosNomArchivo.AddColetillaPdfCertificado)
        ' An empty list means the component failed as a whole. Its UltimaExcepcion text is logged
        ' and shown, and the source file is kept.
        If Mensresult.Count = 0 Then
            ResulProceso = False
            LogearApp.AñadirLog(_cUSerF.UltimaExcepcion, PdfDoc.RutaFile)
            If My.Settings.NotificacionesNoProcesados Or My.Settings.NoProcesados Then
                Dim MesSal As New GestionMensajesProcesamiento(PdfDoc, "Error al certificar: " & _cUSerF.UltimaExcepcion, False)
                FormCert.UseFormCer.MostrarDocNoProcesados(MesSal)
            End If
        Else
            Dim Listasubir = New List(Of String)
            For Each MensajeSalProces As String In Mensresult
                ' Each entry is either a certified PDF path or, when it contains ";", a
                ' "path;error" failure that GestionMensajesProcesamiento splits for display.
                If MensajeSalProces.Contains(";") Then
                    ResulProceso = False

                    LogearApp.AñadirLog(MensajeSalProces, PdfDoc.RutaFile)
                    If My.Settings.NotificacionesNoProcesados Or My.Settings.NoProcesados Then
                        Dim MesSal As New GestionMensajesProcesamiento(PdfDoc, MensajeSalProces, True)
                        FormCert.UseFormCer.MostrarDocNoProcesados(MesSal)
                    End If
                Else
                    If My.Settings.NotificacionesProcesados Or My.Settings.Procesados Then
                        Dim MesSal As New GestionMensajesProcesamiento(PdfDoc, "Procesado correctamente: ", True, MensajeSalProces)
                        FormCert.UseFormCer.MostrarDocProcesados(MesSal)
                    End If
                    ' Only entries without ";" are queued for upload, whether or not the processed
                    ' notification is enabled.
                    Listasubir.Add(MensajeSalProces)
                End If
            Next

            'Subimos los PDF si hay configuración.
            If (UsepriviTix.UseUserfact.CUSerF.OpcionesSubirWebApi.FirmarWebApi = True Or UsepriviTix.UseUserfact.CUSerF.OpcionesSubirWebApi.SubirWebApiFirmado = True) Then
                If Listasubir.Count > 0 Then
                    ' A failed upload also makes the result False, so it keeps the source
                    ' folder in place.
                    ResulProceso = EnvioWebapiHotFolder(Listasubir, PdfDoc) And ResulProceso

                End If
            End If
            'Eliminamos la carpeta de los archivos certificados
            If ResulProceso Then EliminarCarpetaPdfProcesado(PdfDoc)
        End If
        Return ResulProceso
    End Function

    ''' <summary>
    ''' Errors in starting the thread and in processing on the thread are caught here. The return
    ''' value of ProcesarArchivoDigiFactIn is discarded.
    ''' </summary>
    Public Sub ProcesarArchivoHilo(pdfdoc As DocumentoPDF)
        Try
            ' The lambda captures the document and runs the processing on the new thread.
            Dim hilo As New System.Threading.Thread(Sub()
                                                        Try
                                                            ProcesarArchivoDigiFactIn(pdfdoc)
                                                        Catch exHilo As Exception
                                                            AvisarErrorProceso(pdfdoc, exHilo)
                                                        End Try
                                                    End Sub)
            ' The call returns right after Start. The thread is a foreground thread by default, so
            ' the process does not exit while it is still certifying.
            hilo.Start() 'Iniciar el hilo con el documento
        Catch ex As Exception
            AñadirLog("Error ProcesarArchivoHilo: " & ex.Message, pdfdoc.RutaFile)
            AvisarErrorProceso(pdfdoc, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Logs the whole error and, when documents not processed are notified, shows it.
    ''' </summary>
    Private Sub AvisarErrorProceso(pdfdoc As DocumentoPDF, ex As Exception)
        AñadirLog("Error ProcesarArchivoHilo: " & ex.ToString, pdfdoc.RutaFile)
        If My.Settings.NotificacionesNoProcesados Or My.Settings.NoProcesados Then
            Dim MesSal As New GestionMensajesProcesamiento(pdfdoc, "Error al procesar " & ex.Message, False)
            FormCert.UseFormCer.MostrarDocNoProcesados(MesSal)
        End If
    End Sub

    ''' <summary>
    ''' Directory.Delete without recursion throws if a subfolder remains. That error, like any other
    ''' here, is only logged and does not change what ProcesarArchivoDigiFactIn returns.
    ''' </summary>
    Private Sub EliminarCarpetaPdfProcesado(PdfDoc As DocumentoPDF)
        Try
            '** Elimina el archivo origen
            If IO.File.Exists(PdfDoc.RutaFile) Then
                IO.File.Delete(PdfDoc.RutaFile)
            End If

            Dim CarpetaUser As String = IO.Path.GetDirectoryName(PdfDoc.RutaFile)

            If IO.Directory.Exists(CarpetaUser) Then
                For Each archivo As String In IO.Directory.GetFiles(CarpetaUser)
                    IO.File.Delete(archivo)
                Next

                IO.Directory.Delete(CarpetaUser)
            End If
        Catch ex As Exception
            AñadirLog("Error en EliminarCarpetaPdfProcesado: " & ex.Message, PdfDoc.RutaFile)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when every listed file uploads. Each file is tried on its own and gets its
    ''' own uploaded or not-uploaded notification.
    ''' </summary>
    Private Function EnvioWebapiHotFolder(listaArchivos As List(Of String), pdfdoc As DocumentoPDF, Optional carpetaServidor As String = "", Optional ArchivoServidor As String = "") As Boolean
        Dim ResultSalida = True
        'Subimos los PDF si hay configuración.
        If listaArchivos.Count > 0 And (CUSerF.OpcionesSubirWebApi.FirmarWebApi Or CUSerF.OpcionesSubirWebApi.SubirWebApiFirmado) Then
            For Each ArchivoPdf As String In listaArchivos
                ' SubirUnDocumentoPDf may rename the file and updates ArchivoPdf through ByRef, so
                ' the notification below shows the name that was actually uploaded.
                Dim subido As Boolean = SubirUnDocumentoPDf(ArchivoPdf, carpetaServidor, ArchivoServidor)
                If Not subido Then
                    ResultSalida = False
                    Dim ErrorS As String = "No se ha podido subir el documento a DigiFactIn.WEBAPI.: " & _cUSerF.UltimaExcepcion
                    AñadirLog(ErrorS, pdfdoc.RutaFile)

                    If My.Settings.NotificacionesNoSubidos Or My.Settings.NoSubidos Then
                        Dim MesSal As New GestionMensajesProcesamiento(pdfdoc, ErrorS, True, ArchivoPdf)
                        FormCert.UseFormCer.MostrarDocNoSubido(MesSal)
                    End If
                Else
                    If My.Settings.NotificacionesSubidos Or My.Settings.Subidos Then
                        Dim MesSal As New GestionMensajesProcesamiento(pdfdoc, "Subido DigiFactIn.WebApi correctamente: ", True, ArchivoPdf)
                        FormCert.UseFormCer.MostrarDocSubido(MesSal)
                    End If
                End If
            Next
        End If

        Return ResultSalida
    End Function

    ''' <summary>
    ''' Returns False at once when the file is missing. Any exception is written to the general log
    ''' and also leaves the result False.
    ''' </summary>
    Function SubirUnDocumentoPDf(ByRef RutaPdf As String, Optional carpetaServidor As String = "", Optional ArchivoServidor As String = "") As Boolean
        Dim Resultado As Boolean = False
        Try
            Dim Intentos As Integer = 1
            Dim codigoRespuesta As Integer = 0

            'Antes de Subir los archivos esperemos que exista el archivo Pdf.
            If Not IO.File.Exists(RutaPdf) Then
                Return False
            End If
            Dim NUMREINTENTOS_HOTFOLDER As Integer = CUSerF.OpcionesSubirWebApi.REINTENTOS
            Dim TIEMPONUMREINTENTOS_HOTFOLDER As Integer = CUSerF.OpcionesSubirWebApi.TEMPORIZADOR

            ' Only responses other than 200 and 1970 use up attempts. With REINTENTOS 3 and
            ' TEMPORIZADOR 2000, three such responses end the loop after a 2000 ms sleep following
            ' each one, 6000 ms in all. A REINTENTOS of 0 or less makes no attempt.
            While Not Resultado And Intentos <= NUMREINTENTOS_HOTFOLDER
                codigoRespuesta = _cUSerF.EnvioWebapiPDF(RutaPdf, carpetaServidor, ArchivoServidor)
                If codigoRespuesta = 200 Then
                    Resultado = True
                ElseIf codigoRespuesta = 1970 Then
                    Dim NewNomArchivo As String = $"{IO.Path.GetFileNameWithoutExtension(RutaPdf)}{Format(Now, "yyyy-MM-ddThh_m_ss_fff")}.pdf"
                    My.Computer.FileSystem.RenameFile(RutaPdf, NewNomArchivo)
                    RutaPdf = IO.Path.Combine(IO.Path.GetDirectoryName(RutaPdf), NewNomArchivo)
                Else
                    Intentos += 1
                    Threading.Thread.Sleep(TIEMPONUMREINTENTOS_HOTFOLDER)
                End If
            End While

        Catch ex As Exception
            AñadirLog("Error SubirUnDocumentoPDf: " & ex.ToString)
        End Try

        Return Resultado
    End Function
End Class
