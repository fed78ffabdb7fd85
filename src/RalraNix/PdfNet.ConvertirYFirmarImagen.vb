' Converts one FreeImage bitmap into a one-page PDF whose size matches the image's physical
' dimensions, then signs it and writes the result to rutaPDF. ConvertifYFirmarFImg builds the
' unsigned PDF in memory and reopens it with a PdfStamper in append mode. It then signs either
' with the key from a PKCS#12 file or with a certificate found by serial number in the Windows
' store, optionally through a time-stamping service. realizarRectanguloFirmaVisible, helped by
' obtenerRectanguloRotado and prepararColumnText, places the visible signature box, which can be
' rotated and repeated on other pages. Results are integer codes whose message is left in
' m_UltimaExcepcion, and NumeroPaginaFirmaVisible may be rewritten along the way.
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Security.Cryptography.X509Certificates
Imports System.Runtime.CompilerServices
Imports FreeImageAPI
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports System.IO
Imports System.Security.Cryptography
Imports System.Net
Imports Org.BouncyCastle.Pkcs
Imports Org.BouncyCastle.Security
Imports Org.BouncyCastle.X509
Imports Org.BouncyCastle.Crypto

Partial Public Class PdfNet

#Region "Definiciones de metadatos"

#End Region

#Region "Variables internas"

#End Region

#Region "Procedimientos de conversión de imagen y Firmar PDF"
    ''' <summary>
    ''' Returns 10 when not validado, 4 when rutCertificado is not an existing file, and 3 for a
    ''' null bitmap. Returns 500 for an exception while building the page or reading the store,
    ''' keeping the exception text. Returns 11 for a WebException and 5 for any other signing
    ''' failure; otherwise the result is whatever ResolverRuta returned.
    ''' </summary>
    <ComVisibleAttribute(True)> _
     Public Function ConvertifYFirmarFImg(FImg As FIBITMAP, ByRef rutaPDF As String, ByVal rutCertificado As String, ByVal [password] As String, FirmaVisible As Boolean) As Integer
        Dim numero As Integer

        Dim documento As Document

        Dim store As Pkcs12Store
        Dim asAlias As String

        Dim cert As X509Certificate2
        Dim certStore As X509Store
        If Not validado Then
            m_UltimaExcepcion = Excepciones(10)
            Return 10
        End If
        If (Not File.Exists(rutCertificado)) Then
            m_UltimaExcepcion = Excepciones(4)
            Return 4
        End If
        Dim CSV As String = String.Empty
        ' The CSV is needed either to go into the metadata or because the custom visible text
        ' contains $CSV$, in which case it is passed to realizarRectanguloFirmaVisible. It is
        ' computed from the certificate and rutaPDF as passed in, before ResolverRuta runs.
        If ponerMetadatoCSV OrElse (MostrarTextoPersonalizadoFirmaVisible AndAlso TextoPersonalizadoFirmaVisible.Contains("$CSV$")) Then
            CSV = obtenerHashDocumentoYCertificado(rutCertificado, password, rutaPDF)
        End If
        If ponerMetadatoCSV AndAlso Not String.IsNullOrEmpty(CSV) Then
            oMetaDatos.AnnadirMetaDato(C_TituloMetadatoCSV, CSV)
        End If
        numero = 0
        ' rutaPDF is passed to ResolverRuta by reference before anything is written. Its return
        ' value stays the function's result unless a later step overwrites it.
        numero = ResolverRuta(rutaPDF)
        Try
            If Not FImg.IsNull Then
                Dim rect As Rectangle
                Dim streamintermedio As New MemoryStream
                Dim fis As FileStream
                Dim stamper As PdfStamper
                Dim bExiste As Boolean
                Try
                    ' Page size in points is pixels times 72 over dots per inch, so a 2480 x 3508
                    ' pixel scan at 300 dpi gives a 595.2 x 841.92 point page.
                    rect = New Rectangle(CSng(((72L * FreeImage.GetWidth(FImg)) / FreeImage.GetResolutionX(FImg))), CSng(((72L * FreeImage.GetHeight(FImg)) / FreeImage.GetResolutionY(FImg))))
                    documento = New Document(rect)
                    Dim writer As PdfWriter = PdfWriter.GetInstance(documento, streamintermedio)
                    ' Keywords are added before Open, because iText accepts metadata only while
                    ' the document is still closed.
                    If Not String.IsNullOrEmpty(m_PalabrasClave) Then
                        documento.AddKeywords(m_PalabrasClave)
                    End If
                    documento.Open()
                    Dim cb As PdfContentByte = writer.DirectContent

                    If Not FImg.IsNull Then
                        Dim widthDPI As Integer = CInt(FreeImage.GetResolutionX(FImg))
                        ' The bitmap is re-encoded as PNG into a FreeImage memory block so iText
                        ' can build an Image from ordinary file bytes. The block has to be copied
                        ' out with Marshal.Copy before CloseMemory frees it.
                        Dim memoria As FIMEMORY = FreeImage.OpenMemory(IntPtr.Zero, 0)
                        FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_PNG, FImg, memoria, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                        'Uso de la función FreeImage.AcquireMemory(FIMEMORY,IntPtr,uint)'.

                        Dim MemImage As IntPtr = IntPtr.Zero
                        Dim sizeInBytes As Integer = 0
                        FreeImage.AcquireMemory(memoria, MemImage, sizeInBytes)
                        Dim data(sizeInBytes) As Byte
                        Marshal.Copy(MemImage, data, 0, sizeInBytes)
                        FreeImage.CloseMemory(memoria)
                        Dim imagenPagina As Image = Image.GetInstance(data)
                        ' Scaling by 72/dpi percent turns pixels into points so the image fills
                        ' the page exactly: at 300 dpi both factors are 24%, mapping 2480 pixels
                        ' to 595.2 points.
                        imagenPagina.ScalePercent((72.0! / widthDPI) * 100, (72.0! / FreeImage.GetResolutionY(FImg)) * 100)
                        imagenPagina.SetAbsolutePosition(0.0!, 0.0!)
                        cb.AddImage(imagenPagina, True)


                    End If
                Catch ex As Exception
                    ' Page-building errors return 500 at once with the message kept; the Finally
                    ' still closes the document.
                    m_UltimaExcepcion = ex.Message
                    Return 500
                Finally
                    ' Closing finishes the PDF in streamintermedio, which must happen before
                    ' ToArray reads it below.
                    documento.Close()
                End Try
                Dim reader As New PdfReader(streamintermedio.ToArray())
                fis = New FileStream(rutaPDF, FileMode.Create, FileAccess.Write)

                ' Append mode (last argument True) keeps the generated PDF intact and adds the
                ' signature as an incremental update written to fis.
                stamper = PdfStamper.CreateSignature(reader, fis, vbNullChar, Nothing, True)
                If oMetaDatos.bYaInicializado Then
                    stamper.MoreInfo = oMetaDatos.ObtenerInfo

                    stamper.XmpMetadata = oMetaDatos.ObtenerStream
                End If
                bExiste = File.Exists(rutCertificado)
                If bExiste Then
                    ' This load sits outside the signing Try, so any exception here reaches the
                    ' outer Catch and gives 500.
                    store = CrearPkcs12Store(New FileStream(rutCertificado, FileMode.Open, FileAccess.Read), [password].ToCharArray())
                End If


                Try
                    Dim [appearance] As PdfSignatureAppearance = stamper.SignatureAppearance
                    If bExiste Then

                        ' The first alias holding a private key is used. If none holds one,
                        ' asAlias keeps the last alias, the key lookup returns nothing and reading
                        ' Key fails, ending as code 5.
                        For Each asAlias In store.Aliases
                            If store.IsKeyEntry(asAlias) Then
                                Exit For
                            End If
                        Next
                        Dim pk As AsymmetricKeyParameter = store.GetKey(asAlias).Key
                        ' The entries are unwrapped in the same order, so chain(0) is the
                        ' certificate of the signing key.
                        Dim ce As X509CertificateEntry() = store.GetCertificateChain(asAlias)
                        Dim nCerts As Integer = ce.Length - 1
                        Dim chain As Org.BouncyCastle.X509.X509Certificate() = New Org.BouncyCastle.X509.X509Certificate(nCerts) {}
                        For k As Integer = 0 To ce.Length - 1
                            chain(k) = ce(k).Certificate
                        Next
                        ' Because the private key is supplied here, iText computes the PKCS#7
                        ' signature itself when the stamper is closed in the Finally.
                        [appearance].SetCrypto(pk, chain, Nothing, PdfSignatureAppearance.WincerSigned)

                        [appearance].Reason = m_RazondeFirma
                        [appearance].Location = m_Localizacion

                        'dibujar rectangulo de firma visible
                        If FirmaVisible Then
                            If FirmaVisible Then
                                Dim friendlyName As String = PdfPKCS7.GetSubjectFields(chain(0)).GetField("CN")
                                realizarRectanguloFirmaVisible([appearance], friendlyName, CSV)
                            End If
                        End If
                        ' For time stamping, the key and the leaf certificate are repackaged into
                        ' a new in-memory PKCS#12, keyed by the subject DN and saved with the same
                        ' password. This lets them be loaded as an X509Certificate2 carrying its
                        ' key, the form TSASign.SignHashed takes; the full chain is passed
                        ' separately.
                        If usarServicioSelladoTiempo Then
                            Dim store2 As Pkcs12Store = CrearPkcs12Store()
                            Dim primerValorDiccionario As String = chain(0).SubjectDN.ToString
                            Dim primerValorEntrada As New X509CertificateEntry(chain(0))

                            store2.SetCertificateEntry(primerValorDiccionario, primerValorEntrada)
                            store2.SetKeyEntry(primerValorDiccionario, New AsymmetricKeyEntry(pk), New X509CertificateEntry() {primerValorEntrada})
                            Dim generadorNumerosAleatorios As New SecureRandom
                            Dim ms As New MemoryStream
                            store2.Save(ms, [password].ToCharArray(), generadorNumerosAleatorios)
                            TSASign.SignHashed(New X509Certificate2(ms.ToArray(), [password], X509KeyStorageFlags.Exportable Or X509KeyStorageFlags.PersistKeySet), chain, [appearance], WebSelladoTiempo, UsuarioSelladoTiempo, PasswordSelladoTiempo)
                        End If


                    Else
                        'Colección de certificados.
                        Dim certificados As X509Certificate2Collection

                        Dim parser As New X509CertificateParser
                        Dim cadenaCertificacones As Org.BouncyCastle.X509.X509Certificate()
                        Try
                            ' The parameterless X509Store is the current user's personal store.
                            ' rutCertificado is matched as a serial number, and validOnly False
                            ' also accepts certificates that fail validation.
                            certStore = New X509Store
                            certStore.Open(OpenFlags.ReadOnly)

                            ' Filtrado.
                            certificados = certStore.Certificates.Find(X509FindType.FindBySerialNumber, rutCertificado, False)
                            If (certificados.Count > 0) Then cert = certificados(0)
                        Catch ex As Exception
                            m_UltimaExcepcion = ex.Message
                            numero = 500
                            Return numero
                        Finally
                            certStore.Close()
                        End Try

                        ' If no certificate matched, cert is still Nothing and reading RawData
                        ' throws, ending as code 5. The chain holds only this certificate.
                        cadenaCertificacones = {parser.ReadCertificate(cert.RawData)}

                        ' No private key is given to iText here, so the signature bytes come from
                        ' SignMsg below or from TSASign.
                        [appearance].SetCrypto(Nothing, cadenaCertificacones, Nothing, PdfSignatureAppearance.WincerSigned)
                        [appearance].Reason = m_RazondeFirma
                        [appearance].Location = m_Localizacion

                        'dibujar rectangulo de firma visible
                        If FirmaVisible Then
                            If FirmaVisible Then
                                Dim friendlyName As String = PdfPKCS7.GetSubjectFields(cadenaCertificacones(0)).GetField("CN")
                                realizarRectanguloFirmaVisible([appearance], friendlyName, CSV)
                            End If
                        End If
                        If Not usarServicioSelladoTiempo Then
                            ' The signature dictionary is built by hand: the Adobe.PPKMS filter
                            ' with the adbe.pkcs7.sha1 subfilter, the signing date, the signer's
                            ' CN, and the reason and location when present.
                            Dim dic As New PdfSignature(PdfName.AdobePpkms, PdfName.AdbePkcs7Sha1)
                            dic.Date = New PdfDate(appearance.SignDate)
                            dic.Name = PdfPKCS7.GetSubjectFields(cadenaCertificacones(0)).GetField("CN")
                            ' VB treats a Nothing string as equal to an empty one, so both null
                            ' and empty values are left out.
                            If appearance.Reason <> vbNullString Then
                                dic.Reason = appearance.Reason
                            End If
                            If appearance.Location <> vbNullString Then
                                dic.Location = appearance.Location
                            End If
                            appearance.CryptoDictionary = dic

                            ' PreClose reserves room for /Contents: each byte becomes two hex
                            ' digits plus the two delimiters, so 4000 bytes need 4000 * 2 + 2 =
                            ' 8002 characters.
                            Dim estimatedSize As Integer = 4000
                            Dim exc As New System.util.NullValueDictionary(Of PdfName, Integer)()
                            exc(PdfName.CONTENTS) = estimatedSize * 2 + 2
                            appearance.PreClose(exc)

                            ' RangeStream yields every byte of the file except the reserved gap.
                            ' It is hashed with SHA-1 in 8192-byte blocks, and the zero-length
                            ' final block completes the digest.
                            Dim sh1 As HashAlgorithm = New SHA1CryptoServiceProvider
                            Dim data2 As Stream = appearance.RangeStream
                            Dim read As Integer = 0
                            Dim buff As Byte() = New Byte(8191) {}
                            read = data2.Read(buff, 0, 8192)
                            While read > 0
                                sh1.TransformBlock(buff, 0, read, buff, 0)
                                read = data2.Read(buff, 0, 8192)
                            End While
                            sh1.TransformFinalBlock(buff, 0, 0)
                            Dim pk2 As Byte() = SignMsg(sh1.Hash, cert, False)
                            ' The signature is zero-padded to the reserved 4000 bytes; for
                            ' example, 3000 bytes are followed by 1000 zeros. A result longer than
                            ' 4000 bytes makes Array.Copy throw, giving code 5.
                            Dim outc(estimatedSize - 1) As Byte
                            Dim dic2 As New PdfDictionary()
                            Array.Copy(pk2, 0, outc, 0, pk2.Length)
                            dic2.Put(PdfName.CONTENTS, New PdfString(outc).SetHexWriting(True))
                            ' Closing the appearance with /Contents writes the signature into the
                            ' gap and completes the file, which is why this path leaves the
                            ' stamper alone in the Finally.
                            appearance.Close(dic2)
                        Else
                            TSASign.SignHashed(cert, cadenaCertificacones, [appearance], WebSelladoTiempo, UsuarioSelladoTiempo, PasswordSelladoTiempo)
                        End If

                    End If

                Catch wex As WebException
                    ' Time-stamping network failures become 11 and other signing failures become
                    ' 5; neither keeps the exception text.
                    numero = 11
                Catch exc As Exception
                    numero = 5
                Finally
                    ' Only the PKCS#12 path without time stamping relies on stamper.Close to
                    ' produce its signature. An exception from Close escapes this Finally and ends
                    ' as 500 in the outer Catch.
                    If bExiste AndAlso Not usarServicioSelladoTiempo Then
                        stamper.Close()
                    End If

                    ' Errors while measuring, closing or deleting the file are swallowed, so they
                    ' cannot replace the code already set.
                    Try
                        ' El fichero sale con 0 bytes cuando da error. de momento borramos si está a 0.
                        Dim tamaño As Long = fis.Length()
                        fis.Close()
                        If tamaño = 0 Then
                            File.Delete(rutaPDF)
                        End If
                    Catch ex As Exception
                    End Try

                End Try

            Else
                numero = 3
            End If
        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            numero = 500
        End Try
        ' A 500 keeps the exception text captured in a Catch; every other code takes its message
        ' from Excepciones.
        If numero <> 500 Then
            m_UltimaExcepcion = Excepciones(numero)
        End If

        Return numero

    End Function
    ''' <summary>
    ''' Three-argument entry point that calls the firmarPDF overload with False as the fourth
    ''' argument.
    ''' </summary>
    <ComVisibleAttribute(True)> _
    Public Function firmarPDF(ByVal rutaPDF As String, ByVal rutaCertificado As String, ByVal Password As String) As Integer
        Return firmarPDF(rutaPDF, rutaCertificado, Password, False)
    End Function
    ''' <summary>
    ''' Reassigns the configured inch corners for the chosen rotation before converting them with
    ''' PulgadasAPuntosDeItextSharp. For corners (1, 2)-(3, 5): 90 gives lower-left (5, 1) and
    ''' upper-right (2, 3); 180 swaps them to (3, 5)-(1, 2); 270 gives (2, 3)-(5, 1). Any other
    ''' value, including Grados0, keeps the corners unchanged.
    ''' </summary>
    Private Function obtenerRectanguloRotado(ByVal angulo As EnumAnguloRotacion) As Rectangle
        Dim xIL As Single
        Dim yIL As Single
        Dim xSD As Single
        Dim ySD As Single
        Select Case angulo
            Case EnumAnguloRotacion.Grados90
                xIL = YSuperiorDerechaRectanguloFirmaVisibleEnPulgadas
                yIL = XInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas
                xSD = YInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas
                ySD = XSuperiorDerechaRectanguloFirmaVisibleEnPulgadas
            Case EnumAnguloRotacion.Grados180
                xIL = XSuperiorDerechaRectanguloFirmaVisibleEnPulgadas
                yIL = YSuperiorDerechaRectanguloFirmaVisibleEnPulgadas
                xSD = XInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas
                ySD = YInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas
            Case EnumAnguloRotacion.Grados270
                xIL = YInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas
                yIL = XSuperiorDerechaRectanguloFirmaVisibleEnPulgadas
                xSD = YSuperiorDerechaRectanguloFirmaVisibleEnPulgadas
                ySD = XInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas
            Case Else
                xIL = XInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas
                yIL = YInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas
                xSD = XSuperiorDerechaRectanguloFirmaVisibleEnPulgadas
                ySD = YSuperiorDerechaRectanguloFirmaVisibleEnPulgadas
        End Select
        Return New Rectangle(PulgadasAPuntosDeItextSharp(xIL), PulgadasAPuntosDeItextSharp(yIL), PulgadasAPuntosDeItextSharp(xSD), PulgadasAPuntosDeItextSharp(ySD))

    End Function
    ''' <summary>
    ''' For 90 and 270 degrees width and height are swapped, since after the layer is rotated the
    ''' text runs along the rectangle's height. Any angle outside the four cases leaves the column
    ''' unset. The column starts at the layer origin, uses textsize as leading, and uses alignment
    ''' 0.
    ''' </summary>
    Private Sub prepararColumnText(ByRef ct2 As ColumnText, ByVal rectangulo As Rectangle, ByVal angulo As EnumAnguloRotacion, ByVal fuente As Font, ByVal texto As String, ByVal textsize As Single)
        Select Case angulo
            Case EnumAnguloRotacion.Grados0
                ct2.SetSimpleColumn(New Phrase(texto, fuente), 0.0!, 0.0!, rectangulo.Width, rectangulo.Height, textsize, 0)
            Case EnumAnguloRotacion.Grados90
                ct2.SetSimpleColumn(New Phrase(texto, fuente), 0.0!, 0.0!, rectangulo.Height, rectangulo.Width, textsize, 0)
            Case EnumAnguloRotacion.Grados180
                ct2.SetSimpleColumn(New Phrase(texto, fuente), 0.0!, 0.0!, rectangulo.Width, rectangulo.Height, textsize, 0)
            Case EnumAnguloRotacion.Grados270
                ct2.SetSimpleColumn(New Phrase(texto, fuente), 0.0!, 0.0!, rectangulo.Height, rectangulo.Width, textsize, 0)
        End Select

    End Sub
    ''' <summary>
    ''' Builds the visible signature: text from prepararTextoFirmaVisible, an Arial font sized to
    ''' fit, and a box on NumeroPaginaFirmaVisible. iText draws the box when it is not rotated; when
    ''' rotated, the text is drawn by hand into layer 2. The same text can optionally be stamped on
    ''' every other page.
    ''' </summary>
    Private Sub realizarRectanguloFirmaVisible(ByRef sap As PdfSignatureAppearance, ByVal friendlyName As String, ByVal CSV As String)
        Dim totalPaginas As Integer = sap.Stamper.Reader.NumberOfPages
        ' A page of 0 or past the end selects the last page. The property itself is overwritten,
        ' so the choice persists for later calls.
        If NumeroPaginaFirmaVisible = 0 OrElse NumeroPaginaFirmaVisible > totalPaginas Then NumeroPaginaFirmaVisible = totalPaginas

        Dim texto As String = prepararTextoFirmaVisible(sap, friendlyName, CSV)


        Dim rectangulo As New Rectangle(PulgadasAPuntosDeItextSharp(XInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas), PulgadasAPuntosDeItextSharp(YInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas), PulgadasAPuntosDeItextSharp(XSuperiorDerechaRectanguloFirmaVisibleEnPulgadas), PulgadasAPuntosDeItextSharp(YSuperiorDerechaRectanguloFirmaVisibleEnPulgadas))
        Dim n2 As PdfTemplate
        Dim matriz As New System.Drawing.Drawing2D.Matrix

        ' Arial is loaded from the Fonts folder beside the Windows system folder, with Cp1252
        ' encoding, and embedded in the PDF.
        Dim bf As BaseFont = BaseFont.CreateFont(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.System), "..\Fonts\arial.ttf"), "Cp1252", True)
        ' FitText returns the largest size, at most 20, at which the text fits the unrotated
        ' rectangle.
        Dim textSize As Single = iTextSharp.text.pdf.PdfSignatureAppearance.FitText(New Font(bf), texto, rectangulo, 20.0!, 1)
        Dim fuente As New Font(bf, textSize)
        If (Not RotarRectanguloFirmaVisible) Then
            sap.SetVisibleSignature(rectangulo, NumeroPaginaFirmaVisible, Nothing)
        Else
            Dim rectanguloRotado As Rectangle = obtenerRectanguloRotado(AnguloRotacionRectanguloFirmaVisible)
            sap.SetVisibleSignature(rectanguloRotado, NumeroPaginaFirmaVisible, Nothing)


            ' Requesting layer 2 and drawing into it replaces the text iText would otherwise
            ' generate for that layer.
            n2 = sap.GetLayer(2)

            If (AnguloRotacionRectanguloFirmaVisible <> EnumAnguloRotacion.Grados0) Then
                ' The enum's numeric value is passed to Rotate as degrees. The matrix's six
                ' elements are concatenated onto the layer's transform so the column text below is
                ' drawn rotated.
                matriz.Rotate(AnguloRotacionRectanguloFirmaVisible, System.Drawing.Drawing2D.MatrixOrder.Append)
                n2.ConcatCtm(matriz.Elements(0), matriz.Elements(1), matriz.Elements(2), matriz.Elements(3), matriz.Elements(4), matriz.Elements(5))
            End If
            Dim ct2 As New iTextSharp.text.pdf.ColumnText(n2)
            ct2.RunDirection = 1
            prepararColumnText(ct2, rectanguloRotado, AnguloRotacionRectanguloFirmaVisible, fuente, texto, textSize)

            ct2.Go()
        End If

        'Si se pide que se muestre en todas las paginas del documento la información de firma vemos que hacer.
        If IncluirInformacionFirmaTodasPaginas Then
            ' Every page except the signature page gets a copy of the text. It is drawn into a
            ' template sized to the unrotated rectangle, wrapped as an image, rotated by the same
            ' angle and placed at that rectangle's lower-left corner.
            For cuenta As Integer = 1 To sap.Stamper.Reader.NumberOfPages
                If cuenta <> NumeroPaginaFirmaVisible Then
                    Dim cb As PdfContentByte = sap.Stamper.GetOverContent(cuenta)
                    Dim rotacion As Single = AnguloRotacionRectanguloFirmaVisible
                    Dim w As Single = rectangulo.Width
                    Dim h As Single = rectangulo.Height
                    Dim x As Single = rectangulo.Left
                    Dim y As Single = rectangulo.Bottom

                    Dim template As PdfTemplate = cb.CreateTemplate(w, h)
                    Dim t As ColumnText = New ColumnText(template)
                    t.RunDirection = iTextSharp.text.pdf.PdfWriter.RUN_DIRECTION_NO_BIDI
                    t.SetSimpleColumn(New Phrase(texto, fuente), 0, 0, w, h, textSize, Element.ALIGN_LEFT)
                    t.Go()
                    Dim img As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(template)
                    img.Interpolation = True
                    img.ScaleAbsolute(w, h)
                    img.RotationDegrees = rotacion ' the angle of rotation
                    img.SetAbsolutePosition(x, y)
                    cb.AddImage(img)
                End If
            Next cuenta
        End If


    End Sub
#End Region

End Class
