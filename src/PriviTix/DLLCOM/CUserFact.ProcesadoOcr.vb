' Reads invoice data from scanned images, which may have several pages, by running OCR over
' template zones and keeping the most consistent reading; it also opens the invoice-processing
' session on a worker thread. ComprobarDatosOCR splits the image into pages and crops each page's
' template rectangles. It sends the crops to FactoriaOcr and hands each zone's text to the
' template's parser; when the text is empty or fails to parse, ObtenerMejorResultado re-reads the
' crop with several OCR passes and keeps the value that recurs most among the highest-confidence
' readings. ObtenerMejorResultadoCompleto applies the same voting to whole-image readings of
' number, date and total, leaving the winners in the shared Numero, Fecha and Total and the
' winning reading's position in Filtro. The MostrarFormProcesarFacturas overloads check product,
' shutdown state, licence and accounts, then run HiloProcesarFactura on an STA thread and wait for
' it to end.
Imports Jalrilin.Utils
Imports FenbeNia
Imports TorneTra
Imports DigiFactIn.DatosAInterpretar
Imports System.Xml.Serialization
Imports System.IO
Imports ValneRo
Imports System.Threading
Imports System.ServiceModel
Imports System.Runtime.Serialization.Formatters.Binary
Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace DLLCOM

Partial Public Class CUserFact

    ''' <summary>
    ''' Votes among whole-image OCR readings for invoice number, date and total. Each reading with
    ''' text is parsed by ObtenerDatosCompleto, and the values present after each successful parse
    ''' go into parallel lists. Those values are tallied, and the choice favours the most repeated
    ''' value among readings whose confidence equals the highest one. Filtro serves twice: it is the
    ''' OCR setting used to request passes, and afterwards it holds the position of the winning
    ''' reading.
    ''' </summary>
    Private Shared Sub ObtenerMejorResultadoCompleto(Imagen As Bitmap, resultadoPagTotal As Integer, FormatoNumero As String, FormatoFecha As String, OtrosResultados As List(Of ResultadoOcr), Optional CIFProveedor As String = "", Optional CIFCuentaExplotacion As String = "", Optional CodPostalProveedor As String = "", Optional CodPostalCuentaExplotacion As String = "")
        Dim resultadosOcr As New List(Of ResultadoOcr)
        ' A zero or negative Filtro is replaced by 10 before it is used to request OCR passes.
        If Filtro <= 0 Then
            Filtro = 10
        End If

        If OtrosResultados IsNot Nothing Then
            ' Caller-supplied readings are reused unless the list is empty or holds a single entry
            ' with no text; in that case the image is read afresh, exactly as when no list is
            ' passed.
            If OtrosResultados.Count = 0 OrElse (OtrosResultados.Count = 1 AndAlso OtrosResultados.Item(0).Texto = Nothing) Then
                resultadosOcr = FactoriaOcr.ProcesarOcrMultiplePaginaDescartarHecho(Imagen, Filtro)
            Else
                resultadosOcr = OtrosResultados
            End If
        Else
            resultadosOcr = FactoriaOcr.ProcesarOcrMultiplePaginaDescartarHecho(Imagen, Filtro)
        End If

        Dim colNumero = New List(Of String)
        Dim colFecha = New List(Of String)
        Dim colTotal = New List(Of String)

        Dim colNumero_Vecesrepetida = New List(Of Integer)
        Dim colFecha_Vecesrepetida = New List(Of Integer)
        Dim colTotal_Vecesrepetida = New List(Of Integer)
        Dim colFiltro = New List(Of Integer)
        Dim colConfianza = New List(Of Double)

        ' Only readings with text are considered, and positions below, including filtroUltimo,
        ' count within this filtered sequence rather than the original list.
        Dim resultadosConTexto = resultadosOcr.Where(Function(f) Not String.IsNullOrEmpty(f.Texto))
        Dim filtroUltimo As Integer = 0
        For Each resultado In resultadosConTexto
            QuararelLog.LogServidor("Filtro" & filtroUltimo.ToString)
            QuararelLog.LogServidor(resultado.Texto)
            ' resultadoPagTotal is passed both as the page-total argument and in the fifth
            ' position. A False return skips the reading entirely, so the parallel lists below
            ' keep exactly one entry per successful parse.
            If ObtenerDatosCompleto(resultado.Texto, resultadoPagTotal, FormatoNumero, FormatoFecha, resultadoPagTotal, CIFProveedor, CIFCuentaExplotacion, CodPostalProveedor, CodPostalCuentaExplotacion) Then
                ' The lists take whatever values Numero, Fecha and Total hold after the parse.
                colNumero.Add(Numero)
                colFecha.Add(Fecha)
                colTotal.Add(Total)
                colFiltro.Add(filtroUltimo)
                ' Tallies repeats: every earlier entry equal to the newest one gains 1, and the
                ' newest gets its own 1, so each count is how many entries from that position
                ' onward share its value. Example: numbers A, A, B give counts 2, 1, 1, so the
                ' first occurrence carries the full tally. The same rule runs separately for date
                ' and total.
                For indCol As Integer = 0 To colNumero.Count - 1
                    If colNumero.Item(indCol) = colNumero.Item(colNumero.Count - 1) Then
                        If indCol < colNumero_Vecesrepetida.Count Then
                            colNumero_Vecesrepetida.Item(indCol) = colNumero_Vecesrepetida.Item(indCol) + 1
                        Else
                            colNumero_Vecesrepetida.Add(1)
                        End If
                    ElseIf indCol >= colNumero_Vecesrepetida.Count Then
                        colNumero_Vecesrepetida.Add(1)
                    End If
                    If colFecha.Item(indCol) = colFecha.Item(colFecha.Count - 1) Then
                        If indCol < colFecha_Vecesrepetida.Count Then
                            colFecha_Vecesrepetida.Item(indCol) = colFecha_Vecesrepetida.Item(indCol) + 1
                        Else
                            colFecha_Vecesrepetida.Add(1)
                        End If
                    ElseIf indCol >= colFecha_Vecesrepetida.Count Then
                        colFecha_Vecesrepetida.Add(1)
                    End If
                    If colTotal.Item(indCol) = colTotal.Item(colTotal.Count - 1) Then
                        If indCol < colTotal_Vecesrepetida.Count Then
                            colTotal_Vecesrepetida.Item(indCol) = colTotal_Vecesrepetida.Item(indCol) + 1
                        Else
                            colTotal_Vecesrepetida.Add(1)
                        End If
                    ElseIf indCol >= colTotal_Vecesrepetida.Count Then
                        colTotal_Vecesrepetida.Add(1)
                    End If
                Next
                ' ElementAtOrDefault re-enumerates the filtered sequence to fetch the current
                ' reading's confidence, keeping colConfianza index-aligned with the tallies.
                colConfianza.Add(resultadosConTexto.ElementAtOrDefault(filtroUltimo).Confianza)
            End If
            filtroUltimo += 1
        Next

        Dim indTotal As Integer = -1
        Dim indNum As Integer = -1
        Dim indFech As Integer = -1

        Dim numVecesRepetidaTotal As Integer = 0
        Dim numVecesRepetidaNum As Integer = 0
        Dim numVecesRepetidaFech As Integer = 0
        Dim ind As Integer = 0

        ' ConfMax stays 0 when nothing parsed, and the selection loop then has no entries to
        ' visit.
        Dim ConfMax As Double
        If colConfianza.Count > 0 Then
            ConfMax = colConfianza.Max
        End If
        Dim indVecesRepetidaNum As Integer = -1
        Dim indVecesRepetidaFech As Integer = -1
        Dim indVecesRepetidaTotal As Integer = -1


        ' Two candidates are tracked per field. indNum, indFech or indTotal is the index with the
        ' highest tally among entries whose confidence equals ConfMax. The indVecesRepetida index
        ' is the last one whose tally beats the best confidence-matched tally found so far. That
        ' threshold rises only in the confidence branch, so until a maximum-confidence entry is
        ' met every index passes the first test.
        For ind = 0 To colNumero_Vecesrepetida.Count - 1
            If numVecesRepetidaNum < colNumero_Vecesrepetida.Item(ind) Then
                indVecesRepetidaNum = ind
            End If
            ' ConfMax is a Double, so IsNothing(ConfMax) is False and the test reduces to a higher
            ' tally plus confidence equal to the maximum; And evaluates all three operands.
            ' Example: tallies 2, 1, 1 with confidences 0.90, 0.95, 0.80 give indNum = 1 and
            ' indVecesRepetidaNum = 1, so entry 1 is chosen.
            If Not IsNothing(ConfMax) And numVecesRepetidaNum < colNumero_Vecesrepetida.Item(ind) And ConfMax = colConfianza(ind) Then
                indNum = ind
                numVecesRepetidaNum = colNumero_Vecesrepetida.Item(ind)
            End If

            If numVecesRepetidaFech < colFecha_Vecesrepetida.Item(ind) Then
                indVecesRepetidaFech = ind
            End If
            If Not IsNothing(ConfMax) And numVecesRepetidaFech < colFecha_Vecesrepetida.Item(ind) And ConfMax = colConfianza(ind) Then
                indFech = ind
                numVecesRepetidaFech = colFecha_Vecesrepetida.Item(ind)
            End If

            If numVecesRepetidaTotal < colTotal_Vecesrepetida.Item(ind) Then
                indVecesRepetidaTotal = ind
            End If
            If Not IsNothing(ConfMax) And numVecesRepetidaTotal < colTotal_Vecesrepetida.Item(ind) And ConfMax = colConfianza(ind) Then
                indTotal = ind
                numVecesRepetidaTotal = colTotal_Vecesrepetida.Item(ind)
            End If
        Next
        Dim filtroIndice As Integer = 0
        Dim filtroMasVecesRepetido As Integer = 0
        ' The confidence-matched choice wins unless it lies before the repeat-based candidate, in
        ' which case that candidate is used. filtroIndice starts from the number's winner and is
        ' replaced by the date or total winner only when that tally is strictly higher. When both
        ' indices are -1, Numero is not reassigned here.
        If colNumero.Count > 0 And indNum <> -1 And indNum >= indVecesRepetidaNum Then
            Numero = colNumero.Item(indNum)
            filtroIndice = indNum
            filtroMasVecesRepetido = colNumero_Vecesrepetida.Item(indNum)
        ElseIf Not indVecesRepetidaNum = -1 Then
            Numero = colNumero.Item(indVecesRepetidaNum)
            filtroIndice = indVecesRepetidaNum
            filtroMasVecesRepetido = colNumero_Vecesrepetida.Item(indVecesRepetidaNum)
        End If
        If colFecha.Count > 0 And indFech <> -1 And indFech >= indVecesRepetidaFech Then
            Fecha = colFecha.Item(indFech)
            If filtroMasVecesRepetido < colFecha_Vecesrepetida.Item(indFech) Then
                filtroIndice = indFech
                filtroMasVecesRepetido = colFecha_Vecesrepetida.Item(indFech)
            End If
        ElseIf Not indVecesRepetidaFech = -1 Then
            Fecha = colFecha.Item(indVecesRepetidaFech)
            If filtroMasVecesRepetido < colFecha_Vecesrepetida.Item(indVecesRepetidaFech) Then
                filtroIndice = indVecesRepetidaFech
                filtroMasVecesRepetido = colFecha_Vecesrepetida.Item(indVecesRepetidaFech)
            End If
        End If
        ' Total does not update filtroMasVecesRepetido because no later field compares against it.
        If colTotal.Count > 0 And indTotal <> -1 And indTotal >= indVecesRepetidaTotal Then
            Total = colTotal.Item(indTotal)
            If filtroMasVecesRepetido < colTotal_Vecesrepetida.Item(indTotal) Then
                filtroIndice = indTotal
            End If
        ElseIf Not indVecesRepetidaTotal = -1 Then
            Total = colTotal.Item(indVecesRepetidaTotal)
            If filtroMasVecesRepetido < colTotal_Vecesrepetida.Item(indVecesRepetidaTotal) Then
                filtroIndice = indVecesRepetidaTotal
            End If
        End If
        ' Filtro becomes the position of the winning reading within the readings with text, and
        ' position 0 is stored as 8. With no successful parse, Filtro keeps its entry value, after
        ' non-positive values were replaced by 10.
        If colFiltro.Count > 0 Then
            Filtro = colFiltro.Item(filtroIndice)
            If Filtro = 0 Then
                Filtro = 8
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads one invoice image through a provider template. Each page's template rectangles are
    ''' cropped and OCRed, and the texts are written into the zones' data. Number, date and total
    ''' are parsed and, when needed, re-read by ObtenerMejorResultado. Returns True only when few
    ''' zones stayed empty, a number and a date were read, and the invoice check reports no problem.
    ''' resultado receives every OCR result gathered across pages, and plantillaProveedor receives
    ''' the loaded template.
    ''' </summary>
    Private Function ComprobarDatosOCR(ByRef resultado As List(Of ResultadoOcr), ByRef plantillaProveedor As CPlantillaOCRSinInterfaz, rutaPlantilla As String, rutaFactura As String, NTipoDocumento As CTipoDocumento, NProveedor As CProveedor, periodo As String) As Boolean
        Dim ColResultadoOcr As List(Of ResultadoOcr) = Nothing
        plantillaProveedor = New CPlantillaOCRSinInterfaz(rutaPlantilla, NTipoDocumento, NProveedor)
        plantillaProveedor.CargarPlantillaSinInterfaz()
        ' The loaded template's provider is swapped for the entry in Proveedores.ArrayProveedores
        ' with the same NIF, so FactPagTotal and the formats read below come from that entry; with
        ' no match the template keeps its own.
        For Each prov As CProveedor In Proveedores.ArrayProveedores
            If plantillaProveedor.Proveedor.NIF = prov.NIF Then
                plantillaProveedor.Proveedor = prov
                Exit For
            End If
        Next
        Dim pagActual As Integer
        pagActual = 1
        Dim zonasLeidas As Integer = 0
        Dim cont As Integer = 0
        Dim contNumFactLeida As Integer = -1
        Dim numfactLeidoOCR As String = String.Empty
        Dim imagenFactura As New Bitmap(rutaFactura)
        Dim imgfactura As New List(Of Bitmap)

        Dim ColFiltros As New List(Of List(Of ResultadoOcr))
        Dim numPaginas As Integer = imagenFactura.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)
        ' Each frame of the image is copied into its own bitmap, so imgfactura(pagActual - 1)
        ' holds that page whatever frame of imagenFactura is active.
        For indPag = 0 To numPaginas - 1

            imagenFactura.SelectActiveFrame(
              System.Drawing.Imaging.FrameDimension.Page,
              indPag)
            ' The streams are left open because an image made by Image.FromStream needs its stream
            ' for as long as the image is used.
            Dim memStream As New MemoryStream()
            imagenFactura.Save(memStream, System.Drawing.Imaging.ImageFormat.Tiff)
            imgfactura.Add(Image.FromStream(memStream))
        Next
        Try
            ' zonasLeidas is a cursor into Zonas and pagActual is the page being matched. A zone
            ' at the cursor that is Nothing or belongs to another page only moves the cursor on by
            ' one. pagActual advances only after a page has been read, so zone entries must be
            ' grouped in page order for each page to be reached.
            While zonasLeidas < plantillaProveedor.Zonas.Length
                Dim num_zonas_en_pagina As Integer
                If Not IsNothing(plantillaProveedor.Zonas(zonasLeidas)) AndAlso pagActual = plantillaProveedor.Zonas(zonasLeidas).Pagina Then

                    Dim Lbmps = New List(Of Bitmap)
                    Dim LFiltros = New List(Of OCRMultiple.RelacionConjuntoFiltrosEstandar)
                    Dim rect As System.Drawing.Rectangle

                    ' Every rectangle listed for the current page is cropped, not just the zone at
                    ' the cursor. Each crop gets the Indeterminado filter, and Lbmps keeps the
                    ' crops in the same order as the OCR results, so one index reaches both.
                    Dim lzona As List(Of Rectangle) = plantillaProveedor.LZonasPlaV4Pagina(pagActual - 1).ZonasSobreImagen

                    For ind = 0 To plantillaProveedor.LZonasPlaV4Pagina(pagActual - 1).ZonasSobreImagen.Count - 1
                        rect = New System.Drawing.Rectangle(lzona.Item(ind).X, lzona.Item(ind).Y, lzona.Item(ind).Width, lzona.Item(ind).Height)
                        ' Bitmap.Clone throws when the rectangle exceeds the page bounds, and the
                        ' outer Catch then returns False.
                        Dim CloneBmp As Bitmap = imgfactura(pagActual - 1).Clone(rect, imgfactura(pagActual - 1).PixelFormat)
                        Lbmps.Add(CloneBmp)
                        LFiltros.Add(OCRMultiple.RelacionConjuntoFiltrosEstandar.Indeterminado)
                    Next

                    resultado = (FactoriaOcr.ProcesarOcrListaBMPConFiltros(Lbmps, LFiltros, ColFiltros))

                    ' The first page's list itself becomes ColResultadoOcr, and later pages'
                    ' results are appended to it, so it ends up holding every page's results in
                    ' page order.
                    If IsNothing(ColResultadoOcr) Then
                        ColResultadoOcr = resultado
                    Else
                        For Each itemOcr In resultado
                            ColResultadoOcr.Add(itemOcr)
                        Next
                    End If
                    num_zonas_en_pagina = 0

                    ' Walks the remaining zone entries from the cursor. Only entries whose Pagina
                    ' equals pagActual receive OCR text, while a Período Liq. zone gets periodo
                    ' whatever its page.
                    For ind = zonasLeidas To plantillaProveedor.Zonas.Length - 1
                        Dim cntrlImagen As New CntrlEditImaging
                        Dim nPlantillaOcr As New CPlantillaOCR(cntrlImagen, rutaPlantilla, NTipoDocumento, plantillaProveedor.Proveedor)
                        nPlantillaOcr.m_Zonas = plantillaProveedor.Zonas
                        Dim nZona As CZona
                        If Not IsNothing(plantillaProveedor.Zonas(ind)) Then
                            nZona = New CZona(nPlantillaOcr, ind, plantillaProveedor.Zonas(ind).Tipo, plantillaProveedor.Zonas(ind).Dato)
                            ' nZona ends up as nPlantillaOcr.Zonas(ind); the object built on the
                            ' line above is not kept.
                            nZona = nPlantillaOcr.Zonas(ind)
                            If Not IsNothing(nZona) Then
                                If nZona.Pagina = pagActual Then
                                    ' OrdOCR is the zone's position among this page's crops and
                                    ' indexes both resultado and Lbmps, so it must be below
                                    ' resultado.Count.
                                    Dim zonaOcr As Integer = nZona.OrdOCR
                                    nZona.Dato.ponerValor(resultado(zonaOcr).Texto, CDatoFactura.ETipoIntroduccion.OCR)
                                    Dim resultadoPagTotal As Integer = 1
                                    ' Sets the number of pages to total over. FactPagTotal "1"
                                    ' gives 1, and empty or "-1" asks FactoriaOcr for the page
                                    ' count of the file. Any other text is parsed, and
                                    ' Integer.TryParse leaves 0 when it is not a number: "3" gives
                                    ' 3, "abc" gives 0.
                                    If plantillaProveedor.Proveedor.FactPagTotal = "1" Then
                                        resultadoPagTotal = 1
                                    ElseIf String.IsNullOrEmpty(plantillaProveedor.Proveedor.FactPagTotal) OrElse plantillaProveedor.Proveedor.FactPagTotal = "-1" Then
                                        resultadoPagTotal = FactoriaOcr.GetPageToImagefile(rutaFactura)
                                    Else
                                        Try
                                            Integer.TryParse(plantillaProveedor.Proveedor.FactPagTotal, resultadoPagTotal)
                                        Catch ex As Exception
                                            resultadoPagTotal = 1
                                        End Try
                                    End If

                                    ' The type label selects the field. Number and date zones
                                    ' become the template's DatoNumero or DatoFecha and take the
                                    ' provider's format when the zone has none. ObtenerDatosOCR
                                    ' takes the date format third and the number format fourth,
                                    ' matching how ObtenerMejorResultado calls it.
                                    If nZona.Dato.Tipo.Texto = "Nº Doc." Then
                                        Dim resultadoHechos As Boolean = False
                                        plantillaProveedor.NumeroFactLeidoOCR = resultado(zonaOcr).Texto
                                        plantillaProveedor.DatoNumero = nZona.Dato
                                        If plantillaProveedor.DatoNumero.Formato = "" Then
                                            plantillaProveedor.DatoNumero.m_Formato = plantillaProveedor.Proveedor.FactFormatoNumero
                                        End If
                                        If Not String.IsNullOrEmpty(resultado(zonaOcr).Texto) Then
                                            resultadoHechos = plantillaProveedor.ObtenerDatosOCR(plantillaProveedor.NumeroFactLeidoOCR, resultadoPagTotal, "", plantillaProveedor.DatoNumero.Formato)
                                        End If

                                        ' An empty reading or a failed parse triggers the
                                        ' multi-pass re-read of the same crop.
                                        If String.IsNullOrEmpty(resultado(zonaOcr).Texto) Or Not resultadoHechos Then
                                            ObtenerMejorResultado(plantillaProveedor, nZona, Lbmps(zonaOcr), resultadoPagTotal, plantillaProveedor.DatoNumero.Formato, "")
                                        End If
                                    ElseIf nZona.Dato.Tipo.Texto = "Fecha" Then
                                        Dim resultadoHechos As Boolean = False
                                        plantillaProveedor.DatoFecha = nZona.Dato
                                        If plantillaProveedor.DatoFecha.Formato = "" Then
                                            plantillaProveedor.DatoFecha.m_Formato = plantillaProveedor.Proveedor.FactFormatoFecha
                                        End If


                                        If Not String.IsNullOrEmpty(resultado(zonaOcr).Texto) Then
                                            resultadoHechos = plantillaProveedor.ObtenerDatosOCR(resultado(zonaOcr).Texto, resultadoPagTotal, plantillaProveedor.DatoFecha.Formato, "")
                                        End If
                                        If String.IsNullOrEmpty(resultado(zonaOcr).Texto) Or Not resultadoHechos Then
                                            ObtenerMejorResultado(plantillaProveedor, nZona, Lbmps(zonaOcr), resultadoPagTotal, "", plantillaProveedor.DatoFecha.Formato)
                                        End If
                                    ElseIf nZona.Dato.Tipo.Texto = "Total" Then
                                        Dim resultadoHechos As Boolean = False
                                        If Not String.IsNullOrEmpty(resultado(zonaOcr).Texto) Then
                                            resultadoHechos = plantillaProveedor.ObtenerDatosOCR(resultado(zonaOcr).Texto, resultadoPagTotal, "", "")
                                        End If
                                        If String.IsNullOrEmpty(resultado(zonaOcr).Texto) Or Not resultadoHechos Then
                                            ObtenerMejorResultado(plantillaProveedor, nZona, Lbmps(zonaOcr), resultadoPagTotal, "", "")
                                        End If
                                    End If
                                    ' cont counts zones on this page whose value is still empty
                                    ' after parsing and any re-read, and it drives the acceptance
                                    ' threshold after the loop.
                                    If nZona.Dato.Valor.ToString = "" Then
                                        cont = cont + 1

                                    End If
                                    QuararelLog.LogServidor("Leido: " & resultado(zonaOcr).Texto)
                                ElseIf nZona.Pagina = -1 Then
                                    zonasLeidas = zonasLeidas + 1
                                End If
                                If nZona.Dato.Tipo.Texto = "Período Liq." Then
                                    nZona.Dato.ponerValor(periodo, CDatoFactura.ETipoIntroduccion.OCR)
                                End If
                            End If
                            num_zonas_en_pagina = num_zonas_en_pagina + 1
                        End If
                    Next
                    pagActual = pagActual + 1
                    ' zonasLeidas moves past as many Zonas entries as crops were read on this page.
                    zonasLeidas = zonasLeidas + resultado.Count
                Else
                    ' The zone at the cursor is Nothing or on a different page, so the cursor
                    ' steps past it without reading.
                    zonasLeidas = zonasLeidas + 1
                End If
            End While
        Catch ex As Exception
            ' On any failure the page bitmaps and the source image are disposed and the message is
            ' kept in m_UltimaExcepcion. resultado gets whatever results were gathered before the
            ' error.
            QuararelLog.LogServidor(ex.ToString)
            m_UltimaExcepcion = ex.Message
            For Each img In imgfactura
                img.Dispose()
            Next
            imgfactura = Nothing
            imagenFactura.Dispose()
            resultado = ColResultadoOcr
            Return False
        End Try

        resultado = ColResultadoOcr

        ' Less than a fifth of the zones passed may stay empty: with zonasLeidas = 10 the limit is
        ' 2.0, so cont must be 0 or 1.
        Dim totalDatosAReconocer As Double = Math.Round(zonasLeidas * 0.2, 2)

        ' Both the OCR text of the invoice number and a non-empty date value are required, or the
        ' method returns False.
        If cont < totalDatosAReconocer AndAlso
            Not IsNothing(plantillaProveedor.NumeroFactLeidoOCR) AndAlso
            Not String.IsNullOrEmpty(plantillaProveedor.NumeroFactLeidoOCR) AndAlso
            Not IsNothing(plantillaProveedor.DatoFecha) AndAlso
            Not IsNothing(plantillaProveedor.DatoFecha.Valor) AndAlso
            Not String.IsNullOrEmpty(plantillaProveedor.DatoFecha.Valor.ToString) Then
            Dim pasoTodoBien As Boolean = True
            ' A template without DatoNumero fails. When DatoNumero has a value, the date must pass
            ' IsDate and ComprobarFactura(True, False) must return 0 or less. When that value is
            ' Nothing, those checks are skipped and the result is True.
            If IsNothing(plantillaProveedor.DatoNumero) = False Then
                If IsNothing(plantillaProveedor.DatoNumero.Valor) = False Then
                    If IsNothing(plantillaProveedor.DatoFecha.Valor) OrElse Not IsDate(plantillaProveedor.DatoFecha.Valor) Then
                        pasoTodoBien = False
                    End If
                    Dim estadoComprobacion As Integer = 0
                    estadoComprobacion = plantillaProveedor.ColDatos.ComprobarFactura(True, False)
                    If estadoComprobacion > 0 Then
                        pasoTodoBien = False
                    End If


                End If
            Else
                pasoTodoBien = False
            End If
            If pasoTodoBien = False Then
                For Each img In imgfactura
                    img.Dispose()
                Next
                imgfactura = Nothing
                imagenFactura.Dispose()
                Return False
            Else
                imgfactura = Nothing
                imagenFactura.Dispose()
                Return True
            End If


        End If
        imgfactura = Nothing
        imagenFactura.Dispose()


        Return False
    End Function
    ''' <summary>
    ''' Re-reads one zone's crop with several OCR passes and keeps the most credible value in
    ''' zona.Dato. Each reading that ObtenerDatosOCR accepts contributes the value zona.Dato holds
    ''' afterwards. Values are tallied, and each position keeps the highest confidence among its
    ''' matches. Example: A at 0.80, B at 0.90, A at 0.85 give tallies 2, 1, 1 and confidences 0.85,
    ''' 0.90, 0.85. Only position 1 matches the maximum 0.90, so B is written. If no reading parses,
    ''' nothing is written here.
    ''' </summary>
    Private Sub ObtenerMejorResultado(plantillaProveedor As CPlantillaOCRSinInterfaz, ByRef zona As CZona, Imagen As Bitmap, resultadoPagTotal As Integer, FormatoNumero As String, FormatoFecha As String)
        Dim resultado As List(Of ResultadoOcr)

        resultado = FactoriaOcr.ProcesarOcrMultiple(Imagen)
        Dim colValoresLeidos = New List(Of String)
        Dim colVecesRepetida = New List(Of Integer)
        Dim colConfianza = New List(Of Double)
        ' posicion counts within the filtered sequence, which ElementAtOrDefault re-enumerates to
        ' fetch each reading's confidence.
        Dim resultadosConTexto = resultado.Where(Function(f) Not String.IsNullOrEmpty(f.Texto))
        Dim posicion As Integer = 0
        For Each result In resultadosConTexto
            QuararelLog.LogServidor(result.Texto)
            ' The date format goes third and the number format fourth, the reverse of this
            ' method's parameter order.
            If plantillaProveedor.ObtenerDatosOCR(result.Texto, resultadoPagTotal, FormatoFecha, FormatoNumero) Then
                colValoresLeidos.Add(zona.Dato.Valor.ToString)
                Dim ind = 0
                For Each Valor In colValoresLeidos
                    If Valor = colValoresLeidos(colValoresLeidos.Count - 1) Then
                        If ind < colVecesRepetida.Count Then
                            colVecesRepetida.Item(ind) = colVecesRepetida.Item(ind) + 1
                        Else
                            colVecesRepetida.Add(1)
                        End If
                        If ind < colConfianza.Count AndAlso colConfianza.Item(ind) < resultadosConTexto.ElementAtOrDefault(posicion).Confianza Then
                            colConfianza.Item(ind) = resultadosConTexto.ElementAtOrDefault(posicion).Confianza
                        ElseIf ind >= colConfianza.Count Then
                            colConfianza.Add(resultadosConTexto.ElementAtOrDefault(posicion).Confianza)
                        End If
                    End If
                    ind = ind + 1
                Next Valor
            End If
            posicion = posicion + 1
        Next 'result
        If colConfianza.Count > 0 Then
            Dim indice As Integer = 0
            Dim maxVeces As Integer = 0
            Dim ind As Integer = 0
            ' The winner is the position with the highest tally among those whose stored
            ' confidence equals the overall maximum. Since the maximum comes from the list, at
            ' least one position qualifies, and ties keep the earliest.
            Dim ConfMax As Double = colConfianza.Max
            For Each vez In colVecesRepetida
                If maxVeces < vez And ConfMax = colConfianza(ind) Then
                    indice = ind
                    maxVeces = vez
                End If
                ind = ind + 1
            Next
            ' cambiarValor replaces whatever value the last parse left with the chosen one.
            zona.Dato.cambiarValor(colValoresLeidos(indice), CDatoFactura.ETipoIntroduccion.OCR)
        End If
    End Sub

    ''' <summary>
    ''' The status code is ignored; clearing waitFlag is the only effect.
    ''' </summary>
    Private Sub finalizadoOcr(ByVal CodigoEstado As Integer)
        waitFlag = False
    End Sub

    ''' <summary>
    ''' Método que nos muestra el Formulario de Proceso de Facturas, de la aplicación DigiFactIn
    ''' </summary>
    ''' <param name="CarpetaProcesar">Ruta donde guardará los ficheros a procesar.</param>
    ''' <param name="TipoFactura">Coleccion de tipos de Documento que buscará el producto DigiFactIn.</param>
    ''' <param name="Proveedores">Coleccion de Proveedores conocidos por el producto DigiFactIn</param>
    ''' <param name="CuentasExplotacion">Coleccion de Cuentas de Explotación que se utilizarán en el producto DigiFactIn</param>
    ''' <returns>Nos devuelve si se ha realizado con éxito la carga del formulario.</returns>
    ''' <remarks>Es este Fuincion es necesario la licencia DigiFactIn o bien DigiFactInp</remarks>
    Public Function MostrarFormProcesarFacturas(ByVal CarpetaProcesar As String, _
                                         ByVal TipoFactura As ColTiposDocumentos,
                                         ByVal Proveedores As ColProveedores,
                                         ByVal CuentasExplotacion As ColCuentasExplotacion) As Boolean
        ' The product-name and shutdown checks sit outside Try, so these early returns do not run
        ' the Finally that clears CuentaSesion.
        If nombreProducto <> "DigiFactIn" Then
            m_UltimaExcepcion = Excepciones(14)
            Return False
        End If
        ' Si se estaba cerrando la APP DigiFactIn, no arrancamos otra sesión
        If SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            Return False
        End If
        Try
            ' From here on every Return, including the licence-level return, runs the Finally that
            ' clears CuentaSesion.
            m_UltimaExcepcion = ""

            'Chequeamos licencia
            If Not LicenciaCorrecta() Then
                m_UltimaExcepcion = Excepciones(8)
                Return False
            End If

            'Chequeamos nivelLicencia 8 (DigiFactInp)    
            If NivelLicencia >= 0 AndAlso NivelLicencia <= 8 Then
                ' Licence levels 0 to 8 stop here: the message from Excepciones(14) is stored, but
                ' the function reports True without starting the processing thread.
                m_UltimaExcepcion = Excepciones(14)
                Return True
            End If


            ' hayCuentas is set when at least one non-null account has a name or a NIF. Otherwise
            ' the configuration must already define an account, or the call fails with
            ' Excepciones(1).
            Dim hayCuentas As Boolean = False
            If CuentasExplotacion IsNot Nothing Then
                If CuentasExplotacion.Count > 0 Then
                    For Each Cuenta As CCuentaExplotacion In CuentasExplotacion
                        If Cuenta IsNot Nothing Then
                            If Not String.IsNullOrEmpty(Cuenta.Nombre) OrElse Not String.IsNullOrEmpty(Cuenta.NIF) Then
                                hayCuentas = True
                            End If
                        End If
                    Next
                End If
            End If

            If Not hayCuentas Then
                If M_Utilidades.ChequearSiTieneCuentaExplotacion = False Then
                    m_UltimaExcepcion = Excepciones(1)
                    Return False
                End If
            Else
                'Recogemos las cuentas explotacion que hubiera en el config
                'Si ya hubiera previamente cuentas definidas en el fichero de config
                'sustituimos el nombre por el definido en el fichero

                If m_CuentasExplotacion Is Nothing Then
                    ' Configured accounts are loaded on first use. On later calls, configured
                    ' accounts missing from the session collection by both NIF and name are added.
                    m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                Else
                    Dim ColCEconConfig As ColCuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                    'Comprobamos las cuentas que hay en config y que no haya en la colecion, las añadimos
                    For Each CE As CCuentaExplotacion In ColCEconConfig
                        If Not m_CuentasExplotacion.Contains(CE.NIF) _
                        AndAlso Not M_Utilidades.ColeccionContieneCuentaExplotacionConNombre(m_CuentasExplotacion, CE.Nombre) Then
                            m_CuentasExplotacion.Add(CE)
                        End If
                    Next
                End If
                ' Each passed account then updates the session entry with the same NIF (name,
                ' city, address and postal code) or is added. The merged collection is saved back
                ' through GuardarCuentasExplotacion.
                For Each CE As CCuentaExplotacion In CuentasExplotacion
                    Dim CEAcambiar = m_CuentasExplotacion.Item(CE.NIF)
                    If CEAcambiar Is Nothing Then
                        m_CuentasExplotacion.Add(CE)
                    Else
                        CEAcambiar.Nombre = CE.Nombre
                        CEAcambiar.Ciudad = CE.Ciudad
                        CEAcambiar.Direccion = CE.Direccion
                        CEAcambiar.codPostal = CE.codPostal
                    End If
                Next

                M_Utilidades.GuardarCuentasExplotacion(m_CuentasExplotacion)
                'Si sólo hay una cuenta la definimos para toda la sesión
                If CuentasExplotacion.Count = 1 Then
                    ' With exactly one passed account, that account becomes CuentaSesion for this
                    ' call, and the Finally clears it when the call ends.
                    CuentaSesion = CuentasExplotacion.Item(0)
                End If
            End If

            Dim EnvioLista As Object
            ' HiloProcesarFactura receives the folder, document types and providers, packed in
            ' this order in an object array.
            EnvioLista = New Object() {CarpetaProcesar, TipoFactura, Proveedores}
            Dim hilo As New Thread(New ParameterizedThreadStart(AddressOf HiloProcesarFactura))
            hilo.IsBackground = True
            ' The worker runs in a single-threaded apartment, as Windows Forms UI and COM
            ' components require. Join blocks the caller until the worker ends, so the function
            ' returns only after processing. Exceptions raised inside the worker are not caught by
            ' this Try.
            hilo.SetApartmentState(ApartmentState.STA)
            hilo.Start(EnvioLista)
            hilo.Join()

        Catch ex As Exception
            m_UltimaExcepcion = ex.Message

            Return False
        Finally
            ' Borramos el valor que hubiera en el entorno 
            CuentaSesion = Nothing
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Método que nos muestra el Formulario de Proceso de Facturas, de la aplicación DigiFactIn
    ''' </summary>
    ''' <param name="CarpetaProcesar">Ruta donde guardará los ficheros a procesar.</param>
    ''' <param name="TipoFactura">Coleccion de tipos de Documento que buscará el producto DigiFactIn.</param>
    ''' <param name="Proveedores">Coleccion de Proveedores conocidos por el producto DigiFactIn</param>
    ''' <param name="CuentaExplotacion">Cuenta de Explotación que se utilizará en la sesión del producto DigiFactIn</param>
    ''' <returns>Nos devuelve si se ha realizado con éxito la carga del formulario.</returns>
    ''' <remarks>Es este Fuincion es necesario la licencia DigiFactIn o bien DigiFactInp</remarks>
    Public Function MostrarFormProcesarFacturas(ByVal CarpetaProcesar As String, _
                                         ByVal TipoFactura As ColTiposDocumentos,
                                         ByVal Proveedores As ColProveedores,
                                         ByVal CuentaExplotacion As CCuentaExplotacion) As Boolean
        If nombreProducto <> "DigiFactIn" Then
            m_UltimaExcepcion = Excepciones(14)
            Return False
        End If
        ' Si se estaba cerrando la APP DigiFactIn, no arrancamos otra sesión
        If SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            Return False
        End If
        Try
            m_UltimaExcepcion = ""

            'Chequeamos licencia
            If Not LicenciaCorrecta() Then
                m_UltimaExcepcion = Excepciones(8)
                Return False
            End If

            'Chequeamos nivelLicencia 8 (DigiFactInp)
            If NivelLicencia >= 0 AndAlso NivelLicencia <= 8 Then
                m_UltimaExcepcion = Excepciones(14)
                Return True
            End If


            ' ComprobacionCuentaExplotacion decides whether the single account is usable; on False
            ' this returns without setting a message here.
            If Not ComprobacionCuentaExplotacion(CuentaExplotacion) Then
                Return False
            End If
            Dim EnvioLista As Object
            ' Same packing and synchronous STA run as in the overload taking a collection of
            ' accounts.
            EnvioLista = New Object() {CarpetaProcesar, TipoFactura, Proveedores}
            Dim hilo As New Thread(New ParameterizedThreadStart(AddressOf HiloProcesarFactura))
            hilo.IsBackground = True
            hilo.SetApartmentState(ApartmentState.STA)
            hilo.Start(EnvioLista)
            hilo.Join()

        Catch ex As Exception
            m_UltimaExcepcion = ex.Message

            Return False
        Finally
            ' Borramos el valor que hubiera en el entorno 
            CuentaSesion = Nothing
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Función que nos mostrará el Form de ProcesarFacturas del producto DigiFactIn
    ''' </summary>
    ''' <returns>Nos devolverá si se ha realizado sin problemas, la carga del formulario.</returns>
    ''' <remarks>Es necesaria la licencia de DigiFactIn o bien DigiFactInp.</remarks>
    Public Function MostrarFormProcesarFacturas() As Boolean Implements _CUserFact.MostrarFormProcesarFacturas
        If nombreProducto <> "DigiFactIn" Then
            m_UltimaExcepcion = Excepciones(14)
            Return False
        End If
        ' Si se estab cerrando la APP DigiFactIn, no arrancamos otra sesión
        If SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            Return False
        End If
        Try
            m_UltimaExcepcion = ""

            'Chequeamos licencia
            If Not LicenciaCorrecta() Then
                m_UltimaExcepcion = Excepciones(8)
                Return False
            End If

            'Chequeamos nivelLicencia 8 (DigiFactInp)
            If NivelLicencia >= 0 AndAlso NivelLicencia <= 8 Then
                m_UltimaExcepcion = Excepciones(14)
                Return True
            End If

            ' Without parameters, only the accounts already configured are checked. No account
            ' merge happens, and CuentaSesion is left untouched because this overload has no
            ' Finally.
            If M_Utilidades.ChequearSiTieneCuentaExplotacion = False Then
                m_UltimaExcepcion = Excepciones(1)
                Return False
            End If
            Dim hilo As New Thread(New ParameterizedThreadStart(AddressOf HiloProcesarFactura))
            hilo.IsBackground = True
            hilo.SetApartmentState(ApartmentState.STA)
            ' Nothing is passed as the thread argument, so HiloProcesarFactura gets no folder,
            ' types or providers from this call.
            hilo.Start(Nothing)
            hilo.Join()

        Catch ex As Exception
            m_UltimaExcepcion = ex.Message

            Return False
        End Try
        Return True
    End Function

End Class
End Namespace
