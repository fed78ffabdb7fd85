' Turns files and text into PDF documents with iTextSharp, using System.Drawing or FreeImage to
' read images. ConvertirPDFA builds a PDF/A-1b file from a list of entries: text files become A4
' paragraphs, images and TIFF frames become pages sized from their pixels and resolution, and any
' other entry is written as literal text. convertirPDF turns one image or multipage TIFF into a
' PDF beside it, one page per frame, and answers with a Boolean. ConvertirPDF writes the same kind
' of pages to a given path and puts cleaned text, split across the pages, over the images. The
' conversions first check validado and leave their failure text in m_UltimaExcepcion.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports FreeImageAPI
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO

Partial Public Class PdfNet

    ''' <summary>
    ''' Builds a PDF/A-1b document from ObjVarios in order, one or more pages per entry, and returns
    ''' 0 or an error code. rutaPDF is passed ByRef to ResolverRuta before the file is created. An
    ''' entry that fails sets the code to 2, but the remaining entries are still processed.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function ConvertirPDFA(ObjVarios() As String, ByRef rutaPDF As String, Optional ByVal agnadirMetadatos As Boolean = False) As Integer
        If validado = False Then
            m_UltimaExcepcion = Excepciones(10)
            Return 10
        End If

        Dim codError As Integer = 0
        ' The code from ResolverRuta is what gets returned unless a later entry fails and sets it
        ' to 2.
        codError = ResolverRuta(rutaPDF)
        ' The 50 pt A4 margins only shape the text pages, because images are placed absolutely at
        ' the page origin.
        Dim documento = New iTextSharp.text.Document(PageSize.A4, 50.0F, 50.0F, 50.0F, 50.0F)
        Dim writer = PdfWriter.GetInstance(documento, New FileStream(rutaPDF, System.IO.FileMode.Create, System.IO.FileAccess.Write))
        ' PDF/A-1b needs an output intent and embedded fonts, which are set up below before any
        ' content is added.
        writer.PDFXConformance = PdfWriter.PDFA1B
        documento.Open()
        writer.CreateXmpMetadata()
        ''Traspaso de metadatos a PDF
        If oMetaDatos.bYaInicializado = True Then
            If agnadirMetadatos = True Then
                Dim hash As IDictionary = oMetaDatos.ObtenerInfo()
                If hash IsNot Nothing Then
                    Dim e As IDictionaryEnumerator = hash.GetEnumerator()
                    While e.MoveNext()
                        Dim entry As DictionaryEntry = CType(e.Current, DictionaryEntry)
                        ' Each key becomes a name in the document Info dictionary, and its value
                        ' is stored as text through ToString.
                        writer.Info.Put(New PdfName(entry.Key.ToString), New PdfString(entry.Value.ToString))
                    End While
                End If
            End If
        End If
        '############################  Espesificación ICC (Importante) ########################################
        Dim outputIntent As PdfDictionary = New PdfDictionary(PdfName.OUTPUTINTENT)
        outputIntent.Put(PdfName.OUTPUTCONDITIONIDENTIFIER, New PdfString("sRGB IEC61966-2.1"))
        outputIntent.Put(PdfName.INFO, New PdfString("sRGB IEC61966-2.1"))
        outputIntent.Put(PdfName.S, PdfName.GtsPdfa1)
        ' The sRGB profile is read from the color folder under the Windows system directory, so
        ' the call fails if that file is missing.
        Dim icc As IccProfile = IccProfile.GetInstance(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.System), "spool\drivers\color\sRGB Color Space Profile.icm"))
        Dim destProf As PdfICCBased = New PdfICCBased(icc)
        destProf.Remove(PdfName.ALTERNATE)
        ' The profile stream is written once as an indirect object, and the output intent points
        ' to it by reference.
        outputIntent.Put(PdfName.DESTOUTPUTPROFILE, writer.AddToBody(destProf).IndirectReference)
        writer.ExtraCatalog.Put(PdfName.OUTPUTINTENTS, New PdfArray(outputIntent))
        Dim cb As PdfContentByte = writer.DirectContent
        ' PDF/A requires embedded fonts: text is written in Arial, embedded, made when the first text is written.
        Dim fuente As New Lazy(Of Font)(Function() New Font(BaseFont.CreateFont(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.System), "..\Fonts\arial.ttf"), BaseFont.CP1252, BaseFont.EMBEDDED)))
        '#####################################################################################################################

        Try
            ' Entries that exist on disk are chosen by extension, and entries that do not exist
            ' are written as literal text. iText skips a NewPage on a page with nothing on it, so
            ' the paired NewPage calls do not leave blank pages.
            For Each nodo In ObjVarios
                If File.Exists(nodo) Then
                    ' An entry with no extension gives an empty string and falls through to Case
                    ' Else, which writes its path as text.
                    Select Case Path.GetExtension(nodo)?.ToLower()
                        Case ".txt"
                            Dim sr As New StreamReader(nodo)
                            Try
                                ' SetPageSize acts on the next page, so the size is reset to A4
                                ' here after an earlier image may have changed it.
                                documento.SetPageSize(PageSize.A4)
                                documento.NewPage()
                                ' The first read of fuente.Value creates the embedded Arial font,
                                ' and later text entries reuse it.
                                documento.Add(New Paragraph(sr.ReadToEnd, fuente.Value))
                                documento.NewPage()
                            Catch
                                ' The StreamReader is still closed in Finally, and the loop goes
                                ' on with the next entry.
                                codError = 2
                            Finally
                                sr.Close()
                            End Try
                        Case ".bmp", ".jpg", ".jpeg", ".png"
                            ' The Bitmap is built outside the Try, so a file that cannot be read
                            ' as an image leaves the method with its exception, after the outer
                            ' Finally has closed the document.
                            Dim bmp As System.Drawing.Bitmap = New System.Drawing.Bitmap(nodo)
                            Dim msPng As MemoryStream = New MemoryStream
                            Dim img As iTextSharp.text.Image
                            Try
                                ' Each source format is re-encoded as PNG in memory before
                                ' iTextSharp reads it.
                                bmp.Save(msPng, ImageFormat.Png)
                                img = Image.GetInstance(msPng.ToArray())
                                ' The page size in points is 72 times the pixel count divided by
                                ' dpi, so 1000 px at 96 dpi gives 750 pt.
                                documento.SetPageSize(New Rectangle(72 * bmp.Width / bmp.HorizontalResolution, 72 * bmp.Height / bmp.VerticalResolution))
                                documento.NewPage()
                                ' Scaling by 72/dpi makes the image fill the page exactly: at 96
                                ' dpi that is 75%, and 1000 px becomes 750 pt.
                                img.ScalePercent(((72 / bmp.HorizontalResolution) * 100), ((72 / bmp.VerticalResolution) * 100))
                                img.SetAbsolutePosition(0, 0)
                                cb.AddImage(img)
                            Catch
                                codError = 2
                            Finally
                                bmp.Dispose()
                                bmp = Nothing
                            End Try
                            documento.NewPage()
                        Case ".tif", ".tiff"
                            Dim bmp As System.Drawing.Bitmap = New System.Drawing.Bitmap(nodo)

                            ' Every TIFF frame becomes its own page, and a frame that fails sets
                            ' code 2 while the next frame is still tried.
                            For i = 0 To bmp.GetFrameCount(FrameDimension.Page) - 1
                                Dim img As iTextSharp.text.Image
                                Try
                                    ' Width, Height and resolution are read after the frame is
                                    ' selected, so each page takes the size of its own frame.
                                    bmp.SelectActiveFrame(FrameDimension.Page, i)
                                    Dim pic As New System.IO.MemoryStream
                                    bmp.Save(pic, System.Drawing.Imaging.ImageFormat.Png)
                                    img = iTextSharp.text.Image.GetInstance(pic.ToArray)
                                    pic.Close()
                                    documento.SetPageSize(New Rectangle(72 * bmp.Width / bmp.HorizontalResolution, 72 * bmp.Height / bmp.VerticalResolution))
                                    documento.NewPage()
                                    img.ScalePercent(((72 / bmp.HorizontalResolution) * 100), ((72 / bmp.VerticalResolution) * 100))
                                    img.SetAbsolutePosition(0, 0)
                                    cb.AddImage(img)
                                Catch ex As Exception
                                    codError = 2
                                End Try
                                documento.NewPage()
                            Next
                            bmp.Dispose()
                            bmp = Nothing
                        Case Else
                            documento.Add(New Paragraph(nodo, fuente.Value))
                            documento.NewPage()
                    End Select
                Else
                    documento.Add(New Paragraph(nodo, fuente.Value))
                    documento.NewPage()
                End If
            Next
        Finally
            ' Closing the document writes the PDF out, and it runs even when an exception escapes
            ' the loop.
            documento.Close()
        End Try


        ' For every code other than 500, including 0, the message is looked up in Excepciones by
        ' that code.
        If codError <> 500 Then
            m_UltimaExcepcion = Excepciones(codError)
        End If

        Return codError
    End Function
    ''' <summary>
    ''' Converts one image, or each page of a TIFF, to a PDF with the same name and folder but a
    ''' .pdf extension. It returns True on success and False when validation fails, when the image
    ''' cannot be loaded, or when an exception occurs, which is then recorded in m_UltimaExcepcion.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function convertirPDF(ByVal rutaTiff As String) As Boolean
        If validado = False Then
            m_UltimaExcepcion = Excepciones(10)
            Return False
        End If
        Dim error500 As Boolean = False
        Dim document As Document = Nothing
        Dim multibitmap As FIMULTIBITMAP
        Dim dib As FIBITMAP

        Try
            ' Contains("tif") matches both .tif and .tiff, and those files are opened read-only as
            ' multipage bitmaps with only page 0 locked here.
            If Path.GetExtension(rutaTiff).ToLower().Contains("tif") Then
                multibitmap = FreeImage.OpenMultiBitmap(FreeImage.GetFIFFromFilename(rutaTiff), rutaTiff, False, True, True, FREE_IMAGE_LOAD_FLAGS.DEFAULT)
                If (multibitmap.IsNull = False) AndAlso (FreeImage.GetPageCount(multibitmap) > 0) Then
                    dib = FreeImage.LockPage(multibitmap, 0)
                End If
            Else
                dib = FreeImage.LoadEx(rutaTiff)
            End If

            ' If loading failed, dib is still the default handle, IsNull is True, and the method
            ' returns False.
            If dib.IsNull = False Then
                ' The size is worked out in Long, so 2480 px at 300 dpi gives 72 × 2480 = 178560,
                ' divided by 300 to make 595.2 pt.
                Dim pdfSize As New Rectangle(CSng(72L * CLng(FreeImage.GetWidth(dib)) / FreeImage.GetResolutionX(dib)), CSng(72L * CLng(FreeImage.GetHeight(dib)) / FreeImage.GetResolutionY(dib)))
                Dim destinationPDFFile As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(rutaTiff), System.IO.Path.GetFileNameWithoutExtension(rutaTiff) + ".pdf")
                document = New Document(pdfSize)
                Dim pdfWriter As PdfWriter = PdfWriter.GetInstance(document, New FileStream(destinationPDFFile, FileMode.Create, FileAccess.Write))
                Dim numPaginas As Integer = 1
                If multibitmap.IsNull = False Then
                    numPaginas = FreeImage.GetPageCount(multibitmap)
                End If

                document.Open()
                If oMetaDatos.bYaInicializado Then
                    pdfWriter.XmpMetadata = oMetaDatos.ObtenerStream()
                End If
                Dim cb As PdfContentByte = pdfWriter.DirectContent

                ' Page 0 uses the size the document was created with, and each later page is
                ' locked and sized before NewPage.
                For f As Integer = 0 To numPaginas - 1
                    If f > 0 Then
                        dib = FreeImage.LockPage(multibitmap, f)
                        If dib.IsNull = False Then
                            document.SetPageSize(New Rectangle(CSng(72L * CLng(FreeImage.GetWidth(dib)) / FreeImage.GetResolutionX(dib)), CSng(72L * CLng(FreeImage.GetHeight(dib)) / FreeImage.GetResolutionY(dib))))
                            document.NewPage()
                        End If
                    End If
                    If dib.IsNull = False Then
                        ' The X resolution is rounded to Integer, while the Y scale below uses the
                        ' exact value.
                        Dim resolucionX As Integer = CInt(FreeImage.GetResolutionX(dib))
                        Dim streamTif = FreeImage.OpenMemory(IntPtr.Zero, 0)
                        ' The page is saved again in the format that matches the extension, and
                        ' any other extension is saved as BMP.
                        If Path.GetExtension(rutaTiff).ToLower().Contains("tif") Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_TIFF, dib, streamTif, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                        ElseIf Path.GetExtension(rutaTiff).ToLower() = ".jpg" OrElse Path.GetExtension(rutaTiff).ToLower() = ".jpeg" Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_JPEG, dib, streamTif, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                        ElseIf Path.GetExtension(rutaTiff).ToLower() = ".png" Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_PNG, dib, streamTif, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                        Else
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_BMP, dib, streamTif, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                        End If

                        Dim buf As IntPtr = IntPtr.Zero
                        Dim sz As Integer = 0
                        FreeImage.AcquireMemory(streamTif, buf, sz)
                        ' If the first save produced no bytes, the page is written again as BMP
                        ' into the same memory stream.
                        If sz = 0 Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_BMP, dib, streamTif, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                            buf = IntPtr.Zero
                            sz = 0
                            FreeImage.AcquireMemory(streamTif, buf, sz)
                        End If
                        'Aunque pido memoria +1 despues copio sz, por ende siempre me dara 1 byte de basura, pero buf estra rellenado con el elemento
                        Dim myImageData(sz) As Byte
                        Marshal.Copy(buf, myImageData, 0, sz)
                        FreeImage.CloseMemory(streamTif)
                        Dim iTextSharpImg = Image.GetInstance(myImageData)
                        ' Each axis is scaled by its own resolution. At
                        ' 300 dpi this is 24%, so 2480 px become 595.2 pt, the page width set
                        ' above.
                        iTextSharpImg.ScalePercent(((72.0! / resolucionX) * 100), ((72.0! / FreeImage.GetResolutionY(dib)) * 100))
                        iTextSharpImg.SetAbsolutePosition(0, 0)
                        ' The True argument makes the image inline in the page content.
                        cb.AddImage(iTextSharpImg, True)
                        ' A single image is unloaded, and a TIFF page is unlocked without saving
                        ' changes.
                        If multibitmap.IsNull Then
                            FreeImage.Unload(dib)
                        Else
                            FreeImage.UnlockPage(multibitmap, dib, False)
                        End If
                        ' Resetting dib makes IsNull True, so the Finally block does not unlock
                        ' the same page a second time.
                        dib = Nothing
                    End If
                Next
                If multibitmap.IsNull = False Then
                    FreeImage.CloseMultiBitmap(multibitmap, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                    ' multibitmap is reset after it is closed, so the Finally block does not close
                    ' it again.
                    multibitmap = Nothing
                End If
            Else
                ' Exit Function still runs the Finally block, and False is returned without a new
                ' message.
                convertirPDF = False
                Exit Function
            End If
        Catch ex As Exception
            m_UltimaExcepcion = ex.ToString
            error500 = True
        Finally
            ' Cleanup errors are appended to any earlier message, or become the message and mark a
            ' failure when none was recorded before.
            Try
                If multibitmap.IsNull = False Then
                    If dib.IsNull = False Then
                        FreeImage.UnlockPage(multibitmap, dib, False)
                    End If
                    FreeImage.CloseMultiBitmap(multibitmap, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                End If
                Try
                    If document IsNot Nothing Then
                        document.Close()
                    End If
                Catch ex As Exception
                    If error500 Then
                        m_UltimaExcepcion = m_UltimaExcepcion & vbCrLf & "Puede que que document.Close() no se haya ejecutado correctamente. Excepcion: " & ex.ToString
                    Else
                        m_UltimaExcepcion = "Puede que que document.Close() no se haya ejecutado correctamente. Excepcion: " & ex.ToString
                        error500 = True
                    End If
                End Try
                GC.Collect()
                GC.WaitForPendingFinalizers()
            Catch ex As Exception
                If error500 Then
                    m_UltimaExcepcion = m_UltimaExcepcion & vbCrLf & "Puede que que FileStream.Close() no se haya ejecutado correctamente. Excepcion: " & ex.ToString
                Else
                    m_UltimaExcepcion = ex.ToString
                    error500 = True
                End If
            End Try
        End Try

        If error500 Then
            convertirPDF = False
        Else
            convertirPDF = True
        End If
    End Function
    ''' <summary>
    ''' Writes the image or TIFF pages of imagentif to rutaPDF and lays text from texto over them,
    ''' split across the pages. It returns the code from ResolverRuta, 3 if the image cannot be
    ''' loaded, or 500 after an exception, with ex.Message kept in m_UltimaExcepcion.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function ConvertirPDF(ByVal imagentif As String, ByVal texto As String, ByVal InTextoClave As String, ByRef rutaPDF As String) As Integer
        If validado = False Then
            m_UltimaExcepcion = Excepciones(10)
            Return 10
        End If
        Dim codError As Integer = 0
        codError = ResolverRuta(rutaPDF)
        Dim document As Document
        Dim multibitmap As FIMULTIBITMAP
        Dim dib As FIBITMAP
        Try

            If Path.GetExtension(imagentif).ToLower().Contains("tif") Then
                multibitmap = FreeImage.OpenMultiBitmap(FreeImage.GetFIFFromFilename(imagentif), imagentif, False, True, True, FREE_IMAGE_LOAD_FLAGS.DEFAULT)
                If (multibitmap.IsNull = False) AndAlso (FreeImage.GetPageCount(multibitmap) > 0) Then
                    dib = FreeImage.LockPage(multibitmap, 0)
                End If
            Else
                dib = FreeImage.LoadEx(imagentif)
            End If

            If dib.IsNull = False Then
                Dim numPaginas As Integer = 1
                If multibitmap.IsNull = False Then
                    numPaginas = FreeImage.GetPageCount(multibitmap)
                End If
                Dim pdfSize As New Rectangle(CSng(72L * CLng(FreeImage.GetWidth(dib)) / FreeImage.GetResolutionX(dib)), CSng(72L * CLng(FreeImage.GetHeight(dib)) / FreeImage.GetResolutionY(dib)))
                document = New Document(pdfSize)


                Dim pdfWriter As PdfWriter = PdfWriter.GetInstance(document, New FileStream(rutaPDF, FileMode.Create, System.IO.FileAccess.Write))

                Dim txtTemp As String
                ' texto is either a path to a .txt file (matched case-sensitively) or the text
                ' itself. The buffer has Length + 1 bytes, so a trailing zero byte is decoded
                ' along with the file, as UTF-8, or as the system ANSI code page when the bytes
                ' are not valid UTF-8.
                If texto.EndsWith(".txt") AndAlso File.Exists(texto) Then
                    Dim Lector As IO.Stream
                    Lector = New FileStream(texto, FileMode.Open, FileAccess.Read)
                    ' A zero-length file still gives a one-byte buffer, so the check on
                    ' buffer.Length is always true.
                    Dim buffer(CType(Lector.Length, Integer)) As Byte
                    Try
                        Lector.Read(buffer, 0, buffer.Length)
                        If buffer.Length > 0 Then
                            Try
                                txtTemp = New System.Text.UTF8Encoding(False, True).GetString(buffer)
                            Catch exDecodificar As System.Text.DecoderFallbackException
                                txtTemp = System.Text.Encoding.Default.GetString(buffer)
                            End Try
                        End If
                    Finally
                        Lector.Close()
                    End Try
                Else
                    txtTemp = texto
                End If

                ' m_PalabrasClave is added after the text with a space, so it goes through the
                ' same cleaning and paging as the rest of the text.
                If Not String.IsNullOrEmpty(m_PalabrasClave) Then
                    txtTemp = txtTemp & " " & m_PalabrasClave
                End If

                If InTextoClave IsNot Nothing Then
                    ' When InTextoClave is Nothing, as in the three-argument overload, no keywords
                    ' are set.
                    document.AddKeywords(InTextoClave)
                End If

                If oMetaDatos.bYaInicializado Then
                    pdfWriter.XmpMetadata = oMetaDatos.ObtenerStream()
                End If
                document.Open()

                ' CRLF and lone LF line endings are turned into CR first, so every line ending
                ' gives one segment.
                Dim OTemp As String() = txtTemp.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(ControlChars.Cr)
                Dim contLinea As Integer = 0
                Dim TextoTemp As String()

                Dim paginaActual As Integer = 0
                ' corte is the number of text lines given to each page, worked out from the page
                ' height. For 3508 px at 300 dpi the height is 841.92 pt, and 60 × 841.92 / 822.24
                ' = 61.4, which becomes 61.
                Dim corte As Integer = CType(60 * (72L * CLng(FreeImage.GetHeight(dib)) / FreeImage.GetResolutionY(dib)) / 822.24, Integer)
                Dim Guion As String
                ' OTemp.Length counts blank segments as well. With 150 segments, 1 page and corte
                ' 61, Int(150/61) = 2 > 1, so corte becomes 92 and lines are joined with "---"
                ' instead of line breaks.
                If Int(OTemp.Length / corte) > numPaginas Then
                    corte = CType(90 * (72L * CLng(FreeImage.GetHeight(dib)) / FreeImage.GetResolutionY(dib)) / 822.24, Integer)
                    Guion = "---"
                Else
                    Guion = vbCrLf
                End If
                ' TextoTemp starts with a single slot and grows by one slot each time the text
                ' moves on to a new page.
                ReDim TextoTemp(0)

                For Each row As String In OTemp
                    ' Only letters, digits, whitespace, underscore, hyphen and @ are kept, and the
                    ' result is trimmed. Rows that end up empty do not add to contLinea.
                    row = quitarBasura(row)
                    row = row.Trim
                    If String.IsNullOrEmpty(row) = False Then
                        TextoTemp(paginaActual) &= row & Guion
                        contLinea += 1
                    End If

                    If numPaginas > 1 Then
                        If (paginaActual < (numPaginas - 1)) Then
                            ' The Nothing check stops a blank row from moving on again while
                            ' contLinea is still a multiple of corte and the new slot is empty.
                            ' With corte 61, 3 pages and 200 non-empty rows, the slots get 61, 61
                            ' and 78 lines, because the last page takes what remains.
                            If (contLinea > 0 AndAlso Not TextoTemp(paginaActual) Is Nothing AndAlso (contLinea Mod corte = 0)) Then
                                paginaActual += 1
                                ReDim Preserve TextoTemp(paginaActual)
                            End If
                        End If
                    End If
                Next

                Dim cb As PdfContentByte = pdfWriter.DirectContent

                For f As Integer = 0 To numPaginas - 1
                    If f > 0 Then
                        dib = FreeImage.LockPage(multibitmap, f)
                        If dib.IsNull = False Then
                            document.SetPageSize(New Rectangle(CSng(72L * CLng(FreeImage.GetWidth(dib)) / FreeImage.GetResolutionX(dib)), CSng(72L * CLng(FreeImage.GetHeight(dib)) / FreeImage.GetResolutionY(dib))))
                            document.NewPage()
                        End If
                    End If
                    If dib.IsNull = False Then
                        Dim resolucionX As Integer = CInt(FreeImage.GetResolutionX(dib))
                        Dim streamTif = FreeImage.OpenMemory(IntPtr.Zero, 0)
                        If Path.GetExtension(imagentif).ToLower().Contains("tif") Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_TIFF, dib, streamTif, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                        ElseIf Path.GetExtension(imagentif).ToLower() = ".jpg" OrElse Path.GetExtension(imagentif).ToLower() = ".jpeg" Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_JPEG, dib, streamTif, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                        ElseIf Path.GetExtension(imagentif).ToLower() = ".png" Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_PNG, dib, streamTif, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                        Else
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_BMP, dib, streamTif, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                        End If

                        Dim buf As IntPtr = IntPtr.Zero
                        Dim sz As Integer = 0
                        FreeImage.AcquireMemory(streamTif, buf, sz)
                        If sz = 0 Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_BMP, dib, streamTif, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                            buf = IntPtr.Zero
                            sz = 0
                            FreeImage.AcquireMemory(streamTif, buf, sz)
                        End If
                        'Aunque pido memoria +1 despues copio sz, por ende siempre me dara 1 byte de basura, pero buf estra rellenado con el elemento
                        Dim myImageData(sz) As Byte
                        Marshal.Copy(buf, myImageData, 0, sz)
                        Dim memoryStreamIter As New MemoryStream(myImageData)
                        FreeImage.CloseMemory(streamTif)
                        Dim iTextSharpImg = Image.GetInstance(memoryStreamIter.ToArray)
                        memoryStreamIter.Close()
                        iTextSharpImg.ScalePercent(((72.0! / resolucionX) * 100), ((72.0! / FreeImage.GetResolutionY(dib)) * 100))
                        iTextSharpImg.SetAbsolutePosition(0, 0)
                        cb.AddImage(iTextSharpImg, True)

                        ' Only pages up to the last filled slot get text, and each block is
                        ' written as an 8 pt Courier paragraph after that page's image.
                        If f < TextoTemp.Length Then
                            document.Add(New Paragraph(TextoTemp(f), New iTextSharp.text.Font(iTextSharp.text.FontFactory.GetFont("Courier", 8.0!, 0))))
                        End If

                        If multibitmap.IsNull Then
                            FreeImage.Unload(dib)
                        Else
                            FreeImage.UnlockPage(multibitmap, dib, False)
                        End If
                        dib = Nothing
                    End If
                Next
                If multibitmap.IsNull = False Then
                    FreeImage.CloseMultiBitmap(multibitmap, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                    multibitmap = Nothing
                End If
            Else
                codError = 3
            End If
        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            ' Any exception sets 500, and the later Excepciones lookup is skipped so ex.Message
            ' stays the recorded message.
            codError = 500
        Finally
            Try
                If multibitmap.IsNull = False Then
                    If dib.IsNull = False Then
                        FreeImage.UnlockPage(multibitmap, dib, False)
                    End If
                    FreeImage.CloseMultiBitmap(multibitmap, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                End If
                ' document is still Nothing when the exception came before it was assigned.
                If document IsNot Nothing Then
                    document.Close()
                End If
                GC.Collect()
                GC.WaitForPendingFinalizers()
            Catch exCerrar As Exception
                ' A cleanup error is recorded only if no exception was recorded earlier.
                If codError <> 500 Then
                    m_UltimaExcepcion = exCerrar.Message
                    codError = 500
                End If
            End Try
        End Try
        If codError <> 500 Then
            m_UltimaExcepcion = Excepciones(codError)
        End If
        Return codError
    End Function
    ''' <summary>
    ''' Builds a copy of str that keeps only letters, digits, whitespace, underscore, hyphen and @,
    ''' so "Fecha: 01/02." becomes "Fecha 0102".
    ''' </summary>
    Private Function quitarBasura(str As String) As String
        Dim linea As String = ""
        For c As Integer = 0 To str.Length - 1
            If Char.IsLetterOrDigit(str.Chars(c)) Or Char.IsWhiteSpace(str.Chars(c)) Or str.Chars(c) = "_"c Or str.Chars(c) = "-"c Or str.Chars(c) = "@"c Then
                linea &= str.Chars(c)
            End If
        Next
        Return linea
    End Function
    ''' <summary>
    ''' Same as the four-argument ConvertirPDF, but passes Nothing for InTextoClave, so no document
    ''' keywords are added.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function ConvertirPDF(ByVal imagentif As String, ByVal texto As String, ByRef rutaPDF As String) As Integer
        Return ConvertirPDF(imagentif, texto, Nothing, rutaPDF)
    End Function
End Class
