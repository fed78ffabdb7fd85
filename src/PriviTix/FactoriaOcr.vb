' Wraps one shared OCR engine behind static helpers that run OCR on a bitmap, a page of a
' multi-page image, a cropped region or a list of bitmaps, with a named filter set. The engine is
' created once by InitialiceOcr and reused by every call. doOcr and doOcrPag do the real work:
' they try the requested filter set first and, if no text comes back, run the other filter sets
' and keep the non-empty result with the highest Confianza. The filter that won is written back
' through ByRef parameters so callers can reuse it.
Imports TorneTra
Imports TorneTra.Utilities
Imports System.Drawing

Friend Class FactoriaOcr
    ''' <summary>
    ''' Single engine shared by all callers; stays Nothing until InitialiceOcr succeeds, and a
    ''' failed construction leaves it Nothing.
    ''' </summary>
    Private Shared Property _ocrMultiple As TorneTra.IOCRMultiple

    Public Shared Sub InitialiceOcr()
        Try
            ' Only the first successful call creates the engine; later calls are ignored, even
            ' when they pass a different path.
            If IsNothing(_ocrMultiple) Then
                _ocrMultiple = New OCRMultiple()
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the parameterless overload, but builds the engine with the given Tesseract
    ''' configuration path.
    ''' </summary>
    Public Shared Sub InitialiceOcr(confTessPath As String)
        Try
            If IsNothing(_ocrMultiple) Then
                _ocrMultiple = New OCRMultiple(confTessPath)
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the engine's Tesseract data path, or the text "-1" when the engine has not been
    ''' created yet.
    ''' </summary>
    Public Shared Function ObtenerRutaFactoriaOcr() As String
        If Not IsNothing(_ocrMultiple) Then
            Return _ocrMultiple.TesseractDataPath()
        End If
        Return "-1"
    End Function

    Public Shared Sub Dispose()
    End Sub

    Public Shared Function ProcesarOcrConResultadoAlPortapapeles(img As Bitmap, ByRef filtro As OCRMultiple.RelacionConjuntoFiltrosEstandar) As ResultadoOcr
        ' filtro is passed on ByRef, so the caller's variable ends up holding the filter set that
        ' produced the returned text. Page 1 is used, so no frame is selected.
        Dim resAsignado = doOcr(img, Nothing, , filtro)
        ClipboardUtilities.ClipboardSetText(resAsignado.Texto)
        Return resAsignado
    End Function

    Public Shared Function ProcesarOcrConResultadoAlPortapapeles(img As Bitmap, Optional intPagina As Integer = 1) As Boolean
        Dim resAsignado As String = doOcr(img, Nothing, intPagina, OCRMultiple.RelacionConjuntoFiltrosEstandar.FiltroSencilloCeo).Texto
        Return ClipboardUtilities.ClipboardSetText(resAsignado)
    End Function

    Public Shared Function ProcesarOcrConResultadoString(img As Bitmap, Optional intPagina As Integer = 1) As String
        Return doOcr(img, Nothing, intPagina, OCRMultiple.RelacionConjuntoFiltrosEstandar.FiltroSencilloCeo).Texto
    End Function

    Public Shared Function ProcesarOcrUnaSolaPaginaVariasZonasDeInteres(imagePath As String, numeroDePagina As Integer, listaZonaDeInteres As List(Of Rectangle)) As List(Of ResultadoOcr)
        ' Image.FromFile keeps the file locked until it is disposed, so the image is cloned into a
        ' Bitmap first and the source is released before OCR.
        Dim source = Drawing.Image.FromFile(imagePath)
        Dim imagedlg = CType(source.Clone(), Drawing.Bitmap)
        source.Dispose()

        Dim res = ProcesarOcrUnaSolaPaginaVariasZonasDeInteres(imagedlg, numeroDePagina, listaZonaDeInteres)
        imagedlg.Dispose()
        Return res
    End Function

    Public Shared Function ProcesarOcrUnSoloBMP(BMPimage As Bitmap) As ResultadoOcr
        Return doOcr(BMPimage, Nothing)
    End Function


    ''' <summary>
    ''' Runs OCR once per rectangle on the same page, with the simple filter set and its fallback.
    ''' Results come back in the same order as listaZonaDeInteres, one per rectangle.
    ''' </summary>
    Public Shared Function ProcesarOcrUnaSolaPaginaVariasZonasDeInteres(BMPimage As Bitmap, numeroDePagina As Integer, listaZonaDeInteres As List(Of Rectangle)) As List(Of ResultadoOcr)
        Dim resultados As New List(Of ResultadoOcr)()

        For Each rect As Rectangle In listaZonaDeInteres
            resultados.Add(doOcr(BMPimage, rect, numeroDePagina, OCRMultiple.RelacionConjuntoFiltrosEstandar.FiltroSencilloCeo))
        Next

        Return resultados
    End Function


    Public Shared Function ProcesarOcrListaBMPConFiltros(BMPimages As List(Of Bitmap), ByRef listaZonaFiltros As List(Of OCRMultiple.RelacionConjuntoFiltrosEstandar), ByRef res As List(Of List(Of ResultadoOcr))) As List(Of ResultadoOcr)
        Dim resultados As New List(Of ResultadoOcr)()
        Dim resOtros As List(Of ResultadoOcr)
        ' Images and filters are paired by index, so listaZonaFiltros needs at least as many
        ' entries as BMPimages. Because each list item is passed ByRef, VB copies the winning
        ' filter back into the list. res must be non-null; it gets one list of alternate results
        ' per image.
        For i = 0 To BMPimages.Count - 1
            resOtros = New List(Of ResultadoOcr)()
            resultados.Add(doOcr(BMPimages.Item(i), Nothing, , listaZonaFiltros(i), resOtros))
            res.Add(resOtros)
        Next

        Return resultados
    End Function


    Public Shared Function ProcesarOcrBMPConFiltro(BMPimage As Bitmap, ByRef conjuntoFiltros As OCRMultiple.RelacionConjuntoFiltrosEstandar, ByRef OtrosRes As List(Of ResultadoOcr), Optional HacerRestoFiltros As Boolean = False) As ResultadoOcr
        Return doOcrPag(BMPimage, conjuntoFiltros, OtrosRes, HacerRestoFiltros)
    End Function

    Public Shared Function ProcesarOcrMultiplePaginaDescartarHecho(img As Bitmap, descartarFiltro As OCRMultiple.RelacionConjuntoFiltrosEstandar) As List(Of ResultadoOcr)
        Return _ocrMultiple.RealizarOcrEstandarDescartarFiltroAsync(img, descartarFiltro)
    End Function

    Public Shared Function ProcesarOcrMultiple(img As Bitmap) As List(Of ResultadoOcr)
        Return _ocrMultiple.RealizarOcrDiccionarioFiltrosEstandarAsync(img)
    End Function

    Public Shared Function ProcesarOcrConjuntoDeFiltrosEspecifico(img As Bitmap, roi As Rectangle?, conjuntoFiltros As OCRMultiple.RelacionConjuntoFiltrosEstandar, Optional numPagina As Integer = 1) As ResultadoOcr
        Return doOcr(img, roi, numPagina, conjuntoFiltros)
    End Function

    ''' <summary>
    ''' Unlike doOcr, it creates the engine on demand and never crops or selects a page.
    ''' </summary>
    Private Shared Function doOcrPag(img As Bitmap, Optional ByRef filtro As OCRMultiple.RelacionConjuntoFiltrosEstandar = OCRMultiple.RelacionConjuntoFiltrosEstandar.FiltroSencilloCeo, Optional ByRef ListaRes As List(Of ResultadoOcr) = Nothing, Optional HacerRestoFiltros As Boolean = False) As ResultadoOcr
        Dim resultado As New ResultadoOcr()

        If IsNothing(_ocrMultiple) Then InitialiceOcr()


        ' An unknown filter runs every standard filter set, keeps only the non-empty texts and
        ' takes the one with the highest Confianza. If none has text, it returns an empty
        ' ResultadoOcr and leaves filtro unchanged.
        If filtro = OCRMultiple.RelacionConjuntoFiltrosEstandar.Desconocido Then
            Dim resultadosMultiplesProcesamiento = _ocrMultiple.RealizarOcrDiccionarioFiltrosEstandarAsync(img)

            Dim resultadosFiltrados = resultadosMultiplesProcesamiento.Where(Function(f) Not String.IsNullOrEmpty(f.Texto))
            If resultadosFiltrados.Count = 0 Then
                Return resultado
            End If
            If Not ListaRes Is Nothing Then
                For Each restmp As ResultadoOcr In resultadosFiltrados
                    ListaRes.Add(restmp)
                Next
            End If

            resultado = resultadosFiltrados.OrderByDescending(Function(x) x.Confianza).FirstOrDefault()
            filtro = resultado.ConjuntoDeFiltrosUsado

        Else
            resultado = _ocrMultiple.RealizarOcrEstandarFiltroSeleccionado(img, filtro)

            ' The other filter sets run when the chosen one read nothing, or when
            ' HacerRestoFiltros asks for every alternative to be collected into ListaRes.
            If resultado.Texto = String.Empty OrElse HacerRestoFiltros Then
                Dim resultadosFiltrados As IEnumerable(Of TorneTra.ResultadoOcr)

                Try
                    Dim resultadosRestoProcesamiento = _ocrMultiple.RealizarOcrEstandarDescartarFiltroAsync(img, filtro)
                    resultadosFiltrados = resultadosRestoProcesamiento.Where(Function(f) Not String.IsNullOrEmpty(f.Texto))
                Catch ex As Exception
                    Log(ex)
                End Try

                If resultadosFiltrados Is Nothing OrElse resultadosFiltrados.Count = 0 Then
                    Return resultado
                End If
                If Not ListaRes Is Nothing Then
                    For Each restmp As ResultadoOcr In resultadosFiltrados
                        ListaRes.Add(restmp)
                    Next
                End If
                ' A non-empty primary result is kept even if an alternative scored higher. For
                ' example, with HacerRestoFiltros set, a primary at 80 still beats an alternate at
                ' 90, and the alternate only lands in ListaRes.
                If resultado.Texto = String.Empty Then resultado = resultadosFiltrados.OrderByDescending(Function(x) x.Confianza).FirstOrDefault()
                filtro = resultado.ConjuntoDeFiltrosUsado
            End If

        End If

        Return resultado
    End Function

    ''' <summary>
    ''' Expects _ocrMultiple to be set already, since it does not call InitialiceOcr itself.
    ''' </summary>
    Private Shared Function doOcr(img As Bitmap, roi As Rectangle?, Optional intPagina As Integer = 1, Optional ByRef filtro As OCRMultiple.RelacionConjuntoFiltrosEstandar = OCRMultiple.RelacionConjuntoFiltrosEstandar.FiltroSencilloCeo, Optional ByRef ListaRes As List(Of ResultadoOcr) = Nothing) As ResultadoOcr
        Dim resultado As New ResultadoOcr
        Dim recorte As Bitmap = Nothing

        Try
            ' Pages are 1-based, and frames are 0-based. For example, page 3 of a five-frame TIFF
            ' selects frame 2. Page 1, or a page beyond the frame count, leaves the active frame
            ' as it is. The caller's bitmap keeps the selected frame afterwards.
            If intPagina > 1 AndAlso intPagina <= img.GetFrameCount(Drawing.Imaging.FrameDimension.Page) Then img.SelectActiveFrame(Drawing.Imaging.FrameDimension.Page, intPagina - 1)
            If roi.HasValue Then
                ' The crop keeps the source pixel format and replaces img for the rest of the
                ' method. Only this copy is disposed in Finally; the caller still owns the
                ' original bitmap.
                recorte = img.Clone(roi.Value, img.PixelFormat)
                img = recorte
            End If

            Select Case filtro
                Case OCRMultiple.RelacionConjuntoFiltrosEstandar.Desconocido
                    Dim resultadosMultiplesProcesamiento = _ocrMultiple.RealizarOcrDiccionarioFiltrosEstandarAsync(img)

                    Dim resultadosFiltrados = resultadosMultiplesProcesamiento.Where(Function(f) Not String.IsNullOrEmpty(f.Texto))
                    If resultadosFiltrados.Count = 0 Then
                        ' When no filter set yields text, the result is tagged NoTexto. In this
                        ' branch the tag is also written back to filtro, unlike the two branches
                        ' below, which leave filtro as it was.
                        resultado.ConjuntoDeFiltrosUsado = OCRMultiple.RelacionConjuntoFiltrosEstandar.NoTexto
                        filtro = resultado.ConjuntoDeFiltrosUsado
                        Return resultado
                    End If
                    If Not ListaRes Is Nothing Then
                        For Each restmp As ResultadoOcr In resultadosFiltrados
                            ListaRes.Add(restmp)
                        Next
                    End If

                    ' Every non-empty alternative goes into ListaRes, but only the one with the
                    ' highest Confianza is returned and its filter set reported.
                    resultado = resultadosFiltrados.OrderByDescending(Function(x) x.Confianza).FirstOrDefault()
                    filtro = resultado.ConjuntoDeFiltrosUsado

                Case OCRMultiple.RelacionConjuntoFiltrosEstandar.FiltroSencilloCeo
                    resultado = _ocrMultiple.RealizarOcrEstandarFiltroSeleccionado(img, filtro)

                    If resultado Is Nothing OrElse resultado.Texto = String.Empty Then
                        ' The fallback runs every standard filter set except the simple one that
                        ' already failed.
                        Dim resultadosRestoProcesamiento = _ocrMultiple.RealizarOcrEstandarDescartarFiltroAsync(img, OCRMultiple.RelacionConjuntoFiltrosEstandar.FiltroSencilloCeo)

                        Dim resultadosFiltrados = resultadosRestoProcesamiento.Where(Function(f) Not String.IsNullOrEmpty(f.Texto))
                        If resultadosFiltrados.Count = 0 Then
                            resultado.ConjuntoDeFiltrosUsado = OCRMultiple.RelacionConjuntoFiltrosEstandar.NoTexto
                            Return resultado
                        End If
                        If Not ListaRes Is Nothing Then
                            For Each restmp As ResultadoOcr In resultadosFiltrados
                                ListaRes.Add(restmp)
                            Next
                        End If

                        resultado = resultadosFiltrados.OrderByDescending(Function(x) x.Confianza).FirstOrDefault()
                        filtro = resultado.ConjuntoDeFiltrosUsado
                    End If

                Case Else

                    resultado = _ocrMultiple.RealizarOcrEstandarFiltroSeleccionado(img, filtro)

                    If resultado Is Nothing OrElse resultado.Texto = String.Empty Then
                        ' Same fallback as above, excluding whichever filter set the caller asked
                        ' for.
                        Dim resultadosRestoProcesamiento = _ocrMultiple.RealizarOcrEstandarDescartarFiltroAsync(img, filtro)
                        Dim resultadosFiltrados = resultadosRestoProcesamiento.Where(Function(f) Not String.IsNullOrEmpty(f.Texto))
                        If resultadosFiltrados.Count = 0 Then
                            resultado.ConjuntoDeFiltrosUsado = OCRMultiple.RelacionConjuntoFiltrosEstandar.NoTexto
                            Return resultado
                        End If
                        If Not ListaRes Is Nothing Then
                            For Each restmp As ResultadoOcr In resultadosFiltrados
                                ListaRes.Add(restmp)
                            Next
                        End If
                        resultado = resultadosFiltrados.OrderByDescending(Function(x) x.Confianza).FirstOrDefault()
                        filtro = resultado.ConjuntoDeFiltrosUsado
                    End If

            End Select

        Catch ex As Exception
            Log(ex.Message)
            ' A failure yields empty text with Confianza -1. A NoTexto result, by contrast, keeps
            ' its default confidence, which lets callers tell a failure apart from a blank image.
            resultado = New ResultadoOcr()
            resultado.Texto = String.Empty
            resultado.Confianza = -1
        Finally
            If recorte IsNot Nothing Then recorte.Dispose()
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Counts the page frames of an image file, for example the pages of a multi-page TIFF, and
    ''' releases the file before returning.
    ''' </summary>
    Public Shared Function GetPageToImagefile(path As String) As Integer
        Dim imagedlg = DirectCast(Bitmap.FromFile(path), Bitmap)

        Dim tot_pag = imagedlg.GetFrameCount(Drawing.Imaging.FrameDimension.Page)

        imagedlg.Dispose()

        Return tot_pag
    End Function
End Class

''' <summary>
''' Si la libreria se una con fisin a este controla el Inicializar.
''' </summary>
Public Class InicializacionOcr
    ''' <summary>
    ''' Public entry point that creates the shared engine from a configuration path, so later
    ''' FactoriaOcr calls reuse it.
    ''' </summary>
    Public Shared Sub Inicializar(confPath As String)
        FactoriaOcr.InitialiceOcr(confPath)
    End Sub
End Class
