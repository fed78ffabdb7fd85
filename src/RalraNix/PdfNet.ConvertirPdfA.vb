' Converts a raster image (a single-page or multi-page TIFF, a JPEG, a PNG, or any other file
' FreeImage can load) into a PDF/A-1b file with one PDF page per image page, each sized so the
' image keeps its physical size. FreeImage loads the pixels and re-encodes each page into a memory
' buffer. iTextSharp wraps those bytes as an image, adds an sRGB output intent and, on request,
' adds Info entries from the shared oMetaDatos store. The Boolean overload writes next to the
' source file; the numeric overloads write to a path the caller gives and add text paragraphs to
' the pages. The CSV variants first store an entry in oMetaDatos and then call the matching
' converter with metadata switched on, so that entry reaches the PDF.
Imports FreeImageAPI
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class PdfNet

    ''' <summary>
    ''' Writes the PDF in the source folder with the same base name and a .pdf extension, replacing
    ''' any existing file of that name. Returns False when the component is not validated, when no
    ''' image could be loaded, or when any step throws, and leaves the failure text in
    ''' m_UltimaExcepcion.
    ''' </summary>
    <ComVisible(True)>
    Public Function convertirPDFA(ByVal rutaTiff As String, Optional ByVal agnadirMetadatos As Boolean = False) As Boolean
        If Not validado Then
            m_UltimaExcepcion = Excepciones(10)
            Return False
        End If

        ' Records failures from both the main body and the cleanup in Finally, so an error while
        ' closing after a good write still makes the method return False.
        Dim fracasado As Boolean = False

        Dim document As Document = Nothing
        Dim salida As FileStream = Nothing
        Dim fic As FIMULTIBITMAP = Nothing
        Dim FIBmp As FIBITMAP

        Try

            ' Any extension containing "tif", such as .tif or .tiff, goes through the multi-page
            ' API, opened read-only without creating a file; other files load as one bitmap. If
            ' the TIFF has zero pages, FIBmp stays null and the method leaves through the Else
            ' branch, returning False.
            If Path.GetExtension(rutaTiff).ToLower.Contains("tif") Then
                fic = FreeImage.OpenMultiBitmap(FreeImage.GetFIFFromFilename(rutaTiff), rutaTiff, False, True, True, 0)
                If Not fic.IsNull Then
                    If FreeImage.GetPageCount(fic) > 0 Then
                        FIBmp = FreeImage.LockPage(fic, 0)
                    End If
                End If
            Else
                FIBmp = FreeImage.LoadEx(rutaTiff)
            End If

            ' Inicio el fichero PDF
            If Not FIBmp.IsNull Then

                ' The page size in points is pixels × 72 / DPI on each axis. For example, 1700 ×
                ' 2200 pixels at 200 dpi gives a page of 612 × 792 points.
                Dim documentSize As New Rectangle(CSng((72 * FreeImage.GetWidth(FIBmp)) / FreeImage.GetResolutionX(FIBmp)), CSng((72 * FreeImage.GetHeight(FIBmp)) / FreeImage.GetResolutionY(FIBmp)))

                ' For example, "C:\scans\doc.tif" produces "C:\scans\doc.pdf".
                Dim NombreResultado As String = Path.Combine(Path.GetDirectoryName(rutaTiff), Path.GetFileNameWithoutExtension(rutaTiff) + ".pdf")

                document = New Document(documentSize)
                Dim output As FileStream = New FileStream(NombreResultado, FileMode.Create, System.IO.FileAccess.Write)

                Dim writer As PdfWriter = PdfWriter.GetInstance(document, output)
                ' Keeps the stream so that Finally can close it even when a later step throws.
                salida = output
                ' The PDF/A-1b conformance level is set before document.Open(), so it is already
                ' in force when iTextSharp starts writing content.
                writer.PDFXConformance = PdfWriter.PDFA1B
                ' Obtengo el número de imagenes contenidas en el fichero TIFF
                Dim intNumPaginasTiff As Integer = 1
                If Not fic.IsNull Then
                    intNumPaginasTiff = FreeImage.GetPageCount(fic)
                End If

                ' Abro el documento PDF para escribirlo
                document.Open()

                ' Create the XMP Metadata
                writer.CreateXmpMetadata()

                ' Info entries are copied only when oMetaDatos has been initialised and the caller
                ' asked for metadata. Each key becomes a PDF name and each value its ToString
                ' text, so a Nothing value throws and the conversion fails.
                If oMetaDatos.bYaInicializado Then
                    If agnadirMetadatos Then

                        Dim metadatosHashTable As IDictionary = oMetaDatos.ObtenerInfo
                        If Not metadatosHashTable Is Nothing Then

                            Dim enumHash As IDictionaryEnumerator = metadatosHashTable.GetEnumerator()
                            Dim nextObject As DictionaryEntry
                            While enumHash.MoveNext
                                nextObject = enumHash.Current
                                writer.Info.Put(New PdfName(nextObject.Key.ToString()), New PdfString(nextObject.Value.ToString()))
                            End While
                        End If
                    End If
                End If
                ' Get a dictionary.
                Dim pdfOutputIntent As PdfDictionary = New PdfDictionary(PdfName.OUTPUTINTENT)

                ' Create the dictionary, passing the colour profile.
                pdfOutputIntent.Put(PdfName.OUTPUTCONDITIONIDENTIFIER, New PdfString("sRGB IEC61966-2.1"))
                pdfOutputIntent.Put(PdfName.INFO, New PdfString("sRGB IEC61966-2.1"))
                pdfOutputIntent.Put(PdfName.S, PdfName.GtsPdfa1)
                ' The sRGB profile is read from the Windows colour folder under the system
                ' directory. If that file is absent, GetInstance throws and the conversion fails.
                Dim ICC As IccProfile = IccProfile.GetInstance(Environment.GetFolderPath(Environment.SpecialFolder.System) & "\spool\drivers\color\sRGB Color Space Profile.icm")
                Dim ICCProfile_ As PdfICCBased = New PdfICCBased(ICC)
                ICCProfile_.Remove(PdfName.ALTERNATE)
                pdfOutputIntent.Put(PdfName.DESTOUTPUTPROFILE, writer.AddToBody(ICCProfile_).IndirectReference)

                writer.ExtraCatalog.Put(PdfName.OUTPUTINTENTS, New PdfArray(pdfOutputIntent))

                ' Create direct content object
                Dim directContent As PdfContentByte = writer.DirectContent
                ' Recorro el documento TIFF convirtiendo cada página del mismo a formato PDF
                For i As Integer = 0 To intNumPaginasTiff - 1
                    ' Page 0 reuses the bitmap locked before the loop, and each later page is
                    ' locked here. The page size has to be set before NewPage() because iTextSharp
                    ' applies it to the next page it starts. If a page fails to lock, no page is
                    ' started and that image is skipped.
                    If i > 0 Then
                        FIBmp = FreeImage.LockPage(fic, i)
                        If Not FIBmp.IsNull Then
                            document.SetPageSize(New Rectangle(CSng((72 * FreeImage.GetWidth(FIBmp)) / FreeImage.GetResolutionX(FIBmp)), CSng((72 * FreeImage.GetHeight(FIBmp)) / FreeImage.GetResolutionY(FIBmp))))
                            document.NewPage()
                        End If
                    End If
                    If Not FIBmp.IsNull Then

                        Dim resx As Integer = CInt(FreeImage.GetResolutionX(FIBmp))
                        Dim m As FIMEMORY = FreeImage.OpenMemory()

                        ' The format is chosen by extension: TIFF input is re-encoded as TIFF,
                        ' .jpg and .jpeg as JPEG, .png as PNG, and anything else as BMP.
                        If Path.GetExtension(rutaTiff).ToLower.Contains("tif") Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_TIFF, FIBmp, m, 0)
                        Else
                            If Path.GetExtension(rutaTiff).ToLower = ".jpg" OrElse Path.GetExtension(rutaTiff).ToLower = ".jpeg" Then
                                FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_JPEG, FIBmp, m, 0)
                            Else
                                If Path.GetExtension(rutaTiff).ToLower = ".png" Then
                                    FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_PNG, FIBmp, m, 0)
                                Else
                                    FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_BMP, FIBmp, m, 0)
                                End If
                            End If
                        End If

                        Dim mptr As IntPtr = IntPtr.Zero
                        Dim msize As Integer = 0
                        FreeImage.AcquireMemory(m, mptr, msize)

                        ' A size of zero means the chosen encoder wrote nothing. The page is then
                        ' re-encoded as BMP into the same memory stream, and the buffer is
                        ' acquired again.
                        If msize = 0 Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_BMP, FIBmp, m, 0)

                            mptr = IntPtr.Zero
                            msize = 0
                            FreeImage.AcquireMemory(m, mptr, msize)
                        End If

                        ' Copy the memory to a managed byte array
                        Dim bytes() As Byte = New Byte(0 To msize) {}

                        ' AcquireMemory returns a pointer into memory that FreeImage owns, so the
                        ' bytes must be copied out before CloseMemory releases it.
                        Marshal.Copy(mptr, bytes, 0, msize)

                        ' Close the memory (and free remaining part is applicable)
                        FreeImage.CloseMemory(m)

                        ' Scaling each axis by 72/DPI × 100 percent makes the image fill the page
                        ' computed above. At 200 dpi the factor is 36%, and 1700 pixels × 0.36 =
                        ' 612 points, which is the page width. Position (0,0) is the lower-left
                        ' corner.
                        Dim img As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(bytes)
                        ' Para documentos PDFA hay que forzar a que la escala total del documento sea del 100%
                        img.ScalePercent(CSng(72.0F / CSng(resx)) * 100, CSng(72.0F / CSng(FreeImage.GetResolutionY(FIBmp))) * 100)
                        img.SetAbsolutePosition(0, 0)
                        directContent.AddImage(img, True)
                        ' A standalone bitmap is freed with Unload, while a locked TIFF page is
                        ' returned with UnlockPage without saving changes. FIBmp is then cleared
                        ' so that Finally does not release it a second time.
                        If fic.IsNull Then
                            FreeImage.Unload(FIBmp)
                        Else
                            FreeImage.UnlockPage(fic, FIBmp, 0)
                        End If
                        FIBmp = Nothing

                    End If
                Next
                ' Setting fic to Nothing after closing makes the IsNull check in Finally skip a
                ' second close.
                If Not fic.IsNull Then
                    FreeImage.CloseMultiBitmap(fic, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                    fic = Nothing
                End If

            Else
                ' Reached when no bitmap could be obtained, for example with an unreadable file or
                ' an empty TIFF. Finally still runs after this Return.
                FreeImage.CloseMultiBitmap(fic, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                fic = Nothing
                Return False
            End If

        Catch ex As Exception
            ' Keeps the full exception text, stack trace included, whereas the numeric overloads
            ' keep only Message.
            m_UltimaExcepcion = ex.ToString
            fracasado = True
        Finally

            Try
                ' After an exception inside the loop, the current page may still be locked, so it
                ' is unlocked before the multi-page bitmap is closed.
                If Not fic.IsNull Then
                    If Not FIBmp.IsNull Then
                        FreeImage.UnlockPage(fic, FIBmp, False)
                    End If
                    FreeImage.CloseMultiBitmap(fic, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                End If

                Try

                    ' Closing the document completes the PDF, and the file stream is closed
                    ' afterwards. A close error is appended to any earlier message rather than
                    ' replacing it.
                    If document IsNot Nothing Then
                        document.Close()
                    End If
                    If salida IsNot Nothing Then salida.Close()

                Catch ex As Exception
                    If fracasado = True Then
                        m_UltimaExcepcion = m_UltimaExcepcion & vbNewLine & "Puede que que document.Close() no se haya ejecutado correctamente. Excepcion: " & ex.ToString
                    Else
                        m_UltimaExcepcion = "Puede que que document.Close() no se haya ejecutado correctamente. Excepcion: " & ex.ToString
                        fracasado = True
                    End If
                End Try

                GC.Collect()
                GC.WaitForPendingFinalizers()
            Catch ex As Exception

                If fracasado Then
                    m_UltimaExcepcion = m_UltimaExcepcion & vbNewLine & "Puede que que FileStream.Close() no se haya ejecutado correctamente. Excepcion: " & ex.ToString
                Else
                    m_UltimaExcepcion = ex.ToString
                    fracasado = True
                End If
            End Try

        End Try

        If fracasado Then
            Return False
        Else
            Return True

        End If
    End Function

    ''' <summary>
    ''' Gets a value from obtenerHashDocumentoYCertificado for the document and certificate and
    ''' stores it in oMetaDatos under C_TituloMetadatoCSV. When that value is null or empty, nothing
    ''' is stored and the function returns False. The entry only reaches a PDF when a converter
    ''' later runs with metadata enabled.
    ''' </summary>
    Private Function annadirMetadatoCSV(ByVal rutaDocumento As String, ByVal rutaCertificado As String, ByVal password As String) As Boolean

        Dim CSV As String = String.Empty

        CSV = obtenerHashDocumentoYCertificado(rutaCertificado, password, rutaDocumento)
        If String.IsNullOrEmpty(CSV) = False Then
            oMetaDatos.AnnadirMetaDato(C_TituloMetadatoCSV, CSV)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The Boolean from annadirMetadatoCSV is not checked, so the PDF is still produced when no CSV
    ''' value was obtained, just without that entry. Metadata is forced on for the conversion.
    ''' </summary>
    <ComVisible(True)>
    Public Function convertirPDFAconCSVYMetadatos(ByVal rutaTiff As String, ByVal rutaCertificado As String, ByVal password As String) As Boolean
        annadirMetadatoCSV(rutaTiff, rutaCertificado, password)
        Return convertirPDFA(rutaTiff, True)
    End Function

    <ComVisible(True)>
    Public Function ConvertirPDFA(ByVal imagentif As String, ByVal texto As String, ByRef rutaPDF As String, Optional ByVal agnadirMetadatos As Boolean = False) As Integer
        Return ConvertirPDFA(imagentif, texto, Nothing, rutaPDF, agnadirMetadatos)
    End Function

    ''' <summary>
    ''' Stores the CSV entry and then runs the numeric converter with metadata on; the CSV result is
    ''' ignored here as well.
    ''' </summary>
    <ComVisible(True)>
    Public Function convertirPDFAconCSVYMetadatos(ByVal rutaTiff As String, ByVal texto As String, ByRef rutaPDF As String, ByVal rutaCertificado As String, ByVal password As String) As Integer
        annadirMetadatoCSV(rutaTiff, rutaCertificado, password)
        Return ConvertirPDFA(rutaTiff, texto, rutaPDF, True)
    End Function

    ''' <summary>
    ''' Writes the PDF to rutaPDF and adds text to the pages. It returns 10 when not validated, 3
    ''' when no image could be loaded and 500 after an exception; otherwise it returns whatever
    ''' ResolverRuta gave. m_UltimaExcepcion receives Excepciones(code) for every code except 500,
    ''' which keeps the exception message.
    ''' </summary>
    <ComVisible(True)>
    Public Function ConvertirPDFA(ByVal imagentif As String, ByVal texto As String, ByVal InTextoClave As String, ByRef rutaPDF As String, Optional ByVal agnadirMetadatos As Boolean = False) As Integer

        If Not validado Then
            m_UltimaExcepcion = Excepciones(10)
            Return 10
        End If

        Dim codRetorno As Integer = 0

        Dim textoPaginas() As String

        ' The result of ResolverRuta becomes the return code unless a later step sets 3 or 500,
        ' and the conversion goes ahead whatever that value is.
        codRetorno = ResolverRuta(rutaPDF)
        Dim fic As FIMULTIBITMAP = Nothing
        Dim FIBmp As FIBITMAP
        Dim document As Document = Nothing

        Try

            If Path.GetExtension(imagentif).ToLower.Contains("tif") Then
                fic = FreeImage.OpenMultiBitmap(FreeImage.GetFIFFromFilename(imagentif), imagentif, False, True, True, 0)
                If Not fic.IsNull Then
                    If FreeImage.GetPageCount(fic) > 0 Then
                        FIBmp = FreeImage.LockPage(fic, 0)
                    End If
                End If
            Else
                FIBmp = FreeImage.LoadEx(imagentif)
            End If

            ' Inicio el fichero PDF
            If Not FIBmp.IsNull Then

                Dim intNumPaginasTiff As Integer = 1
                If Not fic.IsNull Then
                    intNumPaginasTiff = FreeImage.GetPageCount(fic)
                End If

                Dim documentSize As New Rectangle(CSng((72 * FreeImage.GetWidth(FIBmp)) / FreeImage.GetResolutionX(FIBmp)), CSng((72 * FreeImage.GetHeight(FIBmp)) / FreeImage.GetResolutionY(FIBmp)))

                document = New Document(documentSize)
                Dim output As FileStream = New FileStream(rutaPDF, FileMode.Create, System.IO.FileAccess.Write)

                Dim writer As PdfWriter = PdfWriter.GetInstance(document, output)
                writer.PDFXConformance = PdfWriter.PDFA1B
                Dim menssage As String
                ' The text is read as a file only when it ends in ".txt" (case-sensitive) and the
                ' file exists. Any other value is written as literal text. The file is decoded as
                ' UTF-8, or as the system ANSI code page when the bytes are not valid UTF-8.
                If texto.EndsWith(".txt") AndAlso File.Exists(texto) Then
                    Dim fic2 As Stream = New FileStream(texto, FileMode.Open, FileAccess.Read)
                    Dim b As Byte() = New Byte(fic2.Length) {}
                    Try
                        fic2.Read(b, 0, b.Length)
                        If b.Length > 0 Then
                            Try
                                menssage = New System.Text.UTF8Encoding(False, True).GetString(b)
                            Catch exDecodificar As System.Text.DecoderFallbackException
                                menssage = System.Text.Encoding.Default.GetString(b)
                            End Try
                        End If
                    Finally
                        fic2.Close()

                    End Try
                Else
                    menssage = texto
                End If
                ' When m_PalabrasClave is set, it is appended after a space, so it becomes part of
                ' the final line of text.
                If (Not (String.IsNullOrEmpty(m_PalabrasClave))) Then
                    menssage &= " " & m_PalabrasClave
                End If

                ' Abro el documento PDF para escribirlo
                document.Open()

                ' Create the XMP Metadata
                writer.CreateXmpMetadata()
                ' When InTextoClave is supplied, it becomes the document's Keywords entry.
                If Not InTextoClave Is Nothing Then document.AddKeywords(InTextoClave)
                If oMetaDatos.bYaInicializado Then
                    If agnadirMetadatos Then

                        Dim metadatosHashTable As IDictionary = oMetaDatos.ObtenerInfo
                        If Not metadatosHashTable Is Nothing Then

                            Dim enumHash As IDictionaryEnumerator = metadatosHashTable.GetEnumerator()
                            Dim nextObject As DictionaryEntry
                            While enumHash.MoveNext
                                nextObject = enumHash.Current
                                writer.Info.Put(New PdfName(nextObject.Key.ToString()), New PdfString(nextObject.Value.ToString()))
                            End While
                        End If
                    End If
                End If

                ' Get a dictionary.
                Dim pdfOutputIntent As PdfDictionary = New PdfDictionary(PdfName.OUTPUTINTENT)

                ' Create the dictionary, passing the colour profile.
                pdfOutputIntent.Put(PdfName.OUTPUTCONDITIONIDENTIFIER, New PdfString("sRGB IEC61966-2.1"))
                pdfOutputIntent.Put(PdfName.INFO, New PdfString("sRGB IEC61966-2.1"))
                pdfOutputIntent.Put(PdfName.S, PdfName.GtsPdfa1)
                Dim ICC As IccProfile = IccProfile.GetInstance(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.System), "spool\drivers\color\sRGB Color Space Profile.icm"))

                Dim ICCProfile_ As PdfICCBased = New PdfICCBased(ICC)
                ICCProfile_.Remove(PdfName.ALTERNATE)
                pdfOutputIntent.Put(PdfName.DESTOUTPUTPROFILE, writer.AddToBody(ICCProfile_).IndirectReference)

                writer.ExtraCatalog.Put(PdfName.OUTPUTINTENTS, New PdfArray(pdfOutputIntent))

                ' After splitting, each line is passed through quitarBasura and trimmed. Lines
                ' that end up empty are skipped and do not count toward a page.
                Dim Lineas() As String = menssage.Split(vbCrLf)
                Dim contLinea As Integer = 0
                Dim contPagina As Integer = 0
                ' The lines per page grow with the page height: an 842-point page gives CInt(60 ×
                ' 842 / 822.24) = 61. The estimate below uses the raw line count, blank lines
                ' included. If it says the text needs more pages than the image has, the limit
                ' switches to the 90 factor and lines are joined with "---" instead of line
                ' breaks. For example, 200 lines on 2 such pages gives Int(200/61) = 3 > 2, so the
                ' limit becomes 92.
                Dim lineasPorPagina As Integer = CInt(60 * ((72 * FreeImage.GetHeight(FIBmp)) / FreeImage.GetResolutionY(FIBmp)) / 822.24)
                Dim salto As String
                If Int(Lineas.Length / lineasPorPagina) > intNumPaginasTiff Then
                    lineasPorPagina = CInt(90 * ((72 * FreeImage.GetHeight(FIBmp)) / FreeImage.GetResolutionY(FIBmp)) / 822.24)
                    salto = "---"
                Else
                    salto = vbCrLf
                End If

                ReDim textoPaginas(0)
                For Each Linea As String In Lineas
                    Linea = quitarBasura(Linea).Trim
                    If Not String.IsNullOrEmpty(Linea) Then

                        textoPaginas(contPagina) &= Linea & salto
                        contLinea += 1

                    End If

                    ' The page index only advances while a later image page exists, and only when
                    ' the count of non-empty lines reaches a multiple of lineasPorPagina. All
                    ' remaining lines collect on the last page, and a single-image input puts all
                    ' its text on one page.
                    If intNumPaginasTiff > 1 AndAlso contPagina < intNumPaginasTiff - 1 Then
                        If contLinea > 0 AndAlso Not textoPaginas(contPagina) Is Nothing Then
                            If contLinea Mod lineasPorPagina = 0 Then
                                contPagina += 1
                                ReDim Preserve textoPaginas(contPagina)

                            End If
                        End If
                    End If

                Next
                ' Arial is loaded from the Fonts folder next to the system directory and embedded
                ' with CP1252 encoding, because PDF/A needs embedded fonts. A missing font file
                ' throws, which gives code 500.
                Dim ArialUni As BaseFont = BaseFont.CreateFont(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.System), "..\Fonts\arial.ttf"), BaseFont.CP1252, BaseFont.EMBEDDED)
                'Fuente para escribir el texto en el PDF
                Dim ArialUniBig As New Font(ArialUni, 8, Font.Normal)

                ' Create direct content object
                Dim directContent As PdfContentByte = writer.DirectContent
                ' Recorro el documento TIFF convirtiendo cada página del mismo a formato PDF
                For i As Integer = 0 To intNumPaginasTiff - 1
                    ' The page handling is the same as in the Boolean converter: the size is set
                    ' before NewPage(), and a page that fails to lock is skipped.
                    If i > 0 Then
                        FIBmp = FreeImage.LockPage(fic, i)
                        If Not FIBmp.IsNull Then
                            document.SetPageSize(New Rectangle(CSng((72 * FreeImage.GetWidth(FIBmp)) / FreeImage.GetResolutionX(FIBmp)), CSng((72 * FreeImage.GetHeight(FIBmp)) / FreeImage.GetResolutionY(FIBmp))))
                            document.NewPage()
                        End If
                    End If
                    If Not FIBmp.IsNull Then

                        Dim resx As Integer = CInt(FreeImage.GetResolutionX(FIBmp))
                        Dim m As FIMEMORY = FreeImage.OpenMemory()

                        If Path.GetExtension(imagentif).ToLower.Contains("tif") Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_TIFF, FIBmp, m, 0)
                        Else
                            If Path.GetExtension(imagentif).ToLower = ".jpg" OrElse Path.GetExtension(imagentif).ToLower = ".jpeg" Then
                                FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_JPEG, FIBmp, m, 0)
                            Else
                                If Path.GetExtension(imagentif).ToLower = ".png" Then
                                    FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_PNG, FIBmp, m, 0)
                                Else
                                    FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_BMP, FIBmp, m, 0)
                                End If
                            End If
                        End If

                        Dim mptr As IntPtr = IntPtr.Zero
                        Dim msize As Integer = 0
                        FreeImage.AcquireMemory(m, mptr, msize)

                        If msize = 0 Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_BMP, FIBmp, m, 0)

                            mptr = IntPtr.Zero
                            msize = 0
                            FreeImage.AcquireMemory(m, mptr, msize)
                        End If

                        ' Copy the memory to a managed byte array
                        Dim bytes() As Byte = New Byte(0 To msize) {}

                        Marshal.Copy(mptr, bytes, 0, msize)

                        Dim memory As New MemoryStream(bytes)

                        ' Close the memory (and free remaining part is applicable)
                        FreeImage.CloseMemory(m)

                        Dim img As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(memory.ToArray())
                        memory.Close()
                        ' Para documentos PDFA hay que forzar a que la escala total del documento sea del 100%
                        img.ScalePercent(CSng(72.0F / CSng(resx)) * 100, CSng(72.0F / CSng(FreeImage.GetResolutionY(FIBmp))) * 100)
                        img.SetAbsolutePosition(0, 0)
                        directContent.AddImage(img, True)

                        If i < textoPaginas.Length Then
                            document.Add(New Paragraph(textoPaginas(i), ArialUniBig))
                        End If

                        If fic.IsNull Then
                            FreeImage.Unload(FIBmp)
                        Else
                            FreeImage.UnlockPage(fic, FIBmp, 0)
                        End If
                        FIBmp = Nothing

                    End If
                Next
                If Not fic.IsNull Then
                    FreeImage.CloseMultiBitmap(fic, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                    fic = Nothing
                End If
            Else
                ' Reached when no bitmap could be obtained from the input file.
                codRetorno = 3
            End If

        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            codRetorno = 500
        Finally

            Try
                ' This cleanup is the same as in the Boolean converter: a page still locked after
                ' an exception is unlocked before the multi-page bitmap closes.
                If Not fic.IsNull Then
                    If Not FIBmp.IsNull Then
                        FreeImage.UnlockPage(fic, FIBmp, False)
                    End If
                    FreeImage.CloseMultiBitmap(fic, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                End If

                If document IsNot Nothing Then
                    document.Close()
                End If

                GC.Collect()
                GC.WaitForPendingFinalizers()

            Catch ex As Exception
                m_UltimaExcepcion = ex.Message
                codRetorno = 500
            End Try
        End Try
        ' Code 500 keeps the exception message stored above. Any other code, including a success
        ' code, replaces m_UltimaExcepcion with its Excepciones entry.
        If codRetorno <> 500 Then
            m_UltimaExcepcion = Excepciones(codRetorno)
        End If

        Return codRetorno
    End Function

    ''' <summary>
    ''' Stores the CSV entry, ignoring whether that worked, and then converts with keywords and
    ''' metadata enabled.
    ''' </summary>
    <ComVisible(True)>
    Public Function convertirPDFAconCSVYMetadatos(ByVal imagentif As String, ByVal texto As String, ByVal InTextoClave As String, ByRef rutaPDF As String, ByVal rutaCertificado As String, ByVal password As String) As Integer
        annadirMetadatoCSV(imagentif, rutaCertificado, password)
        Return ConvertirPDFA(imagentif, texto, InTextoClave, rutaPDF, True)
    End Function

End Class
