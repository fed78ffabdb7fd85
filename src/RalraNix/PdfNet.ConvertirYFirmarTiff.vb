' Builds PDF files from input files for COM callers and returns an integer status code.
' ConvertirPDF appends text files, raster images and each frame of TIFF files to one output PDF,
' sizing every image page to the image's physical size. ConvertirYFirmarTiff renders an image or
' multipage TIFF through FreeImage into an in-memory PDF, then reopens those bytes with PdfStamper
' and signs them. The key comes from a PKCS#12 file or from a certificate-store entry, with
' optional visible signature, CSV metadata and timestamping. Both methods first check validado and
' pass rutaPDF through ResolverRuta before writing. Unless the code is 500, both then set
' m_UltimaExcepcion from the Excepciones table.
Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Windows
Imports System.Runtime.InteropServices
Imports iTextSharp.text.xml
Imports FreeImageAPI
Imports System.Drawing
Imports RalraNix.ObmezaCaptura
Imports RalraNix.ObmezaCore.ObmezaUtiles
Imports System.IO

Partial Public Class PdfNet


    ''' <summary>
    ''' Writes the entries of ObjVarios in order, each starting on a new page. A missing file or an
    ''' unknown extension is written as its path in a paragraph. A failing text or image entry sets
    ''' code 2, and the remaining entries are still processed.
    ''' </summary>
    <ComVisible(True)>
    Public Function ConvertirPDF(ByVal ObjVarios() As String, ByRef rutaPDF As String) As Integer
        ' Without validation nothing is written and the code is 10.
        If Not validado Then
            m_UltimaExcepcion = Excepciones(10)
            Return 10
        End If
        Dim codError As Integer = 0
        codError = ResolverRuta(rutaPDF)

        ' The 50-point margins affect only paragraphs, because images are placed absolutely on the
        ' direct content.
        Dim doc As New Document(PageSize.A4, 50.0F, 50.0F, 50.0F, 50.0F)
        ' FileMode.Create truncates any existing file at rutaPDF. The stream is closed through
        ' doc.Close in the Finally below.
        Dim writer As PdfWriter = PdfWriter.GetInstance(doc, New FileStream(rutaPDF, FileMode.Create, FileAccess.Write))
        doc.Open()
        Dim cb As iTextSharp.text.pdf.PdfContentByte = writer.DirectContent
        Try
            For Each archivo As String In ObjVarios
                If IO.File.Exists(archivo) Then
                    ' The extension is compared in lower case, so ".TIF" and ".tif" take the same
                    ' branch.
                    Select Case IO.Path.GetExtension(archivo)?.ToLower()
                        Case ".txt"
                            Dim sr As New StreamReader(archivo)
                            Try
                                Dim Chunk As Paragraph
                                ' SetPageSize applies only to the next page, so A4 is restored
                                ' before NewPage after an earlier image page changed the size.
                                doc.SetPageSize(PageSize.A4)
                                doc.NewPage()
                                Chunk = New Paragraph(sr.ReadToEnd())
                                doc.Add(Chunk)
                                ' iTextSharp skips NewPage on an empty page, so the NewPage calls
                                ' around each entry do not produce blank pages.
                                doc.NewPage()
                            Catch ex As Exception
                                codError = 2
                            Finally
                                sr.Close()
                            End Try
                        Case ".bmp", ".jpeg", ".jpg", ".png"
                            Dim bmp = New Bitmap(archivo)
                            Dim ms As New MemoryStream
                            Try
                                ' Re-encoding to PNG hands iTextSharp one format whatever the
                                ' source image was.
                                bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                                Dim img As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(ms.ToArray)
                                ' The page size in points is pixels × 72 / dpi. For example, 2480
                                ' × 3508 pixels at 300 dpi gives 595.2 × 841.92 points.
                                doc.SetPageSize(New iTextSharp.text.Rectangle(72 * bmp.Width / bmp.HorizontalResolution,
                                                                              72 * bmp.Height / bmp.VerticalResolution))
                                doc.NewPage()
                                ' Scaling by 72/dpi × 100 draws one pixel per 1/dpi inch. At 300
                                ' dpi that is 24 %, so the image exactly fills the page sized
                                ' above.
                                img.ScalePercent(72.0F / bmp.HorizontalResolution * 100.0F, 72.0F / bmp.VerticalResolution * 100.0F)
                                img.SetAbsolutePosition(0, 0)
                                cb.AddImage(img)

                            Catch ex As Exception
                                codError = 2
                            Finally
                                ' Disposing the Bitmap releases its hold on the source file even
                                ' when conversion failed.
                                bmp.Dispose()
                                bmp = Nothing
                            End Try
                            doc.NewPage()
                        Case ".tif", ".tiff"
                            Dim bmp = New Bitmap(archivo)
                            ' Each page frame of the TIFF becomes its own PDF page.
                            For i As Integer = 0 To bmp.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page) - 1
                                Try
                                    ' After SelectActiveFrame, Save, Width and the resolutions
                                    ' refer to frame i, so each frame gets its own page size.
                                    bmp.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, i)
                                    Dim ms As New MemoryStream
                                    bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                                    Dim img As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(ms.ToArray)
                                    ms.Close()
                                    doc.SetPageSize(New iTextSharp.text.Rectangle(72 * bmp.Width / bmp.HorizontalResolution,
                                                                                  72 * bmp.Height / bmp.VerticalResolution))
                                    doc.NewPage()
                                    img.ScalePercent(72.0F / bmp.HorizontalResolution * 100.0F, 72.0F / bmp.VerticalResolution * 100.0F)
                                    img.SetAbsolutePosition(0, 0)
                                    cb.AddImage(img)
                                Catch ex As Exception
                                    ' A failing frame sets code 2, but the loop continues with the
                                    ' next frame.
                                    codError = 2
                                End Try
                                doc.NewPage()
                            Next
                            bmp.Dispose()
                            bmp = Nothing

                        ' An unsupported extension still produces a page, holding only the file
                        ' path.
                        Case Else
                            Dim Chunk As Paragraph
                            Chunk = New Paragraph(archivo)
                            doc.Add(Chunk)
                            doc.NewPage()
                    End Select

                Else
                    ' A missing file also gets a page with its path, so the entries stay in the
                    ' same order as ObjVarios.
                    Dim Chunk As Paragraph
                    Chunk = New Paragraph(archivo)
                    doc.Add(Chunk)
                    doc.NewPage()
                End If
            Next
        Finally
            ' Closing in Finally finishes the PDF and releases the output stream even when an
            ' exception escapes the loop.
            doc.Close()
        End Try
        ' For 500 the message already stored is kept; any other code, including 0, takes its text
        ' from Excepciones.
        If codError = 500 Then

        Else
            m_UltimaExcepcion = Excepciones(codError)
        End If
        Return codError
    End Function


    ''' <summary>
    ''' Same as the five-argument overload with no visible signature.
    ''' </summary>
    <ComVisible(True)>
    Public Function ConvertirYFirmarTiff(rutaTiff As String, ByRef rutaPDF As String, rutCertificado As String, password As String) As Integer
        Return ConvertirYFirmarTiff(rutaTiff, rutaPDF, rutCertificado, password, False)
    End Function

    ''' <summary>
    ''' Returns 10 when not validated and 3 when the input is missing or cannot be loaded. Returns
    ''' 500 with the exception message when loading or rendering fails, 11 on a WebException while
    ''' signing, and 5 on any other signing error.
    ''' </summary>
    <ComVisible(True)>
    Public Function ConvertirYFirmarTiff(rutaTiff As String, ByRef rutaPDF As String, rutCertificado As String, password As String, FirmaVisible As Boolean) As Integer
        If Not validado Then
            m_UltimaExcepcion = Excepciones(10)
            Return 10
        End If

        ' The input must exist before any FreeImage call is made.
        If Not File.Exists(rutaTiff) Then
            m_UltimaExcepcion = Excepciones(3)
            Return 3
        End If
        Dim codError As Integer = 0
        codError = ResolverRuta(rutaPDF)
        Try
            Dim multiBitmap As FIMULTIBITMAP
            Dim Bitmap As FIBITMAP
            ' Any extension containing "tif" is opened as a read-only multipage bitmap, with no
            ' new file created and its cache kept in memory.
            If IO.Path.GetExtension(rutaTiff).ToLower.Contains("tif") Then
                multiBitmap = FreeImage.OpenMultiBitmap(FreeImage.GetFIFFromFilename(rutaTiff),
                                                   rutaTiff, False, True, True, FREE_IMAGE_LOAD_FLAGS.DEFAULT)
                ' Only page 0 is locked here, so its size can set the first PDF page.
                If Not multiBitmap.IsNull AndAlso FreeImage.GetPageCount(multiBitmap) > 0 Then
                    Bitmap = FreeImage.LockPage(multiBitmap, 0)
                End If
            Else
                ' Other formats load as a single bitmap and multiBitmap stays null, which later
                ' selects the one-page path.
                Bitmap = FreeImage.LoadEx(rutaTiff)
            End If

            ' If no bitmap was obtained, nothing is written and the code is 3.
            If Not Bitmap.IsNull Then

                Dim rec As iTextSharp.text.Rectangle
                ' The PDF is built in memory because signing needs its complete bytes, both for
                ' PdfReader and for the CSV value.
                Dim ms As New MemoryStream()
                Dim doc As Document
                Try
                    ' This uses the same pixels × 72 / dpi rule as ConvertirPDF, with FreeImage
                    ' resolutions.
                    rec = New iTextSharp.text.Rectangle(
                                     CSng(72 * FreeImage.GetWidth(Bitmap) / FreeImage.GetResolutionX(Bitmap)),
                                     CSng(72 * FreeImage.GetHeight(Bitmap) / FreeImage.GetResolutionY(Bitmap)))
                    doc = New Document(rec)
                    Dim writer As PdfWriter = PdfWriter.GetInstance(doc, ms)
                    If Not String.IsNullOrEmpty(m_PalabrasClave) Then
                        doc.AddKeywords(m_PalabrasClave)
                    End If

                    doc.Open()

                    ' A single bitmap gives numpag 1, so the loop runs once.
                    Dim numpag As Integer = 1
                    If Not multiBitmap.IsNull Then
                        numpag = FreeImage.GetPageCount(multiBitmap)
                    End If
                    Dim cb As iTextSharp.text.pdf.PdfContentByte = writer.DirectContent
                    For i As Integer = 0 To numpag - 1
                        ' Page 0 was locked before the loop. Later pages are locked here, and the
                        ' page size is set before NewPage so the size applies to that page.
                        If i > 0 Then
                            Bitmap = FreeImage.LockPage(multiBitmap, i)
                            If Not Bitmap.IsNull Then
                                doc.SetPageSize(New iTextSharp.text.Rectangle(CSng(72 * FreeImage.GetWidth(Bitmap) / FreeImage.GetResolutionX(Bitmap)),
                                                                              CSng(72 * FreeImage.GetHeight(Bitmap) / FreeImage.GetResolutionY(Bitmap))))
                                doc.NewPage()
                            End If
                        End If
                        If Not Bitmap.IsNull Then
                            ' The horizontal resolution is captured before encoding and is used in
                            ' the scale factor below.
                            Dim resh As Integer = FreeImage.GetResolutionX(Bitmap)
                            ' An empty FreeImage memory stream grows to receive the PNG encoding.
                            Dim memory As FIMEMORY = FreeImage.OpenMemory(IntPtr.Zero, 0UI)
                            Dim types As FREE_IMAGE_FORMAT = FREE_IMAGE_FORMAT.FIF_PNG

                            FreeImage.SaveToMemory(types, Bitmap, memory, FREE_IMAGE_SAVE_FLAGS.DEFAULT)

                            ' now we need to allocate a byte array to store the data

                            Dim buffer As IntPtr = IntPtr.Zero
                            Dim size As Integer = 0
                            ' Copy the buffer from FreeImage for use in .NET
                            FreeImage.AcquireMemory(memory, buffer, size)
                            ' VB array bounds are inclusive, so data holds size + 1 bytes and
                            ' Marshal.Copy fills the first size of them.
                            Dim data As Byte() = New Byte(size) {}
                            ' The copy must happen before CloseMemory, because buffer points into
                            ' FreeImage's memory.
                            Marshal.Copy(buffer, data, 0, size)

                            ' Close the memory stream
                            FreeImage.CloseMemory(memory)

                            Dim img As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(data)
                            img.ScalePercent(72.0F / resh * 100.0F, 72.0F / FreeImage.GetResolutionY(Bitmap) * 100.0F)
                            img.SetAbsolutePosition(0, 0)
                            ' The True argument writes the image inline in the page content
                            ' stream.
                            cb.AddImage(img, True)
                            ' Each bitmap is released the way it was obtained: Unload for LoadEx,
                            ' or UnlockPage without saving changes for a locked page.
                            If multiBitmap.IsNull Then
                                FreeImage.Unload(Bitmap)
                            Else
                                FreeImage.UnlockPage(multiBitmap, Bitmap, False)
                            End If
                        End If

                    Next
                    ' The multipage handle is closed only after all pages have been unlocked.
                    If Not multiBitmap.IsNull Then
                        FreeImage.CloseMultiBitmap(multiBitmap, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                    End If

                Catch ex As Exception
                    m_UltimaExcepcion = ex.Message
                    ' Returning 500 here skips the final mapping, so m_UltimaExcepcion keeps
                    ' ex.Message. The Finally still closes doc.
                    Return 500
                Finally
                    ' MemoryStream.ToArray works even after the stream is closed, so the finished
                    ' bytes are read from ms below.
                    doc.Close()
                End Try

                'Firma digital
                Dim Csv As String = String.Empty
                ' The CSV value is computed from the certificate and the unsigned PDF bytes only
                ' when metadata needs it or the visible text contains the $CSV$ placeholder.
                If ponerMetadatoCSV OrElse (MostrarTextoPersonalizadoFirmaVisible AndAlso TextoPersonalizadoFirmaVisible.Contains("$CSV$")) Then
                    Csv = obtenerHashDocumentoByteArrayYCertificado(rutCertificado, password, ms.ToArray)
                End If
                ' An empty CSV value adds no metadata entry.
                If ponerMetadatoCSV AndAlso Not String.IsNullOrEmpty(Csv) Then
                    oMetaDatos.AnnadirMetaDato(C_TituloMetadatoCSV, Csv)
                End If

                Dim reader As New PdfReader(ms.ToArray())
                Dim fs As New FileStream(rutaPDF, FileMode.Create, FileAccess.Write)
                ' Passing NullChar keeps the PDF version, and append mode adds the signature as an
                ' incremental update after the unsigned bytes.
                Dim stamper As PdfStamper = PdfStamper.CreateSignature(reader, fs, ControlChars.NullChar, Nothing, True)

                If oMetaDatos.bYaInicializado Then
                    stamper.MoreInfo = oMetaDatos.ObtenerInfo
                    stamper.XmpMetadata = oMetaDatos.ObtenerStream
                End If

                ' rutCertificado has two meanings. An existing file path means a PKCS#12 file;
                ' anything else is searched as a serial number in the certificate store.
                Dim usaPfx As Boolean = File.Exists(rutCertificado)
                Dim pfx As Org.BouncyCastle.Pkcs.Pkcs12Store
                If usaPfx Then
                    pfx = CrearPkcs12Store(New FileStream(rutCertificado, FileMode.Open, FileAccess.Read), password.ToCharArray())
                End If

                Try
                    Dim appearance As PdfSignatureAppearance = stamper.SignatureAppearance
                    Dim aliasPfx As String

                    If usaPfx Then
                        ' The first alias holding a private key is used. If none does, aliasPfx
                        ' holds the last alias enumerated.
                        Dim aliases As System.Collections.IEnumerator = pfx.Aliases.GetEnumerator()
                        Do While aliases.MoveNext()
                            aliasPfx = CType(aliases.Current, String)
                            If pfx.IsKeyEntry(aliasPfx) Then
                                Exit Do
                            End If
                        Loop

                        Dim pk As Org.BouncyCastle.Crypto.AsymmetricKeyParameter = pfx.GetKey(aliasPfx).Key
                        ' The store's certificate chain is copied into a BouncyCastle array so
                        ' that chain(0), the signer, can feed the appearance and the timestamp
                        ' path.
                        Dim ce As Org.BouncyCastle.Pkcs.X509CertificateEntry() = pfx.GetCertificateChain(aliasPfx)
                        Dim ultimoCertficado As Integer = ce.Length - 1
                        Dim chain As Org.BouncyCastle.X509.X509Certificate() = New Org.BouncyCastle.X509.X509Certificate(ultimoCertficado) {}
                        For k As Integer = 0 To ce.Length - 1
                            chain(k) = ce(k).Certificate
                        Next
                        ' With the private key supplied, the stamper computes the signature itself
                        ' when it is closed.
                        appearance.SetCrypto(pk, chain, Nothing, PdfSignatureAppearance.WincerSigned)
                        appearance.Reason = m_RazondeFirma
                        appearance.Location = m_Localizacion
                        If FirmaVisible Then
                            If FirmaVisible Then
                                ' The signer's CN is shown in the visible rectangle together with
                                ' the CSV value.
                                Dim [nombre] As String = PdfPKCS7.GetSubjectFields(chain(0)).GetField("CN")
                                Me.realizarRectanguloFirmaVisible(appearance, [nombre], Csv)
                            End If
                        End If
                        If usarServicioSelladoTiempo Then
                            ' The key and signer certificate are repackaged into a new in-memory
                            ' PKCS#12 under the same password. It is then loaded as an exportable
                            ' X509Certificate2 so that TSASign.SignHashed receives a .NET
                            ' certificate.
                            Dim pfxTsp As Org.BouncyCastle.Pkcs.Pkcs12Store = CrearPkcs12Store()
                            Dim nombreCertificado = chain(0).SubjectDN.ToString()   ' la primera entrada es la del firmante
                            Dim certEntry As New Org.BouncyCastle.Pkcs.X509CertificateEntry(chain(0))
                            pfxTsp.SetCertificateEntry(nombreCertificado, certEntry)
                            pfxTsp.SetKeyEntry(nombreCertificado, New Org.BouncyCastle.Pkcs.AsymmetricKeyEntry(pk), {certEntry})
                            Dim random = New Org.BouncyCastle.Security.SecureRandom()
                            Dim pfxData = New System.IO.MemoryStream()
                            pfxTsp.Save(pfxData, password.ToCharArray(), random)
                            Dim certificadoTsp As New System.Security.Cryptography.X509Certificates.X509Certificate2(pfxData.ToArray(),
                                                                                                                     password,
                                                                                                                     System.Security.Cryptography.X509Certificates.X509KeyStorageFlags.Exportable Or System.Security.Cryptography.X509Certificates.X509KeyStorageFlags.PersistKeySet)
                            TSASign.SignHashed(certificadoTsp, chain, appearance, WebSelladoTiempo, UsuarioSelladoTiempo, PasswordSelladoTiempo)
                        End If
                    Else
                        Dim CertificadoSeleccionado As System.Security.Cryptography.X509Certificates.X509Certificate2
                        Dim certificatos As System.Security.Cryptography.X509Certificates.X509Certificate2Collection
                        Dim store As System.Security.Cryptography.X509Certificates.X509Store
                        Try
                            ' The parameterless X509Store opens the current user's personal store.
                            store = New System.Security.Cryptography.X509Certificates.X509Store()
                            store.Open(System.Security.Cryptography.X509Certificates.OpenFlags.ReadOnly)
                            ' With validOnly False, expired or untrusted certificates also match.
                            ' The first match is used.
                            certificatos = store.Certificates.Find(System.Security.Cryptography.X509Certificates.X509FindType.FindBySerialNumber, rutCertificado, False)
                            If certificatos.Count > 0 Then
                                CertificadoSeleccionado = certificatos.Item(0)
                            End If
                        Catch ex As Exception
                            m_UltimaExcepcion = ex.Message
                            codError = 500
                            Return codError
                        Finally
                            ' The store is closed on every path, including the Return in the
                            ' Catch.
                            store.Close()
                        End Try
                        Dim certParser As New Org.BouncyCastle.X509.X509CertificateParser()
                        ' The chain holds only the selected certificate, converted to BouncyCastle
                        ' form.
                        Dim chain As Org.BouncyCastle.X509.X509Certificate() = {certParser.ReadCertificate(CertificadoSeleccionado.RawData)}
                        ' No private key is given, so the signature bytes are produced below from
                        ' a manually computed hash.
                        appearance.SetCrypto(Nothing, chain, Nothing, PdfSignatureAppearance.WincerSigned)
                        appearance.Reason = m_RazondeFirma
                        appearance.Location = m_Localizacion
                        If FirmaVisible Then
                            If FirmaVisible Then
                                Dim [nombre] As String = PdfPKCS7.GetSubjectFields(chain(0)).GetField("CN")
                                Me.realizarRectanguloFirmaVisible(appearance, [nombre], Csv)
                            End If
                        End If
                        If Not usarServicioSelladoTiempo Then
                            '=== Otra forma !! === > Calcular el Hash de los bytes manualmente
                            Dim sig As PdfSignature = New PdfSignature(PdfName.AdobePpkms, PdfName.AdbePkcs7Sha1)
                            sig.Date = New PdfDate(appearance.SignDate)
                            sig.Name = PdfPKCS7.GetSubjectFields(chain(0)).GetField("CN")
                            If appearance.Reason <> Nothing Then
                                sig.Reason = appearance.Reason
                            End If
                            If appearance.Location <> Nothing Then
                                sig.Location = appearance.Location
                            End If

                            appearance.CryptoDictionary = sig

                            ' your key estimate
                            Dim contentEstimated As Integer = 4000
                            ' Prepare the document for signing
                            Dim exc As New System.util.NullValueDictionary(Of PdfName, Integer)()
                            ' Contents is written in hex with angle brackets, so 4000 bytes
                            ' reserve 4000 × 2 + 2 = 8002 characters.
                            exc(PdfName.CONTENTS) = contentEstimated * 2 + 2
                            ' PreClose writes the document with a placeholder for Contents.
                            ' RangeStream then yields every byte except that placeholder.
                            appearance.PreClose(exc)
                            ' Use the file-stream to get the hash

                            Dim hash As System.Security.Cryptography.HashAlgorithm = _
                             New System.Security.Cryptography.SHA1CryptoServiceProvider()
                            Dim rg As System.IO.Stream = appearance.RangeStream
                            Dim length As Integer = 0
                            Dim buf() As Byte = New Byte(8191) {}
                            ' The signed ranges are hashed in 8 KB chunks until Read returns 0.
                            length = rg.Read(buf, 0, 8192)

                            While length > 0
                                hash.TransformBlock(buf, 0, length, buf, 0)
                                length = rg.Read(buf, 0, 8192)
                            End While

                            ' A zero-length final block finishes the digest so that hash.Hash
                            ' becomes available.
                            hash.TransformFinalBlock(buf, 0, 0)

                            ' Sign the hash, reserve space for signature in
                            ' document
                            Dim pk As Byte() = SignMsg(hash.Hash, CertificadoSeleccionado, False)
                            ' The signature is zero-padded to the reserved 4000 bytes. A longer
                            ' signature makes Array.Copy throw, which ends in code 5.
                            Dim outc(contentEstimated - 1) As Byte
                            Dim dic2 As PdfDictionary = New PdfDictionary()
                            System.Array.Copy(pk, 0, outc, 0, pk.Length)
                            dic2.Put(PdfName.CONTENTS, New PdfString(outc).SetHexWriting(True))
                            ' Insert the signature in the document and
                            ' close the PDF
                            appearance.Close(dic2)
                        Else
                            TSASign.SignHashed(CertificadoSeleccionado, chain, appearance, WebSelladoTiempo, UsuarioSelladoTiempo, PasswordSelladoTiempo)
                        End If

                    End If
                Catch ex As System.Net.WebException
                    ' A WebException, for example from the timestamp request, maps to 11; any
                    ' other signing failure maps to 5.
                    codError = 11
                Catch ex As Exception
                    codError = 5
                Finally
                    ' The stamper is closed explicitly only on the PFX path without timestamping,
                    ' where it signs with the key on close. The store path has already closed
                    ' through appearance.Close.
                    If usaPfx AndAlso Not usarServicioSelladoTiempo Then
                        stamper.Close()
                    End If
                    Try
                        ' The length is read before closing. An output file still empty after a
                        ' failure is deleted, and errors from this cleanup are ignored.
                        Dim tamanoPdf As Long = fs.Length
                        fs.Close()
                        If tamanoPdf = 0 Then
                            File.Delete(rutaPDF)
                        End If
                    Catch ex As Exception

                    End Try
                End Try
            Else
                ' The bitmap could not be loaded, so the code is 3.
                codError = 3
            End If
        Catch ex As Exception
            ' Any failure not caught earlier gives 500 and keeps its message.
            m_UltimaExcepcion = ex.Message
            codError = 500
        End Try
        ' As in ConvertirPDF, only a code other than 500 replaces the message with the Excepciones
        ' text.
        If codError = 500 Then

        Else
            m_UltimaExcepcion = Excepciones(codError)
        End If
        Return codError

    End Function

End Class
