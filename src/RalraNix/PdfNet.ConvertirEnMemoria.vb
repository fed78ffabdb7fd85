' Turns an image stream into a PDF built in memory, one page per image page, each page sized to
' the image's physical dimensions. Multi-page files go through FreeImage's multi-bitmap API; other
' images are loaded as a single bitmap. ConvertirYFirmarTiffEnMemoria then optionally encrypts and
' digitally signs that PDF and writes it to rutaPDF & ".pdf", returning a numeric code. The
' signing key comes either from a PKCS#12 file or from a certificate store, and the signature can
' optionally be timestamped. convertirPDFAEnMemoria builds a PDF/A-1B variant with an sRGB output
' intent and returns the stream itself. Both methods record failure text in m_UltimaExcepcion.
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Convert
Imports System.Security.Cryptography.X509Certificates
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.xml
Imports Org.BouncyCastle.Crypto
Imports Org.BouncyCastle.Pkcs
Imports Org.BouncyCastle.X509
Imports FreeImageAPI
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Drawing

Partial Public Class PdfNet

#Region "Variables"

    ''' <summary>
    ''' Text of the last failure. It holds the exception message on code-500 paths, ex.ToString() in
    ''' convertirPDFAEnMemoria, and otherwise the Excepciones entry for the returned code.
    ''' </summary>
    Private m_UltimaExcepcion As String
#End Region

#Region "Rutinas públicas"

    ''' <summary>
    ''' Returns 10 when not validated and 3 when no bitmap could be loaded. It returns 5 or 11 for
    ''' signing failures and 500 for other exceptions; otherwise it keeps the value from
    ''' ResolverRuta.
    ''' </summary>
    Public Function ConvertirYFirmarTiffEnMemoria(rutaTiff As Stream, ByRef rutaPDF As String, rutCertificado As String, password As String, FirmaVisible As Boolean, ExtTiff As String, passwordEncriptacionPropietario As String, passwordEncriptacionUsuario As String) As Integer
        If Not validado Then
            m_UltimaExcepcion = Excepciones(10)
            Return 10
        End If


        Dim Resultado As Integer = 0
        ' This value stays the result unless a later branch replaces it; conversion continues
        ' whatever it is.
        Resultado = ResolverRuta(rutaPDF)
        Try

            Dim memoriaMulti As Object
            Dim multi As FIMULTIBITMAP
            Dim bitmap As FIBITMAP
            ' Any extension containing "tif", such as ".tif" or ".TIFF", takes the multi-page
            ' path. If that file has zero pages, bitmap stays a null handle and the call ends with
            ' code 3.
            If ExtTiff.ToLower().Contains("tif") Then
                multi = FreeImage.LoadMultiBitmapFromStream(rutaTiff, FreeImage.GetFileTypeFromStream(rutaTiff), 0, memoriaMulti)
                Dim pages = FreeImage.GetPageCount(multi)
                If Not multi.IsNull AndAlso pages > 0 Then
                    ' Only page 0 is locked here; the loop below locks pages 1 onward itself.
                    bitmap = FreeImage.LockPage(multi, 0)
                End If
            Else
                bitmap = FreeImage.LoadFromStream(rutaTiff, FreeImage.GetFileTypeFromStream(rutaTiff))
            End If
            If bitmap.IsNull = False Then

                Dim ms As New System.IO.MemoryStream()
                Dim rectangulo As iTextSharp.text.Rectangle
                Dim documento As iTextSharp.text.Document
                Try
                    ' Page size in points is 72 × pixels / dpi. For example, 2480 × 3508 px at 300
                    ' dpi gives 595.2 × 842.0 points.
                    rectangulo = New iTextSharp.text.Rectangle(CType((72 * (FreeImage.GetWidth(bitmap))) / FreeImage.GetResolutionX(bitmap), Single), CType((72 * (FreeImage.GetHeight(bitmap))) / FreeImage.GetResolutionY(bitmap), Single))
                    documento = New iTextSharp.text.Document(rectangulo)

                    ' The writer targets ms, so the unsigned PDF exists only in memory until the
                    ' stamper writes the file.
                    Dim writer As PdfWriter = PdfWriter.GetInstance(documento, ms)
                    writer.SetPdfVersion(PdfWriter.PdfVersion16)
                    ' Keywords are added before documento.Open(), because iText takes document
                    ' info only before the document is opened.
                    If Not String.IsNullOrEmpty(m_PalabrasClave) Then
                        documento.AddKeywords(m_PalabrasClave)
                    End If

                    documento.Open()
                    Dim num_imagenes As Integer = 1
                    ' For a single image, multi is a null handle, so exactly one page is produced.
                    If multi.IsNull = False Then num_imagenes = FreeImage.GetPageCount(multi)

                    Dim cb As PdfContentByte = writer.DirectContent
                    For I As Integer = 0 To num_imagenes - 1
                        If (I > 0) Then
                            ' The size is set before NewPage so the new page takes this image's
                            ' dimensions. A page that fails to lock starts no page and is skipped.
                            bitmap = FreeImage.LockPage(multi, I)
                            If bitmap.IsNull = False Then
                                documento.SetPageSize(New iTextSharp.text.Rectangle(CType((72 * (FreeImage.GetWidth(bitmap))) / FreeImage.GetResolutionX(bitmap), Single), CType((72 * (FreeImage.GetHeight(bitmap))) / FreeImage.GetResolutionY(bitmap), Single)))
                                documento.NewPage()
                            End If
                        End If
                        If bitmap.IsNull = False Then
                            Dim resolution As Integer = FreeImage.GetResolutionX(bitmap)

                            Dim memoriaImagen As FIMEMORY = FreeImage.OpenMemory()
                            ' Every input is re-encoded as PNG, so iText receives bytes in one
                            ' known format whatever the source format was.
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_PNG, bitmap, memoriaImagen, 0)

                            Dim buffer As IntPtr = IntPtr.Zero
                            Dim buffer_size As Integer = 0
                            ' AcquireMemory exposes FreeImage's own buffer, valid only until
                            ' CloseMemory. The bytes are therefore copied into a managed array
                            ' first.
                            FreeImage.AcquireMemory(memoriaImagen, buffer, buffer_size)

                            Dim bytesJpeg(buffer_size) As Byte 'ha de ser buffer_size+1
                            Marshal.Copy(buffer, bytesJpeg, 0, buffer_size)
                            FreeImage.CloseMemory(memoriaImagen)

                            Dim Imagen As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(bytesJpeg)
                            ' Scaling each axis by 72/its dpi draws the image at its physical size, for example
                            ' 24% at 300 dpi, so it exactly fills the page computed from the same
                            ' values.
                            Imagen.ScalePercent(72 / resolution * 100, 72 / FreeImage.GetResolutionY(bitmap) * 100)
                            Imagen.setAbsolutePosition(0, 0)
                            ' The image is anchored at the page's bottom-left corner and added
                            ' inline to the page's content stream.
                            cb.AddImage(Imagen, True)
                            ' A standalone bitmap must be unloaded. A locked page is returned with
                            ' changed = False, so the source pages are not rewritten.
                            If multi.IsNull Then
                                FreeImage.Unload(bitmap)
                            Else
                                FreeImage.UnlockPage(multi, bitmap, False)
                            End If

                        End If

                    Next
                    If multi.IsNull = False Then
                        FreeImage.CloseMultiBitmap(multi, 0)
                    End If

                Catch ex As Exception
                    ' This Return skips the final Excepciones lookup, so the exception message
                    ' survives. The Finally still closes the document first.
                    m_UltimaExcepcion = ex.Message
                    Return 500
                Finally
                    ' Closing completes the PDF in ms. MemoryStream.ToArray still returns the
                    ' bytes after the stream has been closed.
                    documento.Close()

                End Try
                Dim stringCSV As String = String.Empty
                ' The CSV string is needed either as a metadata value or for the $CSV$ placeholder
                ' in the visible signature text. It is derived from the unsigned PDF bytes and the
                ' certificate.
                If (ponerMetadatoCSV OrElse (MostrarTextoPersonalizadoFirmaVisible AndAlso TextoPersonalizadoFirmaVisible.Contains("$CSV$"))) Then
                    stringCSV = obtenerHashDocumentoByteArrayYCertificado(rutCertificado, password, ms.ToArray())
                End If
                If ponerMetadatoCSV AndAlso Not String.IsNullOrEmpty(stringCSV) Then
                    ' Added before the stamper exists, so it reaches the output through MoreInfo
                    ' and XMP below.
                    Me.oMetaDatos.AnnadirMetaDato(C_TituloMetadatoCSV, stringCSV)
                End If
                ' FileMode.Create replaces any existing file of that name.
                Dim fs As New System.IO.FileStream(rutaPDF & ".pdf", System.IO.FileMode.Create, System.IO.FileAccess.Write)
                Dim reader As iTextSharp.text.pdf.PdfReader
                If String.IsNullOrEmpty(passwordEncriptacionPropietario) Then
                    reader = New iTextSharp.text.pdf.PdfReader(ms.ToArray())
                Else
                    reader = New iTextSharp.text.pdf.PdfReader(ms.ToArray(), Encoding.ASCII.GetBytes(passwordEncriptacionPropietario))
                End If

                Dim stamper As iTextSharp.text.pdf.PdfStamper
                ' PDF/A documents, or calls without an owner password, are signed in append mode
                ' as an incremental update. Otherwise the file is fully rewritten, because iText
                ' does not change encryption in append mode. That rewrite uses AES-128 and allows
                ' printing only.
                If IsPDFADocument(reader) Or String.IsNullOrEmpty(passwordEncriptacionPropietario) Then
                    stamper = PdfStamper.CreateSignature(reader, fs, ControlChars.NullChar, Nothing, True)
                Else
                    stamper = PdfStamper.CreateSignature(reader, fs, ControlChars.NullChar, Nothing, False)
                    stamper.SetEncryption(Encoding.ASCII.GetBytes(passwordEncriptacionUsuario), Encoding.ASCII.GetBytes(passwordEncriptacionPropietario), PdfWriter.ALLOW_PRINTING, PdfWriter.ENCRYPTION_AES_128)
                End If
                ' Info and XMP metadata are copied only when oMetaDatos was initialized.
                If oMetaDatos.bYaInicializado Then
                    stamper.MoreInfo = oMetaDatos.ObtenerInfo()
                    stamper.XmpMetadata = oMetaDatos.ObtenerStream()
                End If
                ' rutCertificado serves two roles: a path to an existing file selects the PKCS#12
                ' branch, and any other value is used as a serial number to search the certificate
                ' store.
                Dim certificadoPKCS12 As Boolean = File.Exists(rutCertificado)
                Dim pk12 As Pkcs12Store
                If (certificadoPKCS12) Then
                    pk12 = CrearPkcs12Store(New FileStream(rutCertificado, FileMode.Open, FileAccess.Read), password.ToCharArray())
                End If

                Try
                    Dim signatureAppearance As PdfSignatureAppearance = stamper.SignatureAppearance
                    If (certificadoPKCS12) Then

                        Dim alias_ As String = Nothing

                        ' The loop stops at the first alias that holds a private key, and that
                        ' alias supplies both the key and the chain.
                        For Each alias_ In pk12.Aliases

                            If pk12.IsKeyEntry(alias_) Then

                                Exit For
                            End If
                        Next
                        Dim pk As AsymmetricKeyParameter = pk12.GetKey(alias_).Key

                        Dim ce As X509CertificateEntry() = pk12.GetCertificateChain(alias_)
                        Dim limite As Integer = ce.Length - 1
                        ' VB array bounds are inclusive, so the array has ce.Length slots. A
                        ' 3-certificate chain gives limite 2 and three elements.
                        Dim vectorCertificates As Org.BouncyCastle.X509.X509Certificate() = New Org.BouncyCastle.X509.X509Certificate(limite) {}
                        For k As Integer = 0 To ce.Length - 1

                            vectorCertificates(k) = ce(k).Certificate

                        Next
                        ' Given the private key, iText builds the PKCS#7 signature itself; the
                        ' stamper.Close() in the Finally completes it when no timestamp is used.
                        signatureAppearance.SetCrypto(pk, vectorCertificates, Nothing, PdfSignatureAppearance.WincerSigned)
                        signatureAppearance.Reason = m_RazondeFirma
                        signatureAppearance.Location = m_Localizacion
                        If (FirmaVisible) Then
                            If (FirmaVisible) Then
                                ' Element 0 is the signer's certificate; its CN is passed with the
                                ' CSV string to draw the visible signature.
                                Dim cn_value As String = PdfPKCS7.GetSubjectFields(vectorCertificates(0)).GetField("CN")
                                realizarRectanguloFirmaVisible(signatureAppearance, cn_value, stringCSV)
                            End If
                        End If

                        If usarServicioSelladoTiempo Then
                            ' For the timestamp path the key and the signer's certificate are repackaged into
                            ' an in-memory PKCS#12 under the same password, so that
                            ' X509Certificate2 can load them for TSASign.
                            Dim almacenSellado As Pkcs12Store = CrearPkcs12Store()
                            Dim keyStore As String = vectorCertificates(0).SubjectDN.ToString()
                            Dim chainEntry As X509CertificateEntry = New X509CertificateEntry(vectorCertificates(0))
                            almacenSellado.SetCertificateEntry(keyStore, chainEntry)
                            almacenSellado.SetKeyEntry(keyStore, New AsymmetricKeyEntry(pk), New X509CertificateEntry() {chainEntry})
                            Dim r As Org.BouncyCastle.Security.SecureRandom = New Org.BouncyCastle.Security.SecureRandom()
                            Dim outStream As MemoryStream = New MemoryStream()
                            almacenSellado.Save(outStream, password.ToCharArray(), r)
                            Dim certificate As X509Certificate2 = New X509Certificate2(outStream.ToArray(), password, X509KeyStorageFlags.Exportable Or X509KeyStorageFlags.PersistKeySet)
                            TSASign.SignHashed(certificate, vectorCertificates, signatureAppearance, WebSelladoTiempo, UsuarioSelladoTiempo, PasswordSelladoTiempo)
                        End If
                    Else
                        ' The parameterless X509Store is the current user's personal store. The
                        ' search uses validOnly False, so expired certificates match too. If
                        ' nothing matches, cert stays Nothing, and reading its RawData fails with
                        ' code 5.
                        Dim store As X509Store = Nothing
                        Dim cert As X509Certificate2
                        Try
                            store = New X509Store()
                            store.Open(OpenFlags.ReadOnly)
                            Dim _fcCertCollection As X509Certificate2Collection = store.Certificates.Find(X509FindType.FindBySerialNumber, rutCertificado, False)
                            If _fcCertCollection.Count > 0 Then
                                cert = _fcCertCollection(0)
                            End If

                        Catch ex As Exception
                            m_UltimaExcepcion = ex.Message
                            Resultado = 500
                            ' The Finally closes the store before this Return leaves the method.
                            Return Resultado
                        Finally
                            store.Close()

                        End Try
                        Dim cp As New Org.BouncyCastle.X509.X509CertificateParser()
                        ' The chain passed to iText holds only the signer's certificate.
                        Dim CertPath As Org.BouncyCastle.X509.X509Certificate() = New Org.BouncyCastle.X509.X509Certificate() {cp.ReadCertificate(cert.RawData)}
                        ' No private key is given here, so the signature value is computed below
                        ' and inserted by hand.
                        signatureAppearance.SetCrypto(Nothing, CertPath, Nothing, PdfSignatureAppearance.WincerSigned)
                        signatureAppearance.Reason = m_RazondeFirma
                        signatureAppearance.Location = m_Localizacion
                        If (FirmaVisible) Then
                            If (FirmaVisible) Then
                                Dim cn_value As String = PdfPKCS7.GetSubjectFields(CertPath(0)).GetField("CN")
                                realizarRectanguloFirmaVisible(signatureAppearance, cn_value, stringCSV)
                            End If
                        End If
                        If Not usarServicioSelladoTiempo Then
                            Dim dic As New PdfSignature(PdfName.AdobePpklite, PdfName.AdbePkcs7Detached)
                            dic.Date = New PdfDate(signatureAppearance.SignDate)
                            dic.Name = PdfPKCS7.GetSubjectFields(CertPath(0)).GetField("CN")
                            Try
                                If (Not signatureAppearance.Reason = Nothing) Then
                                    dic.Reason = signatureAppearance.Reason
                                End If
                                If (Not signatureAppearance.Location = Nothing) Then
                                    dic.Location = signatureAppearance.Location
                                End If
                                signatureAppearance.CryptoDictionary = dic
                                Dim estimatedSize As Integer = 4000
                                Dim exc As New System.util.NullValueDictionary(Of PdfName, Integer)()
                                ' Space is reserved for the /Contents hex string: two hex digits
                                ' per byte plus the two angle brackets. With 4000 bytes that gives
                                ' 8002 characters.
                                exc(PdfName.CONTENTS) = (estimatedSize * 2) + 2
                                ' PreClose fixes the file layout and leaves that gap. RangeStream
                                ' then yields every byte of the file except the gap, which is the
                                ' data the signature covers.
                                signatureAppearance.PreClose(exc)
                                Dim hash As HashAlgorithm = New SHA256Managed()
                                Dim str As Stream = signatureAppearance.RangeStream
                                Dim bytesCount As Integer = 0
                                Dim buf As Byte() = New Byte(8191) {}
                                ' The stream is hashed in 8 KB blocks; TransformFinalBlock with
                                ' zero bytes then finalizes the SHA-256 digest.
                                bytesCount = str.Read(buf, 0, 8192)
                                While bytesCount > 0
                                    hash.TransformBlock(buf, 0, bytesCount, buf, 0)
                                    bytesCount = str.Read(buf, 0, 8192)
                                End While
                                hash.TransformFinalBlock(buf, 0, 0)

                                ' Only the 32-byte digest and the store certificate go to SignMsg;
                                ' its result is the PKCS#7 blob placed in the gap.
                                Dim PKCS7bytes As Byte() = SignMsg(hash.Hash, cert, True)

                                ' Zero padding to exactly estimatedSize makes the hex string fill
                                ' the reserved 8002 characters. A blob longer than 4000 bytes
                                ' makes Array.Copy throw and lands in the Catch.
                                Dim outc As Byte() = New Byte(estimatedSize - 1) {}
                                Array.Copy(PKCS7bytes, 0, outc, 0, PKCS7bytes.Length)
                                Dim dic2 As New PdfDictionary()
                                dic2.Put(PdfName.CONTENTS, (New PdfString(outc)).SetHexWriting(True))

                                ' Close writes /Contents into the reserved gap and finishes the
                                ' output file.
                                signatureAppearance.Close(dic2)
                            Catch ex As Exception
                                signatureAppearance.Close(dic)
                            End Try
                        Else ' sellado de tiempo
                            TSASign.SignHashed(cert, CertPath, signatureAppearance, WebSelladoTiempo, UsuarioSelladoTiempo, PasswordSelladoTiempo)
                        End If
                    End If
                Catch ex As System.Net.WebException
                    ' A WebException from any call in the signing block maps to 11, and every
                    ' other exception maps to 5. Their messages then come from Excepciones.
                    Resultado = 11
                Catch ex As Exception
                    Resultado = 5
                Finally
                    ' Only the PKCS#12 branch without a timestamp relies on stamper.Close(). The
                    ' other branches finish through signatureAppearance.Close or TSASign.
                    If (certificadoPKCS12 AndAlso Not usarServicioSelladoTiempo) Then
                        stamper.Close()
                    End If

                    Try
                        Dim length As Long
                        ' The length is read before closing. A zero-length output leads to a
                        ' delete call on rutaPDF, and errors from these steps are ignored so
                        ' Resultado is unchanged.
                        length = fs.Length
                        Call fs.Close()
                        If (length = 0) Then
                            System.IO.File.Delete(rutaPDF)
                        End If

                    Catch oEx As System.Exception
                    End Try

                End Try

            Else
                Resultado = 3
            End If

        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Resultado = 500
        End Try
        ' Every code other than 500, including success codes, gets its message from the
        ' Excepciones table.
        If Resultado <> 500 Then
            m_UltimaExcepcion = Excepciones(Resultado)
        End If
        Return Resultado
    End Function
    ''' <summary>
    ''' Overload without a visible signature and with empty encryption passwords, so no encryption
    ''' is applied.
    ''' </summary>
    Public Function ConvertirYFirmarTiffEnMemoria(rutaTiff As Stream, ByRef rutaPDF As String, rutCertificado As String, password As String, ExtTiff As String) As Integer
        Return ConvertirYFirmarTiffEnMemoria(rutaTiff, rutaPDF, rutCertificado, password, False, ExtTiff, "", "")
    End Function
    ''' <summary>
    ''' Builds the same image-to-PDF pages as PDF/A-1B and returns the MemoryStream. It returns
    ''' Nothing when not validated, when no bitmap loads, or when any error was recorded.
    ''' </summary>
    Public Function convertirPDFAEnMemoria(rutaTiff As Stream, extTiff As String, Optional agnadirMetadatos As Boolean = False) As Stream
        If Not validado Then
            m_UltimaExcepcion = Excepciones(10)
            Return Nothing
        End If
        Dim hayError As Boolean = False
        Dim memoriaMulti As Object
        Dim multi As FIMULTIBITMAP
        Dim bitmap As FIBITMAP
        Dim rectangulo As iTextSharp.text.Rectangle
        Dim ms As New System.IO.MemoryStream()
        Dim documento As iTextSharp.text.Document = Nothing
        Try
            If extTiff.ToLower.Contains("tif") Then
                multi = FreeImage.LoadMultiBitmapFromStream(rutaTiff, FreeImage.GetFileTypeFromStream(rutaTiff), 0, memoriaMulti)
                Dim pages = FreeImage.GetPageCount(multi)
                If multi.IsNull = False AndAlso pages > 0 Then
                    bitmap = FreeImage.LockPage(multi, 0)
                End If
            Else
                bitmap = FreeImage.LoadFromStream(rutaTiff, FreeImage.GetFileTypeFromStream(rutaTiff))
            End If

            If Not bitmap.IsNull Then
                rectangulo = New iTextSharp.text.Rectangle(CType((72 * (FreeImage.GetWidth(bitmap))) / FreeImage.GetResolutionX(bitmap), Single), CType((72 * (FreeImage.GetHeight(bitmap))) / FreeImage.GetResolutionY(bitmap), Single))
                documento = New iTextSharp.text.Document(rectangulo)
                Dim writer As PdfWriter = PdfWriter.GetInstance(documento, ms)
                ' Conformance is set before Open. After Open, PDF/A-1B also needs the XMP packet
                ' created below and the output intent added to the catalog.
                writer.PDFXConformance = PdfWriter.PDFA1B
                Dim num_imagenes As Integer = 1
                If multi.IsNull = False Then num_imagenes = FreeImage.GetPageCount(multi)
                documento.Open()
                writer.CreateXmpMetadata()

                ' Info entries are copied only when metadata is both initialized and requested.
                ' Each key becomes a PdfName and each value a PdfString.
                If (Me.oMetaDatos.bYaInicializado) Then
                    If (agnadirMetadatos) Then
                        Dim metas As IDictionary = Me.oMetaDatos.ObtenerInfo()
                        If Not metas Is Nothing Then
                            Dim enumerador As IDictionaryEnumerator = metas.GetEnumerator()
                            While enumerador.MoveNext()
                                Dim item As DictionaryEntry = DirectCast(enumerador.Current, DictionaryEntry)
                                writer.Info.Put(New PdfName(item.Key.ToString), New PdfString(item.Value.ToString))
                            End While
                        End If
                    End If

                End If
                Dim outputIntent As PdfDictionary = New PdfDictionary(PdfName.OUTPUTINTENT)
                outputIntent.Put(PdfName.OUTPUTCONDITIONIDENTIFIER, New PdfString("sRGB IEC61966-2.1"))
                outputIntent.Put(PdfName.INFO, New PdfString("sRGB IEC61966-2.1"))
                outputIntent.Put(PdfName.S, PdfName.GtsPdfa1)
                ' The sRGB profile is read from the Windows color directory. If the file is
                ' absent, the exception reaches the Catch and the method returns Nothing.
                Dim IccProfile As IccProfile = IccProfile.GetInstance(System.Environment.GetFolderPath(Environment.SpecialFolder.System) + "\spool\drivers\color\sRGB Color Space Profile.icm")
                Dim PdfsRGB As PdfICCBased = New PdfICCBased(IccProfile)
                PdfsRGB.Remove(PdfName.ALTERNATE)
                outputIntent.Put(PdfName.DESTOUTPUTPROFILE, writer.AddToBody(PdfsRGB).IndirectReference)
                writer.ExtraCatalog.Put(PdfName.OUTPUTINTENTS, New PdfArray(outputIntent))
                Dim cb As PdfContentByte = writer.DirectContent
                For I As Integer = 0 To num_imagenes - 1
                    If (I > 0) Then
                        bitmap = FreeImage.LockPage(multi, I)
                        If bitmap.IsNull = False Then
                            documento.SetPageSize(New iTextSharp.text.Rectangle(CType((72 * (FreeImage.GetWidth(bitmap))) / FreeImage.GetResolutionX(bitmap), Single), CType((72 * (FreeImage.GetHeight(bitmap))) / FreeImage.GetResolutionY(bitmap), Single)))
                            documento.NewPage()
                        End If
                    End If
                    If Not bitmap.IsNull Then
                        Dim resolution As Integer = CInt(FreeImage.GetResolutionX(bitmap))

                        Dim memoriaImagen As FIMEMORY = FreeImage.OpenMemory()
                        ' The encoder follows the extension: TIFF for "tif" names, JPEG for
                        ' .jpg/.jpeg, PNG for .png, and BMP for anything else.
                        If extTiff.ToLower.Contains("tif") Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_TIFF, bitmap, memoriaImagen, 0)
                        ElseIf extTiff.ToLower = ".jpg" OrElse extTiff.ToLower = ".jpeg" Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_JPEG, bitmap, memoriaImagen, 0)
                        ElseIf extTiff.ToLower = ".png" Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_PNG, bitmap, memoriaImagen, 0)
                        Else
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_BMP, bitmap, memoriaImagen, 0)
                        End If
                        Dim buffer As IntPtr = IntPtr.Zero
                        Dim buffer_size As Integer = 0
                        FreeImage.AcquireMemory(memoriaImagen, buffer, buffer_size)
                        ' If the chosen encoder wrote nothing, the same bitmap is re-encoded as
                        ' BMP into the same memory stream and the buffer is acquired again.
                        If buffer_size = 0 Then
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_BMP, bitmap, memoriaImagen, 0)
                            buffer = IntPtr.Zero
                            buffer_size = 0
                            FreeImage.AcquireMemory(memoriaImagen, buffer, buffer_size)
                        End If
                        Dim bytesJpeg(buffer_size) As Byte 'ha de ser buffer_size+1
                        Marshal.Copy(buffer, bytesJpeg, 0, buffer_size)
                        FreeImage.CloseMemory(memoriaImagen)

                        Dim Imagen As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(bytesJpeg)
                        Imagen.ScalePercent(72 / resolution * 100, 72 / FreeImage.GetResolutionY(bitmap) * 100)
                        Imagen.setAbsolutePosition(0, 0)
                        cb.AddImage(Imagen, True)
                        If multi.IsNull Then
                            FreeImage.Unload(bitmap)
                        Else
                            FreeImage.UnlockPage(multi, bitmap, False)
                        End If
                    End If

                Next
                If multi.IsNull = False Then
                    FreeImage.CloseMultiBitmap(multi, 0)
                End If
            Else
                ' The Finally still runs; documento is Nothing here, so nothing is closed.
                Return Nothing
            End If
        Catch ex As System.Exception
            m_UltimaExcepcion = ex.ToString()
            hayError = True
        Finally
            Try
                If (documento IsNot Nothing) Then
                    documento.Close()
                End If

            Catch ex As System.Exception
                ' A close failure is appended to an earlier error, or otherwise becomes the only
                ' message and marks the call as failed.
                If hayError Then
                    m_UltimaExcepcion = m_UltimaExcepcion & vbCrLf & "Puede que que document.Close() no se haya ejecutado correctamente. Excepcion: " & ex.ToString()
                Else
                    m_UltimaExcepcion = "Puede que que document.Close() no se haya ejecutado correctamente. Excepcion: " & ex.ToString()
                    hayError = True
                End If
            End Try
            Try
                ' A full collection and finalizer pass runs after every call, successful or not.
                System.GC.Collect()
                System.GC.WaitForPendingFinalizers()

            Catch ex As System.Exception
                If hayError Then
                    m_UltimaExcepcion = m_UltimaExcepcion & vbCrLf & "Puede que que FileStream.Close() no se haya ejecutado correctamente. Excepcion: " & ex.ToString()
                Else
                    m_UltimaExcepcion = ex.ToString()
                    hayError = True
                End If
            End Try
        End Try
        ' Any recorded error returns Nothing, even when a partial document was written into ms.
        If hayError Then
            Return Nothing
        Else
            Return ms
        End If
    End Function
#End Region
End Class
