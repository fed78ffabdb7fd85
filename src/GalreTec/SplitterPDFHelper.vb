' Splits a PDF given as bytes into several PDF files by copying pages with iTextSharp's PdfReader
' and PdfCopy. The split is either by a fixed number of pages per part or by a list of page
' markers. Each part is first written to disk. When vGuardar is True, its path goes into
' ListPDFPath. Otherwise its bytes are read into ListPDFByte and the file is deleted. Nothing here
' clears the two public lists, so results of successive calls on one instance accumulate.
' ExtractPagesPDFBytes separately copies one page range to a file and returns its bytes.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports PdfExtract
Imports System.IO

Public Class SplitterPDFHelper

    ''' <summary>
    ''' Filled only when vGuardar is False; each entry is one complete output PDF, in the order the
    ''' parts were produced.
    ''' </summary>
    Public ListPDFByte As New List(Of Byte())
    ''' <summary>
    ''' Filled only when vGuardar is True; the listed files stay on disk.
    ''' </summary>
    Public ListPDFPath As New List(Of String)

    ''' <summary>
    ''' Rebuilt on each call of SplitPdfsIntervalosPaginas; each entry is an inclusive page range,
    ''' where PaginaFinal -1 means through the last page.
    ''' </summary>
    Private _listIntervalos As List(Of Intervalo)

    ''' <summary>
    ''' Cuts the document into consecutive parts of NumPags pages. For example, 10 pages with
    ''' NumPags 4 give parts starting at pages 1, 5 and 9, and the last part holds only pages 9 and
    ''' 10. Exceptions propagate after the reader is closed.
    ''' </summary>
    Public Function SplitPdfsNumeroPaginas(filepdf As Byte(), RutaPDFOrigen As String,
                                          NumPags As Integer,
                                           vGuardar As Boolean,
                                           Optional Password As String = "",
                                           Optional CareptaSalida As String = "") As Boolean
        Dim reader As PdfReader
        Dim nvopdf As New List(Of Byte())
        Dim cargaPaginaRef As Integer = 1
        Dim docremoto As Document
        Dim streamRemota As FileStream
        Dim pdfcopyRemota As PdfCopy
        Dim hayPdf As Boolean = False

        Try
            ' An empty password opens the document without one; otherwise the password's ASCII
            ' bytes are handed to the reader.
            If Password = "" Then
                reader = New PdfReader(filepdf)
            Else
                reader = New PdfReader(filepdf, System.Text.Encoding.ASCII.GetBytes(Password))
            End If


            Dim RutaPdfSalida As String
            Dim cantPaginas As Integer = reader.NumberOfPages
            ' Step NumPags makes i the first page of each part, so NumPags must be at least 1 for
            ' the loop to advance.
            For i = 1 To cantPaginas Step NumPags
                hayPdf = False
                ' Each part takes the page size and rotation of its own first page.
                docremoto = New Document(reader.GetPageSizeWithRotation(i))
                ' With a folder given, the start page is appended to the source name without a
                ' separator, giving report1.pdf and report5.pdf. Otherwise the extension of the source
                ' path is replaced, giving report_1.pdf and report_5.pdf.
                If Not String.IsNullOrEmpty(CareptaSalida) Then
                    RutaPdfSalida = Path.Combine(CareptaSalida, String.Format("{0}.pdf", Path.GetFileNameWithoutExtension(RutaPDFOrigen) & i))
                Else
                    RutaPdfSalida = Path.ChangeExtension(RutaPDFOrigen, Nothing) & "_" & i & ".pdf"
                End If

                ' FileMode.Create overwrites any existing file with the same name.
                streamRemota = New FileStream(RutaPdfSalida, FileMode.Create)
                pdfcopyRemota = New PdfCopy(docremoto, streamRemota)

                If pdfcopyRemota Is Nothing Then
                    Return False
                End If

                docremoto.Open()

                ' cargaPaginaRef continues from the previous part instead of restarting at i;
                ' because it advances NumPags per full part, it stays equal to i. The bound check
                ' stops the final part at the last page.
                For j = 1 To NumPags

                    If (cargaPaginaRef <= reader.NumberOfPages) Then
                        Dim page As PdfImportedPage = pdfcopyRemota.GetImportedPage(reader, cargaPaginaRef)
                        pdfcopyRemota.AddPage(page)
                        cargaPaginaRef += 1
                        hayPdf = True
                    End If
                Next

                If hayPdf Then
                    ' Closing the copy finishes writing the PDF, which must happen before the file
                    ' is read back below.
                    pdfcopyRemota.Close()
                    docremoto.Close()
                    ' In the non-saving mode the disk file is only a temporary buffer: its bytes
                    ' are kept and the file removed.
                    If Not vGuardar Then
                        ListPDFByte.Add(ToByteArray(RutaPdfSalida))
                        File.Delete(RutaPdfSalida)
                    Else
                        ListPDFPath.Add(RutaPdfSalida)
                    End If

                End If

            Next


            Return True
        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Copies up to interval pages from startPage into outputPath, stopping early at the document's
    ''' last page. For example, startPage 9 with interval 4 on a 10-page document copies pages 9 and
    ''' 10.
    ''' </summary>
    Private Sub SplitAndSaveInterval(filepdf As Byte(), outputPath As String, startPage As Integer, interval As Integer)
        Dim pdfDoc As New PdfReader(filepdf)
        Dim pdfDocOut As New Document(pdfDoc.GetPageSizeWithRotation(startPage))
        Dim copy As New PdfCopy(pdfDocOut, New System.IO.FileStream(outputPath, System.IO.FileMode.Create))
        pdfDocOut.Open()

        For page As Integer = startPage To startPage + interval - 1
            If (pdfDoc.NumberOfPages < page) Then
                Exit For
            End If

            copy.AddPage(copy.GetImportedPage(pdfDoc, page))
        Next

        ' Closing the document finishes the copy and writes the output file.
        pdfDocOut.Close()
    End Sub

    ''' <summary>
    ''' Copies the inclusive range startPage..endPage into outputPdfPath and returns that file's
    ''' bytes; the file is left on disk. The range is not checked against the page count, so it must
    ''' lie inside the document.
    ''' </summary>
    Public Function ExtractPagesPDFBytes(filepdf As Byte(), ByVal outputPdfPath As String,
                               ByVal startPage As Integer,
                               ByVal endPage As Integer) As Byte()
        ' Intenciones de declarar ciertas variables como Nothing es para que el Garbage Collector
        ' pueda hacer su trabajo y liberar la memoria que consumieron.
        Dim reader As PdfReader = Nothing
        Dim inputDocument As Document = Nothing
        Dim copier As PdfCopy = Nothing
        Dim importedPage As PdfImportedPage = Nothing
        Dim outputDocument As Byte() = Nothing
        ' The output file is created before the source is read, so it exists even if opening the
        ' source fails.
        Dim output As New System.IO.FileStream(outputPdfPath, System.IO.FileMode.Create)
        Try
            reader = New PdfReader(filepdf)
            inputDocument = New Document(reader.GetPageSizeWithRotation(startPage))

            copier = New PdfCopy(inputDocument, output)
            inputDocument.Open()

            For index As Integer = startPage To endPage
                importedPage = copier.GetImportedPage(reader, index)
                copier.AddPage(importedPage)
            Next

            ' Closing the document completes the copy before the file is read back by path.
            inputDocument.Close()
            reader.Close()
            outputDocument = ToByteArray(outputPdfPath)
            Return outputDocument
        Catch ex As Exception
            ' On failure the output stream is closed and the error rethrown; any partly written
            ' file remains.
            output.Close()
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads a file through a stream and treats an empty result as an error, naming the path in the
    ''' exception message.
    ''' </summary>
    Private Function GetPDFBytes(strRutaPdf As String) As Byte()
        Dim abArchivosSalida As Byte()
        Using fs As FileStream = File.Open(strRutaPdf, FileMode.Open)
            fs.Position = 0
            abArchivosSalida = ToByteArray(fs)
        End Using
        If (abArchivosSalida.Length = 0) Then
            Throw New Exception("Error convirtiendo archivo: " & strRutaPdf)
        End If
        Return abArchivosSalida
    End Function

    Private Function ToByteArray(pdfPath As String) As Byte()
        Return File.ReadAllBytes(pdfPath)
    End Function

    ''' <summary>
    ''' Rewinds the stream first so the whole content is returned whatever its current position; on
    ''' any error the message is logged and Nothing is returned instead of throwing.
    ''' </summary>
    Private Function ToByteArray(pdfstream As Stream) As Byte()
        Try
            Using bs As New MemoryStream()
                pdfstream.Position = 0
                pdfstream.CopyTo(bs)
                Return bs.ToArray()
            End Using
        Catch ex As Exception
            LogearApp.AñadirLog(ex.Message, "")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inclusive page range built by the marker split.
    ''' </summary>
    Private Structure Intervalo
        Public PaginaInicial As Integer
        Public PaginaFinal As Integer
    End Structure

    ''' <summary>
    ''' Each marker in ListPaginasIntervalos opens a part starting Caras pages after it and ending
    ''' one page before the next marker; the last part runs to the final page. Markers 1, 5, 9 on 12
    ''' pages give 1–4, 5–8, 9–12 with Caras 0, and 2–4, 6–8, 10–12 with Caras 1.
    ''' </summary>
    Public Function SplitPdfsIntervalosPaginas(filepdf As Byte(), RutaPDFOrigen As String,
                                               Caras As Integer,
                                               ListPaginasIntervalos As List(Of Integer),
                                               vGuardar As Boolean,
                                               Optional Password As String = "",
                                               Optional CareptaSalida As String = "",
                                               Optional ListNomArchIntervalos As List(Of String) = Nothing) As Boolean
        Dim reader As PdfReader

        Dim nvopdf As New List(Of Byte())

        Dim docremoto As Document
        Dim streamRemota As FileStream
        Dim pdfcopyRemota As PdfCopy
        Dim hayPdf As Boolean = False

        Try
            If Password = "" Then
                reader = New PdfReader(filepdf)
            Else
                reader = New PdfReader(filepdf, System.Text.Encoding.ASCII.GetBytes(Password))
            End If


            _listIntervalos = New List(Of Intervalo)()
            For i = 0 To ListPaginasIntervalos.Count - 1
                Dim inte As New Intervalo
                ' Caras shifts only the start, so the pages from a marker up to marker+Caras-1
                ' fall into no part.
                inte.PaginaInicial = ListPaginasIntervalos(i) + Caras

                ' True for every marker except the last one.
                If (Not (i + 1) > ListPaginasIntervalos.Count - 1) Then
                    inte.PaginaFinal = ListPaginasIntervalos(i + 1) - 1
                Else
                    inte.PaginaFinal = -1
                End If
                _listIntervalos.Add(inte)
            Next

            Dim RutaPdfSalida As String
            For i = 0 To _listIntervalos.Count - 1
                Dim cantPaginas As Int32
                ' cantPaginas holds the last page number of the range, not a count.
                If _listIntervalos(i).PaginaFinal = -1 Then
                    cantPaginas = reader.NumberOfPages
                Else
                    cantPaginas = _listIntervalos(i).PaginaFinal
                End If

                hayPdf = False
                docremoto = New Document(reader.GetPageSizeWithRotation(_listIntervalos(i).PaginaInicial))
                Dim nomArchivo As String
                ' Without names, parts are named from the source name plus a zero-based index,
                ' such as report0.pdf. With names, the list needs at least one entry per marker.
                If ListNomArchIntervalos Is Nothing Then
                    nomArchivo = Path.GetFileNameWithoutExtension(RutaPDFOrigen) & i & ".pdf"
                Else
                    nomArchivo = ListNomArchIntervalos.Item(i) & ".pdf"
                End If

                If Not String.IsNullOrEmpty(CareptaSalida) Then
                    RutaPdfSalida = Path.Combine(CareptaSalida, nomArchivo)
                Else
                    ' Without an output folder, parts are written beside the source file.
                    RutaPdfSalida = Path.Combine(Path.GetDirectoryName(RutaPDFOrigen), nomArchivo)
                End If


                streamRemota = New FileStream(RutaPdfSalida, FileMode.Create)
                pdfcopyRemota = New PdfCopy(docremoto, streamRemota)

                If pdfcopyRemota Is Nothing Then
                    Return False
                End If

                docremoto.Open()

                ' When the start exceeds the end, for example because Caras is larger than the gap
                ' between markers, the loop runs zero times; pages past the document's end are
                ' skipped.
                For j = _listIntervalos(i).PaginaInicial To cantPaginas

                    If (j <= reader.NumberOfPages) Then
                        Dim page As PdfImportedPage = pdfcopyRemota.GetImportedPage(reader, j)
                        pdfcopyRemota.AddPage(page)
                        hayPdf = True
                    End If
                Next

                If hayPdf Then
                    pdfcopyRemota.Close()
                    docremoto.Close()
                    If Not vGuardar Then
                        ListPDFByte.Add(ToByteArray(RutaPdfSalida))
                        File.Delete(RutaPdfSalida)
                    Else
                        ListPDFPath.Add(RutaPdfSalida)
                    End If

                Else
                    ' When no page was copied, the empty output is closed and deleted, and neither
                    ' list receives an entry.
                    streamRemota.Close()
                    File.Delete(RutaPdfSalida)
                End If

            Next
            Return True
        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

    End Function

End Class
