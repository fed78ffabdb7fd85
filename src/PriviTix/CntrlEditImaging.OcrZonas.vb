' Runs OCR over the zones drawn on a page and rereads "concept" zones one OCR mark at a time; it
' also holds toolbar handlers and the control's delegate and enum declarations. StarTorneTraZonas
' tries the engines in order: Form Recognition, then cognitive OCR, then the local filter-based
' FactoriaOcr. It returns one text per zone. Results are cached in shared state so later calls
' reuse them: DLLCOM.CUserFact.ResultadoFormRecognition, CurrentResultQueryJsonOcrCompleto,
' YaseHechoOCRCognitivoPorZonas and the per-page ZonasOcrRecalculadas flags. Concept rereading
' starts in IniciarOCRReleerConceptos. It then alternates between OcrCompleteReleerConceptos and
' ReIniciarOCRConceptos through pResultadoOCRConceptos until the last mark is read.
Imports TorneTra
Imports System.Drawing
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices
Partial Friend Class CntrlEditImaging
    Inherits System.Windows.Forms.UserControl


#Region "Variables"
#End Region

#Region "StarTorneTra"

    ''' <summary>
    ''' Returns one text per zone in zone order. VFalloOCR is only ever set to True here, never
    ''' reset to False, and iNumerrores is added to rather than reset. resultado is assigned only
    ''' when the local filter engine runs. OtrosResultados is passed straight to that engine.
    ''' </summary>
    Friend Function StarTorneTraZonas(Pag As Integer, ByRef VFalloOCR As Boolean, ByRef resultado As List(Of ResultadoOcr),
               ByRef OtrosResultados As List(Of List(Of ResultadoOcr)), HacerOcrMinucioso As Boolean, Optional ByRef iNumerrores As Integer = 0) As List(Of String)

        ' The flag is raised here and is not lowered anywhere in this method.
        M_Global.bRealizandoOCR = True
        Dim lResultadoOCR As New List(Of String)
#End Region
        Dim bCalcularzonasEnElResto As Boolean = False
        Try
#Region "Reconocimiento"

            Dim resultadosOcrLocal As New List(Of ResultadoOcr)


#Region "Imagen completa OCR"
            Dim zonasdeOCR As String

            zonasdeOCR = String.Empty
            SimularOCRImg_OcrProgress(0, True)
            Dim mRes As ResZonasOcrDoc
            'Recorro las plantillas para ver si hay alguna plantilla con zonas para aliniar la imagen
            For Each pla As PlantillaXmlV4 In LZonasPlaV4Pagina
                ' The Exit For at the end of the body means only the first template in
                ' LZonasPlaV4Pagina is used. The alignment below applies only when that template's
                ' page equals Pag, but the OCR steps after it run either way, and the local engine
                ' reads that template's cut points.
                If pla.PaginaZonas = Pag Then

                    IrA(Pag, False)
                    mRes = New ResZonasOcrDoc(pla)
                    If Not pla.SinCalcular Then

                        mRes.ReCalcularZonas(ObtenerRectanguloNumeroFactura, 1) 'Recalcular coloca las zonas en las filas
                        If mRes.DesplazamientoHorizontal <> 0 OrElse mRes.DesplazamientoVertical <> 0 Then

                            ' Pag is 1-based, so the flag lives at Pag - 1. The flag makes the
                            ' shift happen once per page, so a second call with the same offsets
                            ' does not move the zones twice.
                            If Not ZonasOcrRecalculadas(Pag - 1) Then
                                EditImageWpf.MoverTodasZonas(mRes.DesplazamientoHorizontal, mRes.DesplazamientoVertical)
                                ZonasOcrRecalculadas(Pag - 1) = True
                            End If
                        End If

                    Else
                    End If

                End If  'Pagina fija o datos fijos


                ' Starts as True so that, with Form Recognition off, control always falls through
                ' to the cognitive or local engine.
                Dim bFalloOCRFormRecognition As Boolean = True


                If DLLCOM.CUserFact.opcUsarFormRecognition Then
                    ' The service response is cached on DLLCOM.CUserFact, so the image file is
                    ' uploaded only once; later calls reuse the stored result.
                    If DLLCOM.CUserFact.ResultadoFormRecognition Is Nothing Then


                        Dim listaPag As List(Of String) = Nothing

                        ' With the concepts option off, only the current page is sent; otherwise
                        ' Nothing is passed as the page list.
                        If Not DLLCOM.CUserFact.opcGetConceptosFormRecognition Then

                            listaPag = New List(Of String)
                            listaPag.Add(PaginaActual)
                            DLLCOM.CUserFact.ResultadoFormRecognition = UseFormRecognize.
                    EnviarFactura(File.ReadAllBytes(Imagen), listaPag)
                        Else
                            DLLCOM.CUserFact.ResultadoFormRecognition = UseFormRecognize.EnviarFactura(File.ReadAllBytes(Imagen), Nothing)
                        End If

                        ' ResultadoOCRCompleto keeps the raw response so the text viewer button
                        ' can show it later.
                        If DLLCOM.CUserFact.ResultadoFormRecognition IsNot Nothing Then
                            ResultadoOCRCompleto = DLLCOM.CUserFact.ResultadoFormRecognition.Response
                        End If

                    End If

                    If True Then
                        Dim FormRecognize As New UseQueryFormRecognizer(DLLCOM.CUserFact.ResultadoFormRecognition)
                        lResultadoOCR = FormRecognize.LeerListaZonas(EditImageWpf.ListaZonas)
                        bFalloOCRFormRecognition = False
                        ' Any gap counts as a failure. For example, three zones with the second
                        ' one empty send the whole call on to the fallback engines, which
                        ' overwrite lResultadoOCR.
                        If lResultadoOCR.Count = 0 Then bFalloOCRFormRecognition = True
                        For i As Integer = 0 To (lResultadoOCR.Count - 1)
                            If String.IsNullOrEmpty(lResultadoOCR(i)) Then bFalloOCRFormRecognition = True
                        Next

                    End If

                End If

                If bFalloOCRFormRecognition Then
                    If DLLCOM.CUserFact.opcUsarOCRCognitivo Then
                        ' Full-page cognitive OCR runs only when no result with regions is cached;
                        ' after that, every zone is read from the same JSON.
                        If IsNothing(CurrentResultQueryJsonOcrCompleto) OrElse IsNothing(CurrentResultQueryJsonOcrCompleto.JsonOCrCompleto.regions) Then

                            IniciarOCRCognitivoPaginaCompleta(Pag, Nothing)

                        End If
                        lResultadoOCR = CurrentResultQueryJsonOcrCompleto.LeerListaZonas(EditImageWpf.ListaZonas)

                        ' While the counter is below 2, each empty zone is OCR'd on its own
                        ' bitmap, and any such retry pins the counter at 2. Otherwise the counter
                        ' goes 0 to 1 on the first call, and on the second call it goes to 2 and
                        ' every zone bitmap is reprocessed. For example, three calls with no empty
                        ' zones give 0→1, then 1→2 with a full reprocess, then no change.
                        If YaseHechoOCRCognitivoPorZonas < 2 Then
                            For i As Integer = 0 To (lResultadoOCR.Count - 1)
                                If String.IsNullOrEmpty(lResultadoOCR(i)) Then
                                    Dim otsZalvaLin As New usezalvaLin

                                    lResultadoOCR(i) = otsZalvaLin.ProcesarOcrBMP(EditImageWpf.ListaZonasBitmap(i))
                                    YaseHechoOCRCognitivoPorZonas = 2
                                End If
                            Next
                        End If

                        If YaseHechoOCRCognitivoPorZonas = 0 Then
                            YaseHechoOCRCognitivoPorZonas = 1
                        ElseIf YaseHechoOCRCognitivoPorZonas = 1 Then

                            YaseHechoOCRCognitivoPorZonas = 2
                            Dim otsZalvaLin As New usezalvaLin
                            lResultadoOCR = otsZalvaLin.ProcesarOcrListaBMP(EditImageWpf.ListaZonasBitmap)
                        End If
                    Else
                        ' Holds a copy of the template's cut points as they were before OCR, so
                        ' the comparison after the factory call can tell whether any changed.
                        Dim ListoriginalRelacionConjuntoFiltrosEstandar As List(Of OCRMultiple.RelacionConjuntoFiltrosEstandar) = Nothing

                        ' Meticulous OCR rebuilds the cut points with Inferior for every zone over
                        ' the image. The copy stays Nothing, so ZonaFiltroModificado is always
                        ' raised afterwards.
                        If HacerOcrMinucioso Then

                            pla.ZonasPuntoCorte.Clear()
                            For i As Integer = 1 To pla.ZonasSobreImagen.Count
                                pla.ZonasPuntoCorte.Add(OCRMultiple.RelacionConjuntoFiltrosEstandar.Inferior)
                            Next
                        Else
                            If pla.ZonasPuntoCorte.Count = 0 Then
                                For i As Integer = 1 To pla.ZonasSobreImagen.Count
                                    pla.ZonasPuntoCorte.Add(OCRMultiple.RelacionConjuntoFiltrosEstandar.Inferior)
                                Next
                            Else
                                ListoriginalRelacionConjuntoFiltrosEstandar = New List(Of OCRMultiple.RelacionConjuntoFiltrosEstandar)(pla.ZonasPuntoCorte)
                            End If

                        End If

                        ' Pads the cut points so every zone bitmap has one. For example, 5 bitmaps
                        ' and 3 cut points add Inferior at indices 3 and 4.
                        If EditImageWpf.ListaZonasBitmap.Count > pla.ZonasPuntoCorte.Count Then

                            For i As Integer = pla.ZonasPuntoCorte.Count To EditImageWpf.ListaZonasBitmap.Count - 1
                                pla.ZonasPuntoCorte.Add(OCRMultiple.RelacionConjuntoFiltrosEstandar.Inferior)
                            Next
                        End If
                        ' The cut-point list is passed in and is compared with the copy right
                        ' afterwards.
                        resultadosOcrLocal = FactoriaOcr.ProcesarOcrListaBMPConFiltros(EditImageWpf.ListaZonasBitmap, pla.ZonasPuntoCorte,
                                                                   OtrosResultados)

                        If Not ListoriginalRelacionConjuntoFiltrosEstandar Is Nothing Then

                            ' The event is raised at most once. Any index past the copy's length
                            ' counts as changed, so padding added above raises it unless the new
                            ' value is NoSeLee.
                            For i As Integer = 0 To pla.ZonasPuntoCorte.Count - 1
                                If i >= ListoriginalRelacionConjuntoFiltrosEstandar.Count OrElse ListoriginalRelacionConjuntoFiltrosEstandar(i) <> pla.ZonasPuntoCorte(i) Then
                                    ' A changed cut point equal to NoSeLee does not raise the event.
                                    If pla.ZonasPuntoCorte(i) <> OCRMultiple.RelacionConjuntoFiltrosEstandar.NoSeLee Then
                                        RaiseEvent ZonaFiltroModificado()
                                        Exit For
                                    End If

                                End If
                            Next
                        Else
                            ' No copy means the cut points were just built from scratch, so the
                            ' change is always reported.
                            RaiseEvent ZonaFiltroModificado()
                        End If

                        resultado = resultadosOcrLocal

                    End If

                End If

                Exit For
            Next

            ' This test looks at the options, not at which engine produced results. If Form
            ' Recognition is on but failed and cognitive OCR is off, the local results go to
            ' resultado, while the returned list is the Form Recognition list with its gaps filled
            ' below.
            If DLLCOM.CUserFact.opcUsarOCRCognitivo OrElse DLLCOM.CUserFact.opcUsarFormRecognition Then


                ' An empty or missing list is treated as a failure and returned as is.
                If lResultadoOCR Is Nothing OrElse lResultadoOCR.Count = 0 Then

                    VFalloOCR = True
                    Return lResultadoOCR
                End If


                For i As Integer = 0 To (lResultadoOCR.Count - 1)

                    If String.IsNullOrEmpty(lResultadoOCR(i)) Then

                        ' Index i is assumed to match the same zone's bitmap in ListaZonasBitmap;
                        ' each gap gets a single-bitmap local OCR.
                        lResultadoOCR(i) = FactoriaOcr.ProcesarOcrUnSoloBMP(EditImageWpf.ListaZonasBitmap(i)).Texto

                    End If

                Next

                ' Counts only the zones that are still empty after the gap filling above.
                For Each val As String In lResultadoOCR

                    If String.IsNullOrEmpty(val) Then iNumerrores = iNumerrores + 1
                Next

            Else

                ' resultadosOcrLocal starts as an empty list, so this is Nothing only if the factory returned
                ' Nothing.
                If resultadosOcrLocal Is Nothing Then

                    VFalloOCR = True
                    Return lResultadoOCR
                End If


                ' Counts the empty texts, then copies every text in order, so the returned list
                ' lines up with the zones.
                For Each s As ResultadoOcr In resultadosOcrLocal

                    If String.IsNullOrEmpty(s.Texto) Then iNumerrores = iNumerrores + 1


                Next

                For Each s As ResultadoOcr In resultadosOcrLocal

                    lResultadoOCR.Add(s.Texto)

                Next

            End If

#End Region

#End Region


        Catch ex As Exception
            ' Exceptions are logged and swallowed. The caller gets whatever was collected so far,
            ' and VFalloOCR is set to True.
            VFalloOCR = True
            Log(ex)
        End Try


        Return lResultadoOCR
    End Function


#Region "OCR SUPPLI"


    ''' <summary>
    ''' Reads the first selected zone into pResultadoOCRConceptos, then returns the result of
    ''' OcrCompleteReleerConceptos, which walks the remaining marks. With cognitive OCR the text
    ''' comes from the cached full-page JSON, and an empty text falls back to local OCR of the zone
    ''' bitmap. The wait cursor is restored here on error, or by OcrCompleteReleerConceptos
    ''' otherwise.
    ''' </summary>
    Public Function IniciarOCRReleerConceptos() As Boolean
        QuararelLog.LogServidor("Iniciar OCR Releer Conceptos")
        Try
            Cursor = Cursors.WaitCursor
            RaiseEvent ProgresoOCR(1)
            AutomaticoCopiaTexto = False


            Dim otsResOcrConceptos As ResultadoOcr = New ResultadoOcr()
            If DLLCOM.CUserFact.opcUsarOCRCognitivo Then


                If IsNothing(CurrentResultQueryJsonOcrCompleto) OrElse IsNothing(CurrentResultQueryJsonOcrCompleto.JsonOCrCompleto.regions) Then

                    IniciarOCRCognitivoPaginaCompleta(EditImageWpf.PaginaActual, Nothing)

                End If

                otsResOcrConceptos.Texto = CurrentResultQueryJsonOcrCompleto.LeerTextoZona(EditImageWpf.GetZonaSelectedIndex(0))

                If String.IsNullOrEmpty(otsResOcrConceptos.Texto) Then
                    otsResOcrConceptos.Texto = FactoriaOcr.ProcesarOcrConResultadoString(EditImageWpf.GetBitmapZonaSelectedIndex(0), EditImageWpf.PaginaActual)
                End If
            Else


                otsResOcrConceptos.Texto = FactoriaOcr.ProcesarOcrConResultadoString(EditImageWpf.GetBitmapZonaSelectedIndex(0), EditImageWpf.PaginaActual)


            End If

            pResultadoOCRConceptos = otsResOcrConceptos


            Return OcrCompleteReleerConceptos()


        Catch ex As Exception

            QuararelLog.LogServidor($"{ex.ToString()} ### {ex.InnerException?.ToString()}")
            Log(ex.ToString())
            Cursor = Cursors.Arrow
            Return False

        End Try


    End Function

    ''' <summary>
    ''' Appends the last concept text to pUnirConceptos, separated by a blank line. For example, "A"
    ''' then "B" gives "A", two newlines, "B". Empty texts are skipped, so they add no separators.
    ''' </summary>
    Public Function OcrCompleteReleerConceptos() As Boolean

        Try
            Cursor = Cursors.WaitCursor

            Dim encontradaMarcaleidos As Boolean = False


            SimularOCRImg_OcrProgress(PaginaActual, False)


            Dim sTexto As String = ""


            If Not String.IsNullOrEmpty(pResultadoOCRConceptos.Texto) Then
                sTexto = pResultadoOCRConceptos.Texto
                If String.IsNullOrEmpty(pUnirConceptos) Then
                    pUnirConceptos = sTexto
                Else
                    pUnirConceptos &= vbNewLine & vbNewLine & sTexto
                End If

            End If

            ' Example: with nAnotacionesOCR at 1 and UltimaMarcaOCR() at 3, marks 2 and 3 are read
            ' in turn, and only then does OCRCompletado run, once.
            If nAnotacionesOCR < UltimaMarcaOCR() Then

                nAnotacionesOCR += 1
                SeleccionarMarcaOCR(nAnotacionesOCR)
                ' ReIniciarOCRConceptos calls back into OcrCompleteReleerConceptos, so the marks
                ' are walked by recursion until nAnotacionesOCR reaches UltimaMarcaOCR(). Only the
                ' innermost level runs OCRCompletado; outer levels return right after the call.
                ReIniciarOCRConceptos()
                Return True

            End If

            QuararelLog.LogServidor("OcrComplete")


            ' Only reached once the last mark has been read; the cursor set to wait at the start
            ' of the rereading is restored here.
            OCRCompletado()
            Cursor = Cursors.Arrow
            Return True

        Catch ex As Exception
            QuararelLog.LogServidor(ex.ToString() & "---" & ex.InnerException?.ToString())
            Log(ex.ToString())
            Cursor = Cursors.Arrow
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Reads the newly selected mark with one more fallback than the first read: an empty cognitive
    ''' result tries usezalvaLin, and then the local engine. It has no Catch, so an exception goes
    ''' up to the OcrCompleteReleerConceptos call that invoked it, which logs it and returns False.
    ''' </summary>
    Private Sub ReIniciarOCRConceptos()


        Clipboard.Clear()
        SeleccionarMarcaOCR(nAnotacionesOCR)

        Clipboard.Clear()
        Dim otsResOcrConceptos As ResultadoOcr = New ResultadoOcr()
        If DLLCOM.CUserFact.opcUsarOCRCognitivo Then


            If IsNothing(CurrentResultQueryJsonOcrCompleto) OrElse IsNothing(CurrentResultQueryJsonOcrCompleto.JsonOCrCompleto.regions) Then

                IniciarOCRCognitivoPaginaCompleta(EditImageWpf.PaginaActual, Nothing)

            End If

            otsResOcrConceptos.Texto = CurrentResultQueryJsonOcrCompleto.LeerTextoZona(EditImageWpf.GetZonaSelectedIndex(0))

            If String.IsNullOrEmpty(otsResOcrConceptos.Texto) Then

                Dim otsZalvaLin As New usezalvaLin
                otsResOcrConceptos.Texto = otsZalvaLin.ProcesarOcrBMP(EditImageWpf.GetBitmapZonaSelectedIndex(0))
            End If
            If String.IsNullOrEmpty(otsResOcrConceptos.Texto) Then
                otsResOcrConceptos.Texto = FactoriaOcr.ProcesarOcrConResultadoString(EditImageWpf.GetBitmapZonaSelectedIndex(0), EditImageWpf.PaginaActual)
            End If
        Else


            otsResOcrConceptos.Texto = FactoriaOcr.ProcesarOcrConResultadoString(EditImageWpf.GetBitmapZonaSelectedIndex(0), EditImageWpf.PaginaActual)


        End If

        pResultadoOCRConceptos = otsResOcrConceptos

        OcrCompleteReleerConceptos()

    End Sub

#End Region

    ''' <summary>
    ''' Both zoom buttons store the chosen mode in UltimoZoomSeleccionado as well as applying it.
    ''' </summary>
    Private Sub tsbtnAmpliarZona_Click(sender As Object, e As EventArgs) Handles tsbtnAmpliarZona.Click
        EditImageWpf.AjusteImagenZoom = garlaVik.EnumAjusteImagen.ToamañoOriginal
        UltimoZoomSeleccionado = garlaVik.EnumAjusteImagen.ToamañoOriginal
    End Sub

    Private Sub tsbtnAjusteZoomVertical_Click(sender As Object, e As EventArgs) Handles tsbtnAjusteZoomVertical.Click
        EditImageWpf.AjusteImagenZoom = garlaVik.EnumAjusteImagen.Toajustealto
        UltimoZoomSeleccionado = garlaVik.EnumAjusteImagen.Toajustealto
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only if attached to an event with AddHandler.
    ''' </summary>
    Private Sub tsbtnPegarZonas_Click(sender As Object, e As EventArgs)
        EditImageWpf.PegarZonas()

    End Sub

    Private Sub tsbtnPunteroScroll_Click(sender As Object, e As EventArgs) Handles tsbtnPunteroScroll.Click
        EditImageWpf.SelectModeCursorAction(garlaVik.EnumControlEditImage.Scroll)

    End Sub

    Private Sub tssepReescaneo_Click(sender As Object, e As EventArgs) Handles tssepReescaneo.Click

    End Sub

    ''' <summary>
    ''' With Form Recognition on, the stored response is shown in its JSON viewer. With cognitive
    ''' OCR, the cached JSON is preferred; without it, PDF text comes before ResultadoOCRCompleto.
    ''' With neither engine, the order is reversed: ResultadoOCRCompleto first, then PDF text. A
    ''' message appears only when both texts are empty.
    ''' </summary>
    Private Sub tsbtnVerTexto_Click(sender As Object, e As EventArgs) Handles tsbtnVerTexto.Click

        If DLLCOM.CUserFact.opcUsarFormRecognition Then


            Dim queryFormRecognizer As New UseQueryFormRecognizer(DLLCOM.CUserFact.ResultadoFormRecognition)
            queryFormRecognizer.AbrirVisorJson(PaginaActual)

        Else
            If DLLCOM.CUserFact.opcUsarOCRCognitivo Then

                If IsNothing(CurrentResultQueryJsonOcrCompleto) OrElse IsNothing(CurrentResultQueryJsonOcrCompleto.JsonOCrCompleto.regions) Then
                    If String.IsNullOrEmpty(TextoPDF) Then

                        If String.IsNullOrEmpty(ResultadoOCRCompleto) Then
                            MessageBox.Show("No ha realizado el proceso de O.C.R.", "DigiFactIn. Visor Texto", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            Dim oMelleTia As New usemelleTia
                            oMelleTia.AbrirVisorString(ResultadoOCRCompleto)
                        End If

                    Else
                        Dim oMelleTia As New usemelleTia
                        oMelleTia.AbrirVisorString(TextoPDF)
                    End If

                Else
                    CurrentResultQueryJsonOcrCompleto.AbrirVisorJson()
                End If
            Else
                Dim oMelleTia As New usemelleTia
                If String.IsNullOrEmpty(ResultadoOCRCompleto) Then
                    If String.IsNullOrEmpty(TextoPDF) Then

                        MessageBox.Show("No ha realizado el proceso de O.C.R.", "DigiFactIn. Visor Texto", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Else
                        oMelleTia.AbrirVisorString(TextoPDF)
                    End If

                Else
                    oMelleTia.AbrirVisorString(ResultadoOCRCompleto)

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Delegate signatures for the control's events. In this file, ProgresoOCR and
    ''' ZonaFiltroModificado are raised, and OCRCompletoEventHandler carries an integer status code.
    ''' </summary>
    Public Delegate Sub AbiertoConWordEventHandler()
    Public Delegate Sub CambiarNombreEventHandler()
    Public Delegate Sub ClickAyudaEventHandler()
    Public Delegate Sub CreadaZonaEventHandler()
    Public Delegate Sub EliminadaUltimaZonaEventHandler()
    Public Delegate Sub EliminadasZonasOCREventHandler()
    Public Delegate Sub EliminadoDocumentoEventHandler()
    Public Delegate Sub GuardarPlantillaCambioPaginaEventHandler()
    Public Delegate Sub MarcadaZonaEventHandler()
    Public Delegate Sub OCRCompletoEventHandler(CodigoEstado As Integer)
    Public Delegate Sub OCrRectanguloEventHandler(ByVal bmp As Bitmap)
    Public Delegate Sub ProgresoOCREventHandler(completado As Integer)

    Public Enum TipoEntrada
        ZonasOCR = 0
        Visor = 1
        SelecArchivo = 2
    End Enum

    Public Delegate Sub ZonaFiltroModificadoEventHandler()
    Public Delegate Sub ZonaMovidaEventHandler()
    Private Delegate Sub _generico()

End Class
