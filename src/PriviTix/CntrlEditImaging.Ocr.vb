' Runs optical character recognition for the imaging control and reports progress through the
' ProgresoOCR and OCRCompleto events. IniciarOCR, IniciarOCRPaginaCompleta,
' IniciarOCRCognitivoPaginaCompleta and StartTorneTraArchivo take text from the PDF, from Form
' Recognition, from the cognitive OCR service or from the local FactoriaOcr engine, depending on
' configuration flags, and store it in _ResultadoOCRCompleto. They then call
' SimularOCRImg_OcrComplete. While OCRTodasAnotaciones or bAtravesArchivo is set, that method
' calls ReIniciarOCR to take the next mark or page, and ReIniciarOCR calls back into it until no
' work is left and OCRCompletado clears the flags. The other members handle page-number entry,
' scrolling, zone drawing and rectangle lookup in the stored OCR results.
Imports System.IO

Partial Friend Class CntrlEditImaging
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Records index as the approached mark and shows that zone without zoom. When
    ''' MostrarCuadroZoomDatos is on, it passes a bitmap of the zone and the control point to
    ''' HazAdvertenciaImagen. The bitmap is disposed only on the exception path, and exceptions are
    ''' logged, not rethrown.
    ''' </summary>
    Public Sub AcercarMarcaOCR(ByVal index As Integer, ByVal PointControl As Point)
        Dim bmfuente As Bitmap
        Try
            nMarcaCercada = index
            Me.EditImageWpf.MostrarSinZoonZonaIndex(index)
            If DLLCOM.CUserFact.m_Configuracion.MostrarCuadroZoomDatos Then
                bmfuente = Me.EditImageWpf.GetBitmapZonaIndex(index)
                M_Global.HazAdvertenciaImagen(bmfuente, PointControl)
            End If

            nMarcaCercada = index
        Catch ex As Exception
            M_Global.Log(ex)
            If (Not IsNothing(bmfuente)) Then
                bmfuente.Dispose()

            End If
        End Try


    End Sub


    ''' <summary>
    ''' Shows an image supplied by the caller through the same warning display as AcercarMarcaOCR,
    ''' gated by the same configuration flag. The image is not disposed here.
    ''' </summary>
    Public Sub AcercarImagenAviso(ByVal imagenAviso As Bitmap, ByVal PointControl As Point)
        Try
            If DLLCOM.CUserFact.m_Configuracion.MostrarCuadroZoomDatos Then
                M_Global.HazAdvertenciaImagen(imagenAviso, PointControl)

            End If

        Catch ex As Exception
            M_Global.Log(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Picks the next unit of work for a chained OCR run, then hands control back to
    ''' SimularOCRImg_OcrComplete, which may call this method again. The two methods recurse into
    ''' each other until no mark or page remains, so each extra mark or page adds stack depth.
    ''' </summary>
    Private Sub ReIniciarOCR()
        Dim strPag As String = ""
        Dim strTexto As String
        Dim oAnot As CAnotacion

        If Not Me.bAtravesArchivo Then
            oAnot = Me.ObtenerAnotaciones(Me.PaginaActual)

            ' When the current page has no annotation, the first annotation whose OCRRealizado is
            ' False supplies the page. If none is left, strPag stays empty and OCRCompletado
            ' closes the run. With no annotation list at all, the method exits without clearing
            ' the run flags.
            If oAnot Is Nothing Then

                If Not Me.m_Anotaciones Is Nothing Then
                    For Each loAnot In Me.m_Anotaciones
                        If Not loAnot.OCRRealizado Then
                            strTexto = loAnot.TxtOCROutput
                            strPag = loAnot.Pagina.ToString()
                            Exit For
                        End If
                    Next

                    If String.IsNullOrEmpty(strPag) Then
                        Me.OCRCompletado()

                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If
            Else
                strPag = Me.PaginaActual
                strTexto = oAnot.TxtOCROutput

            End If
        Else
            ' In file mode strPaginasRestantes is a comma-separated queue: the first entry is
            ' taken and the rest is written back. Example: "3,5,7" gives strPag "3", strArchivoAnt
            ' becomes the previous name plus "_3", and the queue becomes "5,7". A single entry
            ' such as "7" has no comma and just empties the queue.
            strPag = strPaginasRestantes

            strTexto = strArchivoAnt
            Me.strArchivoAct = strArchivoAnt

            If Not String.IsNullOrEmpty(strPag) AndAlso strPag.Contains(",") Then
                Dim arPags = strPag.Split(",")
                If arPags.Length > 0 Then
                    strPag = arPags(0)
                    Me.strArchivoAnt = strTexto & "_" & strPag
                    Dim i As Integer
                    i = 0
                    ' Index 0 resets the queue to empty before the later entries are appended. A
                    ' comma follows every entry except the last, so the rebuilt list has no
                    ' trailing separator.
                    For Each sPag In arPags
                        If i > 0 Then
                            Me.strPaginasRestantes &= sPag
                            If i < arPags.Length - 1 Then
                                Me.strPaginasRestantes &= ","
                            End If

                        Else
                            Me.strPaginasRestantes = ""
                        End If
                        i += 1
                    Next
                End If
            Else
                Me.strPaginasRestantes = ""

            End If


        End If


        ' For a run over all marks, the mark numbered nAnotacionesOCR is selected and its zone is
        ' read with the result sent to the clipboard, and SimularOCRImg_OcrComplete later collects
        ' that clipboard text. The clipboard is cleared around the selection so stale text is not
        ' taken as the result.
        If Me.OCRTodasAnotaciones Then
            Clipboard.Clear()
            Me.SeleccionarMarcaOCR(Me.nAnotacionesOCR)
            Clipboard.Clear()

            ' The cognitive service also returns the text directly, which is kept in
            ' _ResultadoOCRCompleto. The local engine is given the page number as well.
            If DLLCOM.CUserFact.opcUsarOCRCognitivo Then
                Dim ocrCognitivo As New usezalvaLin
                _ResultadoOCRCompleto = ocrCognitivo.ProcesarOcrConResultadoAlPortapapeles(Me.EditImageWpf.GetBitmapZonaSelectedIndex(0))
            Else

                FactoriaOcr.ProcesarOcrConResultadoAlPortapapeles(Me.EditImageWpf.GetBitmapZonaSelectedIndex(0), Me.EditImageWpf.PaginaActual)
            End If

        Else
        End If

        Me.SimularOCRImg_OcrComplete()

    End Sub
    ''' <summary>
    ''' Overload that passes an empty file name and -1 as the filter.
    ''' </summary>
    Public Function IniciarOCR(ByVal bMatricial As Boolean, ByVal bPortaPapeles As Boolean, ByVal bOCRTodasAnotaciones As Boolean, ByVal Paginas As String, bFalloOCRAutomaticoSAP As Boolean, ByVal bEliminarZonasOCR As Boolean) As Boolean
        Return IniciarOCR(bMatricial, bPortaPapeles, bOCRTodasAnotaciones, Paginas, bFalloOCRAutomaticoSAP, bEliminarZonasOCR, "", -1)
    End Function
    ''' <summary>
    ''' In clipboard mode only the first selected zone is read, and the call returns True at once or
    ''' continues the chain when OCRTodasAnotaciones is set. Otherwise text comes from the PDF, from
    ''' Form Recognition or from StartTorneTraArchivo, and completion handling follows. Exceptions
    ''' are logged and give False.
    ''' </summary>
    Public Function IniciarOCR(ByVal bMatricial As Boolean, ByVal bPortaPapeles As Boolean, ByVal bOCRTodasAnotaciones As Boolean, ByVal Paginas As String, bFalloOCRAutomaticoSAP As Boolean, ByVal bEliminarZonasOCR As Boolean, Archivo As String, Optional FiltroOCR As Integer = -1) As Boolean
        Dim bRes As Boolean = False
        QuararelLog.LogServidor("Iniciar OCR")
        Try
            RaiseEvent ProgresoOCR(1)
            PorPortaPapeles = bPortaPapeles
            OCRTodasAnotaciones = bOCRTodasAnotaciones
            If PorPortaPapeles Then
                Clipboard.Clear()

                Me.AutomaticoCopiaTexto = False
                If DLLCOM.CUserFact.opcUsarOCRCognitivo Then
                    Dim ocrCognitivo As New usezalvaLin
                    _ResultadoOCRCompleto = ocrCognitivo.ProcesarOcrConResultadoAlPortapapeles(Me.EditImageWpf.GetBitmapZonaSelectedIndex(0))
                Else

                    FactoriaOcr.ProcesarOcrConResultadoAlPortapapeles(Me.EditImageWpf.GetBitmapZonaSelectedIndex(0), Me.EditImageWpf.PaginaActual)
                End If


                If Not OCRTodasAnotaciones Then
                    Return True
                Else
                    Return Me.SimularOCRImg_OcrComplete
                End If
            Else
                RaiseEvent ProgresoOCR(10)

                If bEliminarZonasOCR Then
                    If Not bPortaPapeles Then
                        Dim conjuntoFiltros As TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar = TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar.TodosFiltrosSalpicadoSapC
                        Dim OtrosResultados As New List(Of TorneTra.ResultadoOcr)
                        ' The wait display opened here is closed by terminarEsperaPlain once a
                        ' text source has been tried.
                        M_Global.ComenzarEsperaPlain("O.C.R., obteniendo proveedor y datos, espere por favor,....", "Obteniendo Proveedor y Datos")
                        ' More than 100 characters of PDF text replaces OCR entirely. With 80
                        ' characters, for example, recognition still runs.
                        If Me.TextoPDF.Length > 100 Then
                            Me.SimularOCRImg_OcrProgress(0, True)
                            bRes = True
                            Me.ResultadoOCRCompleto = Me.TextoPDF

                        Else
                            If DLLCOM.CUserFact.opcUsarFormRecognition Then
                                ' The Form Recognition response is cached on DLLCOM.CUserFact and
                                ' shared with EncontarRectangulo, and the service is called only
                                ' while that cache is empty. If a cached result already exists,
                                ' bRes stays False and the page is read again through
                                ' StartTorneTraArchivo.
                                If IsNothing(DLLCOM.CUserFact.ResultadoFormRecognition) Then
                                    ' With opcGetConceptosFormRecognition off, only the current
                                    ' page is listed; otherwise Nothing is passed as the page
                                    ' list. In both cases the whole file at Me.Imagen is read into
                                    ' memory and sent.
                                    If Not DLLCOM.CUserFact.opcGetConceptosFormRecognition Then
                                        Dim Paginaslist As New List(Of String)
                                        Paginaslist.Add(Me.PaginaActual)
                                        DLLCOM.CUserFact.ResultadoFormRecognition = UseFormRecognize.EnviarFactura(File.ReadAllBytes(Me.Imagen), Paginaslist)
                                    Else
                                        DLLCOM.CUserFact.ResultadoFormRecognition = UseFormRecognize.EnviarFactura(File.ReadAllBytes(Me.Imagen), Nothing)
                                    End If


                                    If IsNothing(DLLCOM.CUserFact.ResultadoFormRecognition) Then
                                        bRes = False
                                    Else
                                        bRes = True
                                        Me.ResultadoOCRCompleto = DLLCOM.CUserFact.ResultadoFormRecognition.Response
                                    End If
                                End If
                            End If
                        End If
                        ' StartTorneTraArchivo returns True unless it catches an exception, so
                        ' bRes is False after this call only in that case.
                        If Not bRes Then
                            bRes = StartTorneTraArchivo(Me.EditImageWpf.PaginaActual, conjuntoFiltros, OtrosResultados, False, Nothing)

                        End If


                        M_Global.terminarEsperaPlain()
                        ' On failure, progress is reported without finishing and execution falls
                        ' through to the final Return True.
                        If bRes Then
                            Me.SimularOCRImg_OcrProgress(Me.EditImageWpf.PaginaActual, True)

                            Return Me.SimularOCRImg_OcrComplete


                        Else
                            Me.SimularOCRImg_OcrProgress(Me.EditImageWpf.PaginaActual, False)
                        End If
                    Else
                        Return Me.SimularOCRImg_OcrComplete
                    End If
                Else
                    Return Me.SimularOCRImg_OcrComplete

                End If
            End If

            Me.Cursor = Cursors.Arrow

        Catch ex As Exception
            QuararelLog.LogServidor(String.Format("{0} ### {1}", ex.ToString, ex.InnerException?.ToString))

            M_Global.Log(ex.ToString)
            Me.Cursor = Cursors.Arrow

            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Runs full-page OCR on the current bitmap. It sets bAtravesArchivo, so the completion that
    ''' follows takes the file branch of SimularOCRImg_OcrComplete. When the cognitive service is
    ''' enabled it is tried first; on success it has already run completion handling itself, and
    ''' completion is called again at the end here.
    ''' </summary>
    Public Function IniciarOCRPaginaCompleta(ByVal pagina As Integer, ByRef FiltroOCR As TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar, ByRef OtrosResultados As List(Of TorneTra.ResultadoOcr), Optional ByVal HacerRestoFiltros As Boolean = False) As Boolean
        QuararelLog.LogServidor("Iniciar OCR Pagina Completa")
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim Res As TorneTra.ResultadoOcr
            Dim bFail As Boolean
            RaiseEvent ProgresoOCR(1)
            bAtravesArchivo = True
            RaiseEvent ProgresoOCR(10)
            Me.SimularOCRImg_OcrProgress(0, True)
            ' bFail starts True when the cognitive service is off, so the local path runs. When
            ' the service is on, bFail is True only if the cognitive attempt failed.
            bFail = Not DLLCOM.CUserFact.opcUsarOCRCognitivo
            If DLLCOM.CUserFact.opcUsarOCRCognitivo Then
                bFail = Not Me.IniciarOCRCognitivoPaginaCompleta(pagina, Nothing)
            End If
            If bFail Then
                If (FiltroOCR = TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar.ConFiltros_Salpicado OrElse FiltroOCR = TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar.SinFiltros) AndAlso Not HacerRestoFiltros Then
                    FiltroOCR = TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar.TodosFiltrosSalpicadoSapC

                End If
                ' As in IniciarOCR, more than 100 characters of PDF text are used in place of the
                ' local engine.
                If Me.TextoPDF.Length > 100 Then
                    Res = New TorneTra.ResultadoOcr()
                    Res.Texto = Me.TextoPDF
                Else
                    Res = FactoriaOcr.ProcesarOcrBMPConFiltro(Me.EditImageWpf.CurrentBitmap, FiltroOCR, OtrosResultados, HacerRestoFiltros)
                End If

                _ResultadoOCRCompleto = Res.Texto
            End If
            Me.SimularOCRImg_OcrProgress(Me.EditImageWpf.PaginaActual, True)

            Return Me.SimularOCRImg_OcrComplete

        Catch ex As Exception
            QuararelLog.LogServidor(String.Format("{0} ### {1}", ex.ToString, ex.InnerException?.ToString))

            M_Global.Log(ex.ToString)

            Me.Cursor = Cursors.Arrow
            Return False
        Finally

            Me.Cursor = Cursors.Arrow

        End Try

        Return True
    End Function
    ''' <summary>
    ''' Reads a page through the cognitive service, either from the given bitmap or, when none is
    ''' passed, from the current bitmap after selecting the page. A result other than Ok shows a
    ''' message, switches opcUsarOCRCognitivo off for later calls until it is set again, and returns
    ''' False.
    ''' </summary>
    Public Function IniciarOCRCognitivoPaginaCompleta(ByVal pagina As Integer, Optional ByVal bitmap As Bitmap = Nothing) As Boolean
        QuararelLog.LogServidor("Iniciar OCR Pagina Completa: " & pagina.ToString)
        Try
            Me.Cursor = Cursors.WaitCursor
            RaiseEvent ProgresoOCR(1)
            bAtravesArchivo = True
            RaiseEvent ProgresoOCR(10)
            Me.SimularOCRImg_OcrProgress(0, True)
            Dim OcrCognitivo As New usezalvaLin

            If bitmap Is Nothing Then
                seleccionarImagen(pagina)
                _ResultadoOCRCompleto = OcrCognitivo.ProcesarOcrBMP(Me.EditImageWpf.CurrentBitmap)
            Else
                _ResultadoOCRCompleto = OcrCognitivo.ProcesarOcrBMP(bitmap)

            End If

            ' Any result other than Ok counts as failure. The caller then falls back to the
            ' local OCR.
            If Not OcrCognitivo.OcrIsSuccesfull = usezalvaLin.EnumResultOCRCognitive.Ok Then

                If OcrCognitivo.OcrIsSuccesfull = usezalvaLin.EnumResultOCRCognitive.ErrorServicio Then
                    ' The message box is wrapped so that a failure to show it is logged and does
                    ' not abort the fallback.
                    Try
                        System.Windows.Forms.MessageBox.Show("Error en el servicio de O.C.R. cognitivo:" & OcrCognitivo.ProcesarOCr.ResponseMensajeError & ControlChars.Cr & "Solucione el problema en el servicio, o abra las opciones y deshabilite en las opciones su uso." & ControlChars.Cr & "Para este documento se realizará el O.C.R. DigiFactIn", "Error en el servicio de O.C.R Cognitivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Catch ex As Exception
                        M_Global.Log("Error en el servicio de O.C.R. cognitivo:" & OcrCognitivo.ProcesarOCr.ResponseMensajeError)
                    End Try

                ElseIf OcrCognitivo.OcrIsSuccesfull = usezalvaLin.EnumResultOCRCognitive.NoLeido Then
                    Try
                        System.Windows.Forms.MessageBox.Show("Error en el documento. El servicio de O.C.R. cognitivo, no es capaz de leerlo. Revise el dispositivo de digitalización" & ControlChars.Cr & "Para este documento se realizará el O.C.R. DigiFactIn", "Error en la lectura del documento por O.C.R Cognitivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Catch ex As Exception
                        M_Global.Log("Error en el documento. El servicio de O.C.R. cognitivo, no es capaz de leerlo. Revise el dispositivo de digitalización")
                    End Try

                End If
                DLLCOM.CUserFact.opcUsarOCRCognitivo = False
                Return False
            End If

            ' The JSON result is kept per page in _ResultJsonOCRCompleto. An entry with the same
            ' page number is replaced and becomes _CurrentResultQueryJsonOcrCompleto, which
            ' EncontarRectangulo searches. A page seen for the first time is appended, and that
            ' path leaves the current query as it was.
            Dim bExisteOcrjson As Boolean

            bExisteOcrjson = False
            If _ResultJsonOCRCompleto.Count > 0 Then

                For Each item In _ResultJsonOCRCompleto
                    If item.pagina = pagina Then
                        item.ResultJsonOCR = New usemelleTia(OcrCognitivo.JsonOCrCompleto)
                        _CurrentResultQueryJsonOcrCompleto = item.ResultJsonOCR
                        bExisteOcrjson = True


                    End If
                Next

            End If

            If Not bExisteOcrjson Then
                Dim itemnew As ResultJsonPagOcrCognitivo.ResultJsonPageOCR
                itemnew = Nothing
                itemnew.pagina = pagina
                itemnew.ResultJsonOCR = New usemelleTia(OcrCognitivo.JsonOCrCompleto)
                _ResultJsonOCRCompleto.Add(itemnew)
            End If
            Me.SimularOCRImg_OcrProgress(Me.EditImageWpf.PaginaActual, True)

            Return Me.SimularOCRImg_OcrComplete

        Catch ex As Exception
            M_Global.Log(ex.ToString)
            Me.Cursor = Cursors.Arrow
            Return False
        Finally
            Me.Cursor = Cursors.Arrow

        End Try

        Return True
    End Function
    ''' <summary>
    ''' Ends a chained run: every annotation gets OCRRealizado False again and the three mode flags
    ''' are cleared, so the next start begins from a clean state.
    ''' </summary>
    Private Sub OCRCompletado()
        Dim loAnot As CAnotacion
        If Not Me.m_Anotaciones Is Nothing Then
            For Each loAnot In Me.m_Anotaciones
                loAnot.OCRRealizado = False
            Next
        End If
        Me.OCRTodasAnotaciones = False
        Me.PorPortaPapeles = False
        Me.bAtravesArchivo = False
    End Sub
    ''' <summary>
    ''' Clicking the page label swaps it for an editable text box that takes focus.
    ''' </summary>
    Private Sub LabelNumeropagina_Click(sender As Object, e As EventArgs) Handles tslbNumeropagina.Click
        tslbNumeropagina.Visible = False
        tstbNumeroPagina.Visible = True
        tstbNumeroPagina.Focus()
    End Sub

    ''' <summary>
    ''' Enter calls the LostFocus handler directly. That handler empties the text, so any LostFocus
    ''' that follows finds nothing to parse and does not navigate again.
    ''' </summary>
    Private Sub tstbNumeroPagina_KeyDown(sender As Object, e As KeyEventArgs) Handles tstbNumeroPagina.KeyDown
        If e.KeyCode = Keys.Enter Then
            tstbNumeroPagina_LostFocus(sender, New EventArgs)
        End If

    End Sub
    Private Sub tstbNumeroPagina_LostFocus(sender As Object, e As EventArgs) Handles tstbNumeroPagina.LostFocus
        Dim intPag As Integer
        If Not String.IsNullOrEmpty(tstbNumeroPagina.Text) Then
            If Integer.TryParse(tstbNumeroPagina.Text, intPag) Then
                ' Only the upper bound is checked here, so zero or negative values go to IrA
                ' unchanged. Text that is not a number is ignored.
                If (intPag <= Me.EditImageWpf.TotalPaginas) Then
                    Me.IrA(intPag, True)
                End If
            End If
        End If
        tstbNumeroPagina.Text = ""
        tstbNumeroPagina.Visible = False
        tslbNumeropagina.Visible = True
    End Sub
    ''' <summary>
    ''' Both scroll wrappers forward to EditImageWpf and log any exception instead of passing it to
    ''' the caller.
    ''' </summary>
    Public Sub ScrollMitadImagen()
        Try
            Me.EditImageWpf.ScrollMitadImagen()
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub
    Public Sub ScrollInicioImagen()
        Try
            Me.EditImageWpf.ScrollInicioImagen()
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub



    ''' <summary>
    ''' Runs after each OCR read. When bCopiaAlPortapapeles is set, it only clears that flag. In
    ''' all-marks mode it appends the clipboard text to pUnirConceptos and moves on to the next mark
    ''' until UltimaMarcaOCR. In file mode it calls ReIniciarOCR while pages remain. When neither
    ''' chain continues, OCRCompletado resets the run. Returns False only when an exception is
    ''' caught.
    ''' </summary>
    Function SimularOCRImg_OcrComplete() As Boolean
        Dim bReiniciar As Boolean
        Dim bOCRTodasAnotacionestmp As Boolean
        Try
            Me.Cursor = Cursors.Arrow
            bReiniciar = False
            QuararelLog.LogServidor("OcrImaging_OcrComplete")
            Me.SimularOCRImg_OcrProgress(Me.PaginaActual, False)
            If Not bCopiaAlPortapapeles Then
                Dim oAnot As CAnotacion
                oAnot = Me.ObtenerAnotaciones(Me.PaginaActual)

                If Me.OCRTodasAnotaciones Then
                    Dim strDocAInterpretar = ""
                    ' Text that is empty after trimming is not used, but an empty entry is still
                    ' appended, so the joined text gets a blank line for that mark.
                    If Clipboard.ContainsText AndAlso Not String.IsNullOrEmpty(Clipboard.GetText.Trim()) Then
                        strDocAInterpretar = Clipboard.GetText
                    End If
                    If String.IsNullOrEmpty(Me.pUnirConceptos) Then
                        Me.pUnirConceptos = strDocAInterpretar
                    Else
                        Me.pUnirConceptos = Me.pUnirConceptos & vbNewLine & strDocAInterpretar
                    End If
                    ' Example: with nAnotacionesOCR at 1 and UltimaMarcaOCR at 3, marks 2 and 3
                    ' are read in turn. At 3 the method returns True without calling
                    ' OCRCompletado, so the run flags stay set.
                    If nAnotacionesOCR < Me.UltimaMarcaOCR Then
                        nAnotacionesOCR += 1
                        Me.SeleccionarMarcaOCR(nAnotacionesOCR)
                        Me.ReIniciarOCR()
                        Return True
                    Else
                        Return True
                    End If
                Else
                    If Not bAtravesArchivo Then
                    Else
                        ' bOCRRealizadoTodasPaginas becomes True once the page queue is empty.
                        ' Neither this method nor OCRCompletado clears it, so while it stays set,
                        ' later file-mode completions go straight to OCRCompletado.
                        If bAtravesArchivo AndAlso Not bOCRRealizadoTodasPaginas Then
                            If String.IsNullOrEmpty(strPaginasRestantes) Then
                                bOCRRealizadoTodasPaginas = True

                            End If
                            If Not bOCRRealizadoTodasPaginas Then
                                Me.ReIniciarOCR()
                                Return True
                            End If
                        End If
                    End If
                End If


                bOCRTodasAnotacionestmp = OCRTodasAnotaciones
                Me.OCRCompletado()

                If bOCRTodasAnotacionestmp Then

                Else

                End If

            Else
                Me.bCopiaAlPortapapeles = False

            End If


            Me.Cursor = Cursors.Arrow
            Return True
        Catch ex As Exception
            QuararelLog.LogServidor(ex.ToString & "---" & ex.InnerException?.ToString)

            M_Global.Log(ex.ToString)
            Me.Cursor = Cursors.Arrow
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Turns a page number into a ProgresoOCR value. Page 0 means the run started and raises 10.
    ''' Otherwise NumPag*100/TotalPaginas is rounded to an Integer and multiplied by 4 when raised:
    ''' page 1 of 4 gives 25 and raises 100, and page 2 of 3 gives 66.67, rounded to 67, raising
    ''' 268. Exactly 100 raises OCRCompleto when Finalizar is True, otherwise ProgresoOCR(99).
    ''' Nothing is raised while bCopiaAlPortapapeles is set.
    ''' </summary>
    Public Sub SimularOCRImg_OcrProgress(ByVal NumPag As Integer, ByVal Finalizar As Boolean)

        If Not Me.bCopiaAlPortapapeles Then


            If NumPag = 0 Then

                RaiseEvent ProgresoOCR(10)
            Else
                Dim nPorcentaje As Integer = 1
                ' The / operator divides as Double. With TotalPaginas at 0 the result is infinite,
                ' and converting it to Integer throws OverflowException.
                nPorcentaje = (NumPag * 100) / Me.TotalPaginas
                ' The branches above 100 and below 1 only adjust nPorcentaje; no event is raised in them.
                If nPorcentaje > 100 Then
                    nPorcentaje = 99
                ElseIf nPorcentaje < 1 Then
                    nPorcentaje = 10
                ElseIf nPorcentaje = 100 Then
                    If Finalizar Then
                        Me.LanzarEventoOCRCompletado()
                    Else
                        RaiseEvent ProgresoOCR(99)

                    End If

                Else
                    RaiseEvent ProgresoOCR(nPorcentaje * 4)
                End If
            End If
        Else

        End If

    End Sub
    ''' <summary>
    ''' Raises OCRCompleto with the value 100.
    ''' </summary>
    Public Sub LanzarEventoOCRCompletado()
        RaiseEvent OCRCompleto(100)
    End Sub
    ''' <summary>
    ''' Reads one page, from the current bitmap or from the one passed in. It uses the cognitive
    ''' service when enabled, and FactoriaOcr otherwise or after a cognitive failure, leaving the
    ''' text in _ResultadoOCRCompleto. Pag is used only by the cognitive call. Returns True unless
    ''' an exception is caught, and the cursor is reset in Finally either way.
    ''' </summary>
    Public Function StartTorneTraArchivo(ByVal Pag As Integer, FiltroOCR As TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar, ByRef OtrosResultados As List(Of TorneTra.ResultadoOcr), Optional ByVal HacerRestoFiltros As Boolean = False, Optional ByVal bitmap As Bitmap = Nothing) As Boolean
        Dim bres As Boolean = False
        Try


            Dim strOCRTextoCompleto As String = String.Empty
            Dim Res As TorneTra.ResultadoOcr
            Me.SimularOCRImg_OcrProgress(0, True)

            If bitmap Is Nothing Then
                Dim bFail = Not DLLCOM.CUserFact.opcUsarOCRCognitivo
                If DLLCOM.CUserFact.opcUsarOCRCognitivo Then
                    bFail = Not Me.IniciarOCRCognitivoPaginaCompleta(Pag, Nothing)
                End If

                If bFail Then
                    Res = FactoriaOcr.ProcesarOcrBMPConFiltro(Me.EditImageWpf.CurrentBitmap, FiltroOCR, OtrosResultados, HacerRestoFiltros)

                    _ResultadoOCRCompleto = Res.Texto

                End If
            Else
                Dim bFailBitmap = Not DLLCOM.CUserFact.opcUsarOCRCognitivo
                If DLLCOM.CUserFact.opcUsarOCRCognitivo Then
                    bFailBitmap = Not Me.IniciarOCRCognitivoPaginaCompleta(Pag, bitmap)
                End If

                If bFailBitmap Then
                    Res = FactoriaOcr.ProcesarOcrBMPConFiltro(bitmap, FiltroOCR, OtrosResultados, HacerRestoFiltros)

                    _ResultadoOCRCompleto = Res.Texto

                End If
            End If

            bres = True

        Catch ex As Exception
            M_Global.Log(ex.ToString)
            Return False
        Finally
            Me.Cursor = Cursors.Arrow

        End Try
        Return bres
    End Function
    ''' <summary>
    ''' Replaces every zone on the image with the given rectangles; clearing first stops earlier
    ''' zones from remaining. On an exception it logs and returns the default False.
    ''' </summary>
    Public Function RecalcularAnotaciones(ZonasRec As List(Of Rectangle)) As Boolean
        Try
            EditImageWpf.BorrarTodasZonas()

            EditImageWpf.CrearListaZonasSobreImagen(ZonasRec)

            Return True

        Catch ex As Exception
            M_Global.Log(ex)
        End Try


    End Function
    ''' <summary>
    ''' Draws one rectangle as a zone over the image. Returns True on success, or False after
    ''' logging an exception.
    ''' </summary>
    Public Function CrearAnotacionZona(ZonasRec As Rectangle) As Boolean
        Dim pintado As Boolean = False
        Try

            ' Encontrada is passed as the automatic zone type.
            EditImageWpf.CrearZonaSobreImagen(ZonasRec, garlaVik.EnumTipoZonaAutomatica.Encontrada)

            Return True

        Catch ex As Exception
            M_Global.Log(ex)
            pintado = False
        End Try
        Return pintado
    End Function

    Public Function EncontrarCrearAnotacionZona(ByVal spala As String, pformato As Integer, isSinPlantilla As Boolean) As Boolean
        Dim pintado As Boolean = False
        Try

            Return pintado

        Catch ex As Exception
            M_Global.Log(ex)
            pintado = False
        End Try
        Return pintado
    End Function
    ''' <summary>
    ''' Looks up the rectangle of the text matching spala. The cached Form Recognition result is
    ''' searched first, and a hit there returns at once; then the cognitive result of the current
    ''' page is searched. vres is set by whichever lookup ran last. If neither source is enabled or
    ''' held, an empty Rectangle is returned and vres keeps the caller's value.
    ''' </summary>
    Public Function EncontarRectangulo(ByVal spala As String, ByRef vres As Boolean, ultima As Boolean) As Rectangle

        Dim retrec As New Rectangle
        retrec = Nothing
        'FormRecognizer
        If DLLCOM.CUserFact.opcUsarFormRecognition Then
            If Not IsNothing(DLLCOM.CUserFact.ResultadoFormRecognition) Then
                Dim usequeryFR As New UseQueryFormRecognizer(DLLCOM.CUserFact.ResultadoFormRecognition)
                retrec = usequeryFR.FindRectanguloPorValor(spala, vres, ultima)
                If vres Then Return retrec
            End If
        End If

        If DLLCOM.CUserFact.opcUsarOCRCognitivo Then
            If Not IsNothing(Me.ResultJsonOCRCompleto) Then
                ' The cognitive result of the page shown is searched when one is held.
                If Not IsNothing(Me.CurrentResultQueryJsonOcrCompleto) Then

                    retrec = Me.CurrentResultQueryJsonOcrCompleto.FindRectanguloPorValor(spala, vres, ultima)
                End If
            End If
        End If
        Return retrec
    End Function
    ''' <summary>
    ''' Disposes the current bitmap but leaves the reference in EditImageWpf, so that bitmap must
    ''' not be drawn or read again until it is replaced.
    ''' </summary>
    Friend Sub LiberarCurrentImagen()
        If Not (Me.EditImageWpf.CurrentBitmap Is Nothing) Then Me.EditImageWpf.CurrentBitmap.Dispose()

    End Sub
End Class
