' Wraps one form-recognizer result model, given to the constructor, and turns it into output for
' COM clients: tab-separated text dumps of invoice lines, key-value pairs, tables, paragraphs and
' pages; HTML pages of absolutely positioned paragraphs, lines or words; and text or rectangles
' found by position or by exact word. Geometry goes from each element's bounding polygon through
' the rectangle helpers into System.Drawing rectangles, which both the HTML writers and the search
' methods use. Most methods report through the shared IsResultOK and MensajeError properties
' instead of throwing. A caller should read IsResultOK right after each call, because the next
' call overwrites it.
Imports ObmezaFormRecognizerNETF
Imports FormRecognizerJsonPaginas
Imports FormRecognizerJsonParrafos
Imports FormRecognizerJsonTables
Imports System.Drawing

''' <summary>
''' ComClass builds the COM class and event interfaces from the public members, so renaming or
''' changing a public signature changes what COM clients see.
''' </summary>
<ComClass(obmezaQuery.ClassId, obmezaQuery.InterfaceId, obmezaQuery.EventsId)>
Public Class obmezaQuery
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Friend Const ClassId As String = "E080ADA4-FC5E-4E52-B113-F1EB3B61A5BC"
    Friend Const InterfaceId As String = "7B549F6F-ADFC-410A-9DA8-457BD000597D"
    Friend Const EventsId As String = "741A8DFC-3F99-4710-A8DD-7C9EBFE89973"
#End Region
#Region "Atributos de la clase"
    ''' <summary>
    ''' Set only by the constructor and read by every method; no method replaces it.
    ''' </summary>
    Private _ResultadoDatos As ObmezaFormRecognizerModel
    ''' <summary>
    ''' Declared but not assigned anywhere; the outcome flag callers read is IsResultOK.
    ''' </summary>
    Private _ResultadoError As Boolean
    ''' <summary>
    ''' Shared outcome flag. Each call that sets it overwrites the result of the previous call.
    ''' </summary>
    Public Property IsResultOK As Boolean
    ''' <summary>
    ''' Written only when an exception is caught and never cleared on success, so it can still hold
    ''' an older call's message after a successful call.
    ''' </summary>
    Public Property MensajeError As String
#End Region
#Region "Constructores"
    ''' <summary>
    ''' Nothing is checked here. A Nothing model is stored as is, and later calls then either return
    ''' early or fail, depending on the method.
    ''' </summary>
    Public Sub New(ResultadoJsonOCR As ObmezaFormRecognizerModel)
        _ResultadoDatos = ResultadoJsonOCR
    End Sub
#End Region
#Region "Methods"


    ''' <summary>
    ''' Returns the Content of each paragraph in model order. On an exception it returns Nothing
    ''' rather than a partial list, so callers must test IsResultOK or check for Nothing.
    ''' </summary>
    Public Function TodasLosParrafos() As List(Of String)
        Dim lstrParrafos As New List(Of String)
        Try
            For Each parraf In _ResultadoDatos.FormRecognizerJsonParrafos
                lstrParrafos.Add(parraf.Content)
            Next
            IsResultOK = True
        Catch ex As Exception
            MensajeError = ex.Message
            lstrParrafos = Nothing
            IsResultOK = False
        End Try
        Return lstrParrafos
    End Function


    ''' <summary>
    ''' Public entry that formats the stored model as an invoice line-item table.
    ''' </summary>
    Public Function ConvertirDatosFacturaToStringConceptos() As String
        Return ConvertirLineasDetalleTablasToString(_ResultadoDatos)
    End Function
    ''' <summary>
    ''' Builds a header of eight tab-separated column names and then one row per line item in the
    ''' same field order. Each row ends in CRLF plus an extra CR. A Nothing model returns an empty
    ''' string and leaves IsResultOK unchanged, while an exception returns Nothing.
    ''' </summary>
    Private Function ConvertirLineasDetalleTablasToString(datosFacturaFormRecognizer As ObmezaFormRecognizerModel) As String
        Dim result As String = ""
        Try

            If datosFacturaFormRecognizer Is Nothing Then Return result

            result = "Cod. Producto" + vbTab +
                     "Fecha" + vbTab +
                     "Description" + vbTab +
                     "Cantidad" + vbTab +
                     "Unidades" + vbTab +
                     "Precio Unitario" + vbTab +
                     "IVA" + vbTab +
                     "Total" + vbCrLf + vbCrLf

            ' The concatenation uses &, so field values of any type are turned into text.
            For Each linea As ObmezaFormRecognizerModel.LineItem In datosFacturaFormRecognizer.Lines
                result = result & linea.Codigo & vbTab & linea.Fecha & vbTab & linea.Descripcion & vbTab &
                          linea.Cantidad & vbTab & linea.Unidades & vbTab & linea.ImporteUnitario & vbTab &
                          linea.ImporteIva & vbTab & linea.Total & vbCrLf & vbCr
            Next
            result += vbCrLf & vbCr
            IsResultOK = True
        Catch ex As Exception
            MensajeError = ex.Message
            result = Nothing
            IsResultOK = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Public entry for the full diagnostic dump of the stored model.
    ''' </summary>
    Public Function ConvertirDatosFacturaToStringEstructurado() As String
        Return ConvertirFormRecognizeToString(_ResultadoDatos)
    End Function
    ''' <summary>
    ''' Appends the sections in a fixed order: line items, key-value pairs, each table as a grid,
    ''' paragraphs with their role, then each page with its lines and words. Any exception discards
    ''' the whole text and returns Nothing, so one bad element empties the entire dump.
    ''' </summary>
    Private Function ConvertirFormRecognizeToString(datosFacturaFormRecognizer As ObmezaFormRecognizerModel) As String
        Dim result As String = ""
        Try

            If datosFacturaFormRecognizer Is Nothing Then Return result

            result += "ProductCode" + vbTab +
                      "Date" + vbTab +
                      "Description" + vbTab +
                      "Quantity" + vbTab +
                      "Unit" + vbTab +
                      "UnitPrice" + vbTab +
                      "Tax" + vbTab +
                      "Amount" + vbTab +
                      "Description" & vbTab &
                      "lINEA" + vbCrLf + vbCrLf

            For Each linea As ObmezaFormRecognizerModel.LineItem In datosFacturaFormRecognizer.Lines
                result = result & linea.Codigo & vbTab & linea.Fecha & vbTab & linea.Descripcion & vbTab &
                          linea.Cantidad & vbTab & linea.Unidades & vbTab & linea.ImporteUnitario & vbTab &
                          linea.ImporteIva & vbTab & linea.Total & vbCrLf & vbCr
            Next

            ' Key and Value are joined with +, so both must be strings.
            result += "**************** PARES CLAVE VALOR******************" & vbCrLf & vbCr
            For Each value As ObmezaFormRecognizerModel.KeyValuesPair In datosFacturaFormRecognizer.KeyValuePairs
                result += value.Key + " -> " + value.Value + vbCrLf & vbCr
            Next

            'TABLAS 
            For Each myTablas As FormRecognizerJsonTables.Table In datosFacturaFormRecognizer.FormRecognizerJsonTables
                ' This banner is written once for each table, not once for the whole section.
                result += "******************* TABLAS ***************" & vbCrLf & vbCr
                ' The grid is walked only when both counts are present.
                If IsNothing(myTablas.RowCount) = False AndAlso IsNothing(myTablas.ColumnCount) = False Then
                    For j As Integer = 0 To myTablas.RowCount - 1
                        For k As Integer = 0 To myTablas.ColumnCount - 1
                            ' For every row and column position the whole cell list is scanned
                            ' again, so the cost is rows × columns × cells. The cells are written
                            ' in row-major order whatever order they are stored in.
                            For Each myCell As FormRecognizerJsonTables.Cell In myTablas.Cells
                                If myCell.RowIndex = j AndAlso myCell.ColumnIndex = k Then
                                    result += myCell.Content + vbTab
                                End If
                            Next
                        Next
                        ' Closes one table row. Cells are separated by tabs and rows by this
                        ' banner line.
                        result += vbCrLf & vbCr + "**********************************" + vbCrLf & vbCr
                    Next
                End If
            Next

            result += vbCrLf & vbCr + "*********Parrafos************" + vbCrLf & vbCr
            For Each myDtParr As FormRecognizerJsonParrafos.Paraghraf In datosFacturaFormRecognizer.FormRecognizerJsonParrafos
                result = result + myDtParr.Content + " -> " & myDtParr.Role & vbCrLf & vbCr
            Next

            result += vbCrLf & vbCr + "*********Paginas************" + vbCrLf & vbCr
            For Each myDtPagin As FormRecognizerJsonPaginas.Pagina In datosFacturaFormRecognizer.FormRecognizerJsonPaginas
                ' A page with no Lines or Words collection makes Count fail, which ends the dump
                ' through the Catch block.
                result += "PAGINA Nª: " + myDtPagin.PageNumber.ToString() + "- Ancho: " + myDtPagin.Width.ToString + " - Alto: " + myDtPagin.Height.ToString + " -Lineas:  " + myDtPagin.Lines.Count.ToString() + " -Palabras:  " + myDtPagin.Words.Count.ToString + " -Angulo:  " + myDtPagin.Angle.ToString
                result += vbCrLf & vbCr + "*************** LINEAS *******************" + vbCrLf & vbCr
                result += vbTab + "Confianza" + vbTab + "X" + vbTab + "Y" + vbTab + "Content" + ControlChars.Cr
                For Each myLine As Pagina.Line In myDtPagin.Lines
                    ' X and Y are the first polygon point of the line. A line whose polygon is
                    ' empty throws here.
                    result += vbTab + myLine.Confidence.ToString() + vbTab + myLine.BoundingPolygon(0).X.ToString() + vbTab + myLine.BoundingPolygon(0).Y.ToString() + vbTab + myLine.Content + vbCrLf & vbCr
                Next
                result += vbCrLf & vbCr + "*************** PALABRAS *******************" + vbCrLf & vbCr
                result += vbTab + "Confianza" + vbTab + "X" + vbTab + "Y" + vbTab + "Content" + ControlChars.Cr
                For Each myPalabra As Pagina.Word In myDtPagin.Words
                    ' Word rows start with the confidence and have no leading tab, unlike the line
                    ' rows above.
                    result += myPalabra.Confidence.ToString() + ControlChars.Tab + myPalabra.BoundingPolygon(0).X.ToString() + vbTab + myPalabra.BoundingPolygon(0).Y.ToString() + vbTab + myPalabra.Content + vbCrLf & vbCr
                Next
            Next

            IsResultOK = True
        Catch ex As Exception
            MensajeError = ex.Message
            result = Nothing
            IsResultOK = False
        End Try
        Return result
    End Function

#Region "Funciones con Rectangulos"
    ''' <summary>
    ''' Expects a string of "x,y,width,height"; CInt takes each part as the field of the same
    ''' position. For "10,20,30,40" it gives a rectangle at (10,20) of size 30×40. Fewer than four
    ''' parts throws.
    ''' </summary>
    Private Function createBoundingFromString(str As String) As Rectangle
        Dim coords() As String = str.Split(","c)
        Return New Rectangle(CInt(coords(0)), CInt(coords(1)), CInt(coords(2)), CInt(coords(3)))
    End Function
    ''' <summary>
    ''' Returns num as it is; DPIDoc does not change the result. Rectangles therefore keep the units
    ''' of the model's coordinates.
    ''' </summary>
    Private Function ConvertInchtoPixels(num As Double, Optional DPIDoc As Integer = 200) As Double
        Return num
    End Function
    ''' <summary>
    ''' Reads the polygon as point 0 top-left, point 1 top-right and point 2 bottom-right. Example:
    ''' points (1.2,3.4), (5.0,3.4), (5.0,4.1) give x 1.2, y 3.4, width 3.8 and height 0.7. CInt
    ''' rounds each value to the nearest whole number, giving Rectangle(1,3,4,1). Small inch values
    ''' therefore lose most of their precision.
    ''' </summary>
    Private Function createBoundingFromRegion(reg As BoundingRegion) As Rectangle
        Dim rx As Double = ConvertInchtoPixels(reg.BoundingPolygon(0).X)
        Dim ry As Double = ConvertInchtoPixels(reg.BoundingPolygon(0).Y)
        Dim rwidth As Double = ConvertInchtoPixels(reg.BoundingPolygon(1).X) - rx
        Dim rheight As Double = ConvertInchtoPixels(reg.BoundingPolygon(2).Y) - ry
        Return New Rectangle(CInt(rx), CInt(ry), CInt(rwidth), CInt(rheight))
    End Function
    ''' <summary>
    ''' Same computation as createBoundingFromRegion, applied to a bare point list. The list needs
    ''' at least three points, or indexing throws.
    ''' </summary>
    Private Function createRectFromListBounding(reg As List(Of BoundingPolygon)) As Rectangle
        Dim rx As Double = ConvertInchtoPixels(reg(0).X)
        Dim ry As Double = ConvertInchtoPixels(reg(0).Y)
        Dim rwidth As Double = ConvertInchtoPixels(reg(1).X) - rx
        Dim rheight As Double = ConvertInchtoPixels(reg(2).Y) - ry
        Return New Rectangle(CInt(rx), CInt(ry), CInt(rwidth), CInt(rheight))
    End Function

    ''' <summary>
    ''' Gives a zero-size rectangle at one polygon point.
    ''' </summary>
    Private Function createRectFromBounding(reg As BoundingPolygon) As Rectangle
        Dim rx As Double = ConvertInchtoPixels(reg.X)
        Dim ry As Double = ConvertInchtoPixels(reg.Y)
        Dim rwidth As Double = 0
        Dim rheight As Double = 0
        Return New Rectangle(CInt(rx), CInt(ry), CInt(rwidth), CInt(rheight))
    End Function
#End Region
#Region "PARRAFOS,PALABRAS,LINEAS,PAGINAS on HTML"
    ''' <summary>
    ''' Writes one absolutely positioned div per paragraph. The rectangle of the first bounding
    ''' region gives top and left, and its height is used as the font size in px. Content is
    ''' HTML-encoded. There is no Try block, so a paragraph without regions throws to the caller and
    ''' IsResultOK stays as it was.
    ''' </summary>
    Public Function ParrafosToHtml() As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("<html>")
        sb.AppendLine("<head><meta charset=""UTF-8""></head>")
        sb.AppendLine(String.Format("{0}<body>", vbTab))
        For Each parr In _ResultadoDatos.FormRecognizerJsonParrafos
            Dim rect As Rectangle = createBoundingFromRegion(parr.BoundingRegions(0))
            sb.AppendLine(String.Format("{0}{1}<div style=""position:absolute;top:{2};left:{3};font-size:{4}px"">{5}</div>", vbTab, vbTab, rect.Top, rect.Left, rect.Height, System.Net.WebUtility.HtmlEncode(parr.Content)))
        Next
        sb.AppendLine(String.Format("{0}</body>", vbTab))
        sb.AppendLine("</html>")
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Stacks all pages into one HTML page. Each page's lines are shifted down by the running
    ''' offset incremento.
    ''' </summary>
    Public Function LineasToHtml() As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("<html>")
        sb.AppendLine("<head><meta charset=""UTF-8""></head>")
        sb.AppendLine(String.Format("{0}<body>", vbTab))
        Dim maxTop As Integer = 0
        Dim incremento As Integer = 0
        For Each page As Pagina In _ResultadoDatos.FormRecognizerJsonPaginas
            For Each line As Pagina.Line In page.Lines
                Dim rect As Rectangle = createRectFromListBounding(line.BoundingPolygon)
                ' The offset pushes each page below the earlier ones. maxTop is never reset
                ' between pages, so it holds the largest shifted top seen so far.
                Dim newtop As Integer = rect.Top + incremento
                If newtop > maxTop Then maxTop = newtop
                sb.AppendLine(String.Format("{0}{1}<div style=""position:absolute;top:{2};left:{3};font-size:{4}px"">{5}</div>", vbTab, vbTab, newtop, rect.Left, rect.Height, System.Net.WebUtility.HtmlEncode(line.Content)))
            Next
            ' Example: page 1 lines with tops 10 and 50 give maxTop 50, so incremento becomes 60.
            ' With more than one page, the label "PÁGINA 1" is placed at top 60 and incremento
            ' becomes 65. A page-2 line at top 5 is then drawn at 70.
            incremento = maxTop + 10
            If _ResultadoDatos.FormRecognizerJsonPaginas.Count > 1 Then
                ' The label is written after the page's own lines, so it sits below the page it
                ' names. A single-page document gets no label.
                sb.AppendLine(String.Format("{0}{1}<div style=""position:absolute;top:{2};left:{3};font-size:{4}px""> PÁGINA {5}</div>", vbTab, vbTab, incremento, 20, 18, page.PageNumber))
                incremento += 5
            End If
        Next
        sb.AppendLine(String.Format("{0}</body>", vbTab))
        sb.AppendLine("</html>")
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Selects the page by PageNumber, not by list position, and stops at the first match. If no
    ''' page has that number, the result is an empty HTML body.
    ''' </summary>
    Public Function LineasPaginaToHtml(pag As Integer) As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("<html>")
        sb.AppendLine("<head><meta charset=""UTF-8""></head>")
        sb.AppendLine(String.Format("{0}<body>", vbTab))
        For Each page As Pagina In _ResultadoDatos.FormRecognizerJsonPaginas
            If page.PageNumber = pag Then
                For Each line As Pagina.Line In page.Lines
                    Dim rect As Rectangle = createRectFromListBounding(line.BoundingPolygon)
                    sb.AppendLine(String.Format("{0}{1}<div style=""position:absolute;top:{2};left:{3};font-size:{4}px"">{5}</div>", vbTab, vbTab, rect.Top, rect.Left, rect.Height, System.Net.WebUtility.HtmlEncode(line.Content)))
                Next
                Exit For
            End If
        Next
        sb.AppendLine(String.Format("{0}</body>", vbTab))
        sb.AppendLine("</html>")
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Same stacking as LineasToHtml, applied to words instead of lines.
    ''' </summary>
    Public Function PalabrasToHtml() As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("<html>")
        sb.AppendLine("<head><meta charset=""UTF-8""></head>")
        sb.AppendLine(String.Format("{0}<body>", vbTab))
        Dim maxTop As Integer = 0
        Dim incremento As Integer = 0
        For Each page As Pagina In _ResultadoDatos.FormRecognizerJsonPaginas
            For Each palabra As Pagina.Word In page.Words
                Dim rect As Rectangle = createRectFromListBounding(palabra.BoundingPolygon)
                Dim newtop As Integer = rect.Top + incremento
                If newtop > maxTop Then maxTop = newtop
                sb.AppendLine(String.Format("{0}{1}<div style=""position:absolute;top:{2} ;left:{3};font-size:{4}px"">{5}</div>", vbTab, vbTab, newtop, rect.Left, rect.Height, System.Net.WebUtility.HtmlEncode(palabra.Content)))
            Next
            incremento = maxTop + 10
            If _ResultadoDatos.FormRecognizerJsonPaginas.Count > 1 Then
                sb.AppendLine(String.Format("{0}{1}<div style=""position:absolute;top:{2};left:{3};font-size:{4}px""> PÁGINA {5}</div>", vbTab, vbTab, incremento, 20, 18, page.PageNumber))
                incremento += 5
            End If
        Next
        sb.AppendLine(String.Format("{0}</body>", vbTab))
        sb.AppendLine("</html>")
        Return sb.ToString()
    End Function
#End Region

#Region "PARRAFOS : Funciones de tratameinto"
    ''' <summary>
    ''' A paragraph matches when the top-left corner of its first region is inside Rect.
    ''' Rectangle.Contains counts the left and top edges but not the right and bottom ones. All
    ''' matches are joined with spaces into one string, so the list holds at most one entry.
    ''' </summary>
    Public Function GetListParrafosTextIncludedInRectangle(Rect As Rectangle) As List(Of String)
        Dim result As New List(Of String)
        Try
            Dim oResult As String = ""
            For Each parr In _ResultadoDatos.FormRecognizerJsonParrafos
                Dim rectParr As Rectangle = createBoundingFromRegion(parr.BoundingRegions(0))
                If Rect.Contains(rectParr.X, rectParr.Y) Then
                    oResult += " " + parr.Content
                End If
            Next
            If Not String.IsNullOrEmpty(oResult) Then result.Add(oResult.Trim)
            ' IsResultOK is set to True only on a match. With no match it keeps its earlier value,
            ' which is why GetParrafoTextIncludedInRectangle clears it before calling.
            If result.Count > 0 Then IsResultOK = True
        Catch ex As Exception
            MensajeError = ex.Message
            IsResultOK = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Joins the entries from GetListParrafosTextIncludedInRectangle with CRLF. In practice that
    ''' list has zero or one entry, so this returns the joined paragraph text or an empty string.
    ''' </summary>
    Public Function GetParrafoTextIncludedInRectangle(Rect As Rectangle) As String
        Dim result As String = String.Empty
        Try
            IsResultOK = False
            Dim lst As New List(Of String)
            lst = GetListParrafosTextIncludedInRectangle(Rect)
            If lst.Count = 0 Then
                IsResultOK = False
            Else
                For Each s As String In lst
                    If result = String.Empty Then
                        result = s
                    Else
                        result += vbCrLf + s
                    End If
                Next
                IsResultOK = True
            End If
        Catch ex As Exception
            MensajeError = ex.Message
            IsResultOK = False
        End Try
        Return result
    End Function


#End Region

#Region "PALABRAS: Funciones de tratameinto"
    ''' <summary>
    ''' Gives one string per page that has matching words, in page order. With ConInterseccion set,
    ''' a word also counts when its rectangle overlaps Rect, not only when its top-left corner is
    ''' inside.
    ''' </summary>
    Public Function GetListPalabrasTextIncludedInRectangle(Rect As Rectangle, Optional ConInterseccion As Boolean = False) As List(Of String)
        Dim result As New List(Of String)
        Try
            Dim oResult As String = ""
            For Each page As Pagina In _ResultadoDatos.FormRecognizerJsonPaginas
                ' Reset for each page, so a page's first match never starts with a break.
                Dim ultimaY As Integer = 0
                oResult = ""
                For Each palabra As Pagina.Word In page.Words
                    Dim rectpalabr As Rectangle = createRectFromListBounding(palabra.BoundingPolygon)
                    If Rect.Contains(rectpalabr.X, rectpalabr.Y) OrElse (ConInterseccion AndAlso Rect.IntersectsWith(rectpalabr)) Then
                        ' A break is added when the vertical gap between this word's top and the
                        ' previous match's top is larger than this word's height. Example:
                        ' previous Y 100, current Y 130 and height 20 give a gap of 30, which is
                        ' more than 20, so a break is added. A previous match at Y 0 never causes
                        ' a break, because ultimaY > 0 fails.
                        If ultimaY > 0 AndAlso rectpalabr.Y - ultimaY > rectpalabr.Height Then oResult += vbCrLf & vbCr
                        oResult += palabra.Content + " "
                        ultimaY = rectpalabr.Y
                    End If
                Next
                If Not String.IsNullOrEmpty(oResult) Then result.Add(oResult.Trim)
            Next
            ' As with paragraphs, a search with no match does not reset IsResultOK.
            If result.Count > 0 Then IsResultOK = True
        Catch ex As Exception
            MensajeError = ex.Message
            IsResultOK = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Joins the per-page strings with CRLF, so each page's text starts on a new line.
    ''' </summary>
    Public Function GetPalabraTextIncludedInRectangle(Rect As Rectangle, Optional ConInterseccion As Boolean = False) As String
        Dim result As String = String.Empty
        Try
            IsResultOK = False
            Dim lst As New List(Of String)
            lst = GetListPalabrasTextIncludedInRectangle(Rect, ConInterseccion)
            If lst.Count = 0 Then
                IsResultOK = False
            Else
                For Each s As String In lst
                    If result = String.Empty Then
                        result = s
                    Else
                        result += vbCrLf + s
                    End If
                Next
                IsResultOK = True
            End If
        Catch ex As Exception
            MensajeError = ex.Message
            IsResultOK = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Ultima selects the last match instead of the first. Matches are ordered by page, then by
    ''' word order within each page.
    ''' </summary>
    Public Function FindFirstWordRectangle(spalabra As String, Ultima As Boolean) As Rectangle
        Try
            Dim lst As List(Of Rectangle) = FindListWordRectangle(spalabra)
            ' FindListWordRectangle clears IsResultOK and sets it only on a match. With no
            ' match, FirstOrDefault and LastOrDefault give an empty Rectangle, the same as the
            ' fallback below.
            If IsResultOK Then
                If Ultima Then
                    Return lst.LastOrDefault()
                Else
                    Return lst.FirstOrDefault()
                End If
            End If
        Catch ex As Exception
            MensajeError = ex.Message
            IsResultOK = False
        End Try
        ' Nothing here is the empty Rectangle (0,0,0,0). Callers cannot tell it apart from a real
        ' match at the origin without checking IsResultOK.
        Return Nothing
    End Function
    ''' <summary>
    ''' Compares each word's whole Content with =, so a word with attached punctuation or only part
    ''' of the text does not match. The rectangle is built before the comparison, so any word with a
    ''' short polygon throws and ends the search, even when it would not match.
    ''' </summary>
    Public Function FindListWordRectangle(spalabra As String) As List(Of Rectangle)
        Dim result As New List(Of Rectangle)
        Try
            IsResultOK = False
            For Each page As Pagina In _ResultadoDatos.FormRecognizerJsonPaginas
                For Each palabra As Pagina.Word In page.Words
                    Dim rectpalabra As Rectangle = createRectFromListBounding(palabra.BoundingPolygon)
                    If palabra.Content = spalabra Then
                        result.Add(rectpalabra)
                        IsResultOK = True
                    End If
                Next
            Next
        Catch ex As Exception
            MensajeError = ex.Message
            IsResultOK = False
        End Try
        Return result
    End Function
#End Region

#Region "FINDS Title-Mark-Firmas-Table-Logo-Etc"
    ''' <summary>
    ''' Uses the polygon of the first region of the first paragraph in model order, which is not
    ''' necessarily the one highest on the page.
    ''' </summary>
    Public Function FindFirsRectangleParrafo() As Rectangle
        Try
            ' Any failure here, including a document without paragraphs, is caught. The caller
            ' then gets an empty Rectangle and IsResultOK is False.
            Dim r As Rectangle = createRectFromListBounding(_ResultadoDatos.FormRecognizerJsonParrafos(0).BoundingRegions(0).BoundingPolygon)
            IsResultOK = True
            Return r
        Catch ex As Exception
            MensajeError = ex.Message
            IsResultOK = False
            Return Nothing
        End Try
    End Function

#End Region


#End Region


End Class
