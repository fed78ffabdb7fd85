' Converts a series of images into one multi-page PDF, each page sized to its own image, then
' signs it and writes the file to rutaPDF. Both overloads build the unsigned PDF 1.6 in memory and
' optionally derive the CSV from those bytes and the certificate. They then reopen it with a
' stamper in append mode and sign, either with a PKCS#12 file or, when rutCertificado is not an
' existing file, with a store certificate found by that serial number, optionally through a
' time-stamping service. The FIBITMAP overload returns an integer code. The Stream overload loads
' and frees its own bitmaps and returns the signed file's bytes, or Nothing with the message left
' in m_UltimaExcepcion.
Imports System.Net
Imports System.IO
Imports FreeImageAPI
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.xml
Imports System.IO.File

Imports Org.BouncyCastle.X509
Imports Org.BouncyCastle.OpenSsl
Imports Org.BouncyCastle.Crypto
Imports Org.BouncyCastle.Pkcs
Imports Org.BouncyCastle.Security

Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography

Imports ObmezaAgent.tsa

Partial Public Class PdfNet


#Region "Propiedades "

#Region "Propiedades Privadas "



#End Region

#Region "Prpiedades Publicas"

#End Region 'Fin de Propiedades Publicas

#End Region 'end Propiedades



    ' <summary>
    ''Convierte la imagen pasada como parámetro en formato pdf y crea el fichero pdf
    ''resultante con al firma electrónica, en formatoSubFilter de Adobe PPKCS7 
    ''</summary>
    ''<param name="ArrFImg">Array de reference al bitmap de la imagen a convertir(No lo altera en modo alguno)</param>
    ''<param name="rutaPDF">Ruta donde se debe grabar el pdf resultante</param>
    ''<param name="rutCertificado">Ruta del certificado PFX (incluyendo clave privada) digital a utilizar para firmar el documento</param>
    ''<param name="password">Password de la clave privada del certificado</param>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function ConvertirYFirmarFMultiImg(ByVal ArrFImg As FIBITMAP(), ByRef rutaPDF As String, ByVal rutCertificado As String, ByVal password As String, ByVal FirmaVisible As Boolean) As Integer

        ' Codes: 10 when not validado, 3 when the first bitmap is null, 500 for exceptions while
        ' building pages or reading the store, 11 for time-stamping network errors and 5 for other
        ' signing errors; otherwise ResolverRuta's value. The certificate path is not checked up
        ' front here; whether it exists decides between the PKCS#12 and store paths.
        Dim fEntrada As FIBITMAP
        Dim datInicio As DateTime = DateTime.Now

        If Not validado Then

            m_UltimaExcepcion = Excepciones(10)

            Return 10

        End If

        Dim codError As Integer = 0

        codError = ResolverRuta(rutaPDF)


        Try


            ' With Nothing or an empty array, fEntrada keeps its default value, whose IsNull is
            ' true, so the result is code 3.
            If (ArrFImg IsNot Nothing) AndAlso ArrFImg.Length > 0 Then
                fEntrada = ArrFImg(0)
            End If


            If fEntrada.IsNull Then

                codError = 3

            Else

                Dim msPDF As New MemoryStream

                'Primero hay que generar el fichero pdf, convirtiendo la imagen a pdf
                Dim oPDF As Document

                Try

                    ' The first page uses the 72-times-pixels-over-dpi rule; for example, 1700
                    ' pixels at 200 dpi give 612 points.
                    Dim rsize As Rectangle = New Rectangle(72 * FreeImage.GetWidth(fEntrada) / FreeImage.GetResolutionX(fEntrada), 72 * FreeImage.GetHeight(fEntrada) / FreeImage.GetResolutionY(fEntrada))
                    oPDF = New Document(rsize)

                    Dim _PdfWriter As PdfWriter = PdfWriter.GetInstance(oPDF, msPDF)
                    ' The writer is set to PDF 1.6 before the document is opened.
                    _PdfWriter.SetPdfVersion(PdfWriter.PdfVersion16)

                    If Not String.IsNullOrEmpty(m_PalabrasClave) Then
                        oPDF.AddKeywords(m_PalabrasClave)

                    End If

                    oPDF.Open()

                    ' The page count is the array's length. The first page already has its size
                    ' from rsize, so only later pages change it.
                    Dim CNumPag As Integer = 1
                    If Not ArrFImg Is Nothing Then
                        CNumPag = ArrFImg.Length
                    End If

                    Dim cb As PdfContentByte = _PdfWriter.DirectContent

                    For cPag As Integer = 0 To CNumPag - 1
                        ' For later pages the size is set before NewPage, because iText applies
                        ' SetPageSize to the next page it starts. A null bitmap at a later index
                        ' adds no page and draws nothing.
                        If cPag > 0 Then
                            'Tenemos que poner una nueva pagina

                            fEntrada = ArrFImg(cPag)

                            If Not fEntrada.IsNull Then
                                'Debemos obtener el tamaño de la imagen de entrada y la resolucion a la que está
                                'nos aseguramos que el documento pdf se genere a un tamaño similar al original
                                Dim size As Rectangle = New Rectangle(72 * FreeImage.GetWidth(fEntrada) / FreeImage.GetResolutionX(fEntrada), 72 * FreeImage.GetHeight(fEntrada) / FreeImage.GetResolutionY(fEntrada))
                                oPDF.SetPageSize(size)
                                oPDF.NewPage()
                            End If
                        End If
                        If Not fEntrada.IsNull Then
                            'Código que convierte la imagen en memory stream a un objeto image de itextsharp
                            Dim pdfImg As iTextSharp.text.Image
                            Dim resX As Integer
                            ' At 200 dpi both scale factors are 36%, mapping 1700 pixels to 612
                            ' points so the image fills its page.
                            resX = FreeImage.GetResolutionX(fEntrada)

                            ' The bitmap is re-encoded to PNG in a FreeImage memory block and
                            ' copied out before CloseMemory frees it. The caller's bitmaps are not
                            ' unloaded here.
                            Dim fmem As FIMEMORY = FreeImage.OpenMemory(0, 0)
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_PNG, fEntrada, fmem, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                            Dim pBuffer As IntPtr = 0
                            Dim bufferLength As Integer = 0
                            FreeImage.AcquireMemory(fmem, pBuffer, bufferLength)
                            Dim bytesImagen(bufferLength) As Byte
                            System.Runtime.InteropServices.Marshal.Copy(pBuffer, bytesImagen, 0, bufferLength)

                            'Ahora cerramos la memoria y creamos la imagen
                            FreeImage.CloseMemory(fmem)
                            pdfImg = Image.GetInstance(bytesImagen)
                            pdfImg.ScalePercent(72F / resX * 100, 72F / FreeImage.GetResolutionY(fEntrada) * 100)

                            pdfImg.SetAbsolutePosition(0, 0)
                            cb.AddImage(pdfImg, True)
                        End If
                    Next

                Catch ex As Exception
                    m_UltimaExcepcion = ex.Message
                    Return 500

                Finally
                    ' Closing completes the PDF in msPDF. Both the CSV hash and the reader below
                    ' use these ToArray bytes, so the CSV is computed over exactly the unsigned
                    ' content.
                    oPDF.Close()

                End Try

                Dim rutaPDFHASH As String = String.Empty

                ' The CSV is computed from the generated PDF bytes rather than from a path. It is
                ' needed for the metadata or when the custom visible text contains $CSV$.
                If ponerMetadatoCSV OrElse (MostrarTextoPersonalizadoFirmaVisible AndAlso TextoPersonalizadoFirmaVisible.Contains("$CSV$")) Then

                    rutaPDFHASH = obtenerHashDocumentoByteArrayYCertificado(rutCertificado, password, msPDF.ToArray)

                End If

                If (ponerMetadatoCSV AndAlso Not String.IsNullOrEmpty(rutaPDFHASH)) Then

                    'IT32247
                    oMetaDatos.AnnadirMetaDato(C_TituloMetadatoCSV, rutaPDFHASH)

                End If


                Dim reader As PdfReader = New PdfReader(msPDF.ToArray())
                Dim fsPdf As FileStream = New FileStream(rutaPDF, FileMode.Create, FileAccess.Write)

                ' Append mode keeps the generated PDF and adds the signature to fsPdf as an
                ' incremental update.
                Dim stamper As PdfStamper = PdfStamper.CreateSignature(reader, fsPdf, ChrW(6), Nothing, True)

                'IT32957
                If (oMetaDatos.bYaInicializado) Then

                    ' Metadata, including any CSV entry just added, is copied only when oMetaDatos
                    ' has been initialised.
                    stamper.MoreInfo = oMetaDatos.ObtenerInfo()

                    stamper.XmpMetadata = oMetaDatos.ObtenerStream()

                End If


                ' An existing file selects PKCS#12 signing; otherwise rutCertificado is looked up
                ' as a serial number in the certificate store.
                Dim esP12 As Boolean = System.IO.File.Exists(rutCertificado)

                Dim store As Pkcs12Store

                If esP12 Then

                    ' This load is outside the signing Try, so a failure here reaches the outer
                    ' Catch and yields 500.
                    store = CrearPkcs12Store(New FileStream(rutCertificado, FileMode.Open, FileAccess.Read), password.ToCharArray())

                End If


                Try

                    Dim appearance As PdfSignatureAppearance = stamper.SignatureAppearance

                    Dim alias_obtenido As String

                    If esP12 Then

                        ' The first alias with a private key is taken. If none has one,
                        ' alias_obtenido keeps the last alias seen, the key lookup returns nothing
                        ' and reading Key fails with code 5.
                        Dim ie As IEnumerator = store.Aliases.GetEnumerator()

                        While ie.MoveNext()

                            alias_obtenido = ie.Current

                            If store.IsKeyEntry(alias_obtenido) Then

                                Exit While

                            End If

                        End While

                        Dim pk As AsymmetricKeyParameter = store.GetKey(alias_obtenido).Key

                        Dim chain As X509CertificateEntry() = store.GetCertificateChain(alias_obtenido)

                        ' chain2 keeps the chain's order, so chain2(0) is the signing certificate
                        ' used for the CN and for time stamping.
                        Dim chain2 As Org.BouncyCastle.X509.X509Certificate() = New Org.BouncyCastle.X509.X509Certificate(chain.Length - 1) {}

                        For k As Integer = 0 To chain.Length - 1

                            chain2(k) = chain(k).Certificate

                        Next

                        'Poner un timestamp en caso de haberlo especificado en la propiedad
                        appearance.SetCrypto(pk, chain2, Nothing, PdfSignatureAppearance.WincerSigned)

                        ' Since SetCrypto above received the private key, iText computes the
                        ' signature when the stamper is closed in the Finally.
                        appearance.Reason = m_RazondeFirma
                        appearance.Location = m_Localizacion

                        If FirmaVisible Then

                            If FirmaVisible Then

                                'IT33554
                                Dim subfields As PdfPKCS7.X509Name = PdfPKCS7.GetSubjectFields(chain2(0))

                                ' The subject's common name is shown as the signer, and the CSV is
                                ' passed along for the visible text.
                                Dim nombre As String = subfields.GetField("CN")

                                'Coordenadas firma visible IT27044 IT27043
                                realizarRectanguloFirmaVisible(appearance, nombre, rutaPDFHASH)


                            End If

                        End If

                        If usarServicioSelladoTiempo Then


                            ' The key and leaf certificate go into a fresh in-memory PKCS#12 under
                            ' the subject DN and the same password. It is reloaded as an
                            ' X509Certificate2, the form TSASign.SignHashed takes, while the full
                            ' chain is passed separately.
                            Dim tsa_store As Pkcs12Store = CrearPkcs12Store()

                            Dim friendlyName As String = chain2(0).SubjectDN.ToString()

                            Dim x_entry As X509CertificateEntry = New X509CertificateEntry(chain2(0))

                            tsa_store.SetCertificateEntry(friendlyName, x_entry)

                            tsa_store.SetKeyEntry(friendlyName, New AsymmetricKeyEntry(pk), {x_entry})


                            Dim random As SecureRandom = New SecureRandom()

                            Dim msstore As MemoryStream = New MemoryStream()

                            tsa_store.Save(msstore, password.ToCharArray(), random)

                            TSASign.SignHashed(New X509Certificate2(msstore.ToArray(), password, X509KeyStorageFlags.PersistKeySet Or X509KeyStorageFlags.Exportable), chain2, appearance, WebSelladoTiempo, UsuarioSelladoTiempo, PasswordSelladoTiempo)

                        End If

                    Else

                        Dim oCollection As X509Certificate2Collection

                        Dim oStore As X509Store

                        Dim cert As X509Certificate2

                        Try

                            ' A parameterless X509Store is the current user's personal store. The
                            ' serial-number search uses validOnly False, so certificates that fail
                            ' validation also match.
                            oStore = New X509Store()

                            oStore.Open(OpenFlags.ReadOnly)

                            oCollection = oStore.Certificates.Find(X509FindType.FindBySerialNumber, rutCertificado, False)

                            ' When nothing matches, cert stays Nothing and reading its RawData
                            ' below fails, giving code 5.
                            If oCollection.Count > 0 Then

                                cert = oCollection.Item(0)

                            End If

                        Catch ex As Exception

                            m_UltimaExcepcion = ex.Message
                            codError = 500
                            ' Store errors return 500 at once, and the Finally still closes the
                            ' store.
                            Return codError

                        Finally

                            oStore.Close()

                        End Try

                        Dim cp As X509CertificateParser = New X509CertificateParser()
                        ' The chain holds only the store certificate itself, without issuer
                        ' certificates.
                        Dim chain As Org.BouncyCastle.X509.X509Certificate() = New Org.BouncyCastle.X509.X509Certificate() {cp.ReadCertificate(cert.RawData)}

                        ' No private key goes to iText, so the signature is produced below through
                        ' SignMsg or by TSASign.
                        appearance.SetCrypto(Nothing, chain, Nothing, PdfSignatureAppearance.WincerSigned)

                        appearance.Reason = m_RazondeFirma
                        appearance.Location = m_Localizacion

                        If FirmaVisible Then 'Coordenadas firma visible IT27044 IT27043

                            If FirmaVisible Then

                                Dim subfields As PdfPKCS7.X509Name = PdfPKCS7.GetSubjectFields(chain(0))

                                Dim nombre As String = subfields.GetField("CN")

                                realizarRectanguloFirmaVisible(appearance, nombre, rutaPDFHASH)

                            End If


                        End If
                        'IT30777
                        If Not usarServicioSelladoTiempo Then

                            ' The dictionary is written by hand: the Adobe.PPKMS filter with the
                            ' adbe.pkcs7.sha1 subfilter, the signing date and the signer's CN.
                            Dim dic As PdfSignature = New PdfSignature(PdfName.AdobePpkms, PdfName.AdbePkcs7Sha1)

                            dic.Date = New PdfDate(appearance.SignDate)

                            'IT33554
                            Dim subfields As PdfPKCS7.X509Name = PdfPKCS7.GetSubjectFields(chain(0))

                            Dim nombre As String = subfields.GetField("CN")

                            dic.Name = nombre

                            ' In VB string comparison Nothing equals an empty string, so empty
                            ' reasons and locations are also left out.
                            If appearance.Reason <> Nothing Then

                                dic.Reason = appearance.Reason

                            End If

                            If appearance.Location <> Nothing Then

                                dic.Location = appearance.Location

                            End If


                            appearance.CryptoDictionary = dic

                            Dim contentEstimated As Integer = 4000

                            Dim exc As New System.util.NullValueDictionary(Of PdfName, Integer)()

                            ' Two hex digits per byte plus two delimiters: 4000 * 2 + 2 = 8002
                            ' characters reserved for /Contents.
                            exc(PdfName.CONTENTS) = contentEstimated * 2 + 2

                            appearance.PreClose(exc)

                            'Code to sign document - START

                            Dim messageDigest As HashAlgorithm = New SHA1CryptoServiceProvider()

                            ' RangeStream covers the whole file except the reserved gap, so the
                            ' SHA-1 digest spans exactly the byte ranges a verifier recomputes.
                            Dim s1 As Stream = appearance.RangeStream

                            ' Read signed bytes and calculate the digest message.

                            Dim read As Integer = 0

                            Dim Buff(8191) As Byte

                            read = s1.Read(Buff, 0, 8192)

                            Do While (read > 0)

                                messageDigest.TransformBlock(Buff, 0, read, Buff, 0)

                                read = s1.Read(Buff, 0, 8192)

                            Loop

                            messageDigest.TransformFinalBlock(Buff, 0, 0)

                            ' The digest and the store certificate go to SignMsg. Its result must
                            ' fit in 4000 bytes, or the Array.Copy below throws and the result is
                            ' code 5.
                            Dim pk() As Byte = SignMsg(messageDigest.Hash, cert, False)

                            'Code to sign document - END

                            Dim outc As Byte() = New Byte((contentEstimated - 1)) {}

                            ' Place the signature in the /Contents key.

                            Dim dic2 As New PdfDictionary

                            ' Zero padding fills the reservation; for example, a 2500-byte
                            ' signature leaves 1500 zero bytes, written as 8000 hex digits in
                            ' total.
                            Array.Copy(pk, 0, outc, 0, pk.Length)

                            dic2.Put(PdfName.CONTENTS, New PdfString(outc).SetHexWriting(True))

                            ' Closing the appearance completes the file, so the Finally does not
                            ' close the stamper on this path.
                            appearance.Close(dic2)

                        Else

                            'Sign with TSA time stamping
                            TSASign.SignHashed(cert, chain, appearance, WebSelladoTiempo, UsuarioSelladoTiempo, PasswordSelladoTiempo)

                        End If

                    End If

                Catch wex As WebException
                    codError = 11 'Excepcion al tratart de conectar con el servidor de sellado de tiempo

                Catch ex As Exception

                    ' Any other signing error becomes code 5, and the exception text is not kept.
                    codError = 5

                Finally
                    ' Only the PKCS#12 path without time stamping is closed here, which is when
                    ' iText writes that signature. An exception from Close escapes the Finally and
                    ' ends as 500.
                    If esP12 AndAlso Not usarServicioSelladoTiempo Then

                        stamper.Close()

                    End If


                    ' A zero-length output is deleted. Errors while measuring, closing or deleting
                    ' are swallowed, so the code already set stands.
                    Try

                        Dim tamanoPdf As Long = fsPdf.Length

                        fsPdf.Close()

                        If tamanoPdf = 0 Then

                            System.IO.File.Delete(rutaPDF)

                        End If

                    Catch ex As Exception

                    End Try

                End Try

            End If

        Catch ex As Exception

            m_UltimaExcepcion = ex.Message
            codError = 500

        End Try

        ' A 500 keeps the exception message; every other code takes its message from Excepciones.
        If codError <> 500 Then

            m_UltimaExcepcion = Excepciones(codError)

        End If

        Dim datFin As DateTime = DateTime.Now

        Dim datDifer As TimeSpan = datFin.Subtract(datInicio)


        Return codError

    End Function

    ''' <summary>
    ''' Este método se encarga de convertir y firmar una imagen tiff en memory
    ''' </summary>
    ''' <param name="ArrFImg">Array de streams con las imágenes tiff a convertir a PDF</param>
    ''' <param name="rutaPDF">La ruta del fichero PDF donde se almacenará el documento con la firma</param>
    ''' <param name="rutCertificado">El certificado a utilizar para firmarlo (si es un .p12, es la ruta al fichero, 
    ''' si es en el almacen de Microsoft, es la propiedad Serial Number del certificado)</param>
    ''' <param name="password">El password del certificado</param>
    ''' <param name="FirmaVisible">Indica si se debe mostrar la firma visible o no</param>
    ''' <returns>Array de bytes del PDF resultante o nada en caso de error.</returns>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function ConvertirYFirmarFMultiImg(ByVal ArrFImg As List(Of System.IO.Stream), ByRef rutaPDF As String, ByVal rutCertificado As String, ByVal password As String, ByVal FirmaVisible As Boolean) As Byte()

        ' Stream-based variant: each stream is rewound, loaded with FreeImage, drawn and unloaded
        ' before the same signing runs. It returns the signed file's bytes, or Nothing on failure.
        ' Failures include not validado, a first image that loads as null (3), errors while
        ' building pages or reading the store, a time-stamping network error (11) or another
        ' signing error (5).
        Dim fEntrada As FIBITMAP
        Dim datInicio As DateTime = DateTime.Now

        If Not validado Then

            m_UltimaExcepcion = Excepciones(10)

            Return Nothing

        End If

        Dim codError As Integer = 0

        codError = ResolverRuta(rutaPDF)


        Try

            If (ArrFImg IsNot Nothing) AndAlso ArrFImg.Count > 0 Then
                ' The stream is rewound so one the caller has already read still loads from its
                ' start. A Nothing or empty list leaves fEntrada at its default null value and
                ' gives code 3.
                ArrFImg(0).Position = 0
                fEntrada = FreeImage.LoadFromStream(ArrFImg(0))
            End If


            If fEntrada.IsNull Then

                codError = 3

            Else

                Dim msPDF As New MemoryStream

                'Primero hay que generar el fichero pdf, convirtiendo la imagen a pdf
                Dim oPDF As Document

                Try

                    Dim rsize As Rectangle = New Rectangle(72 * FreeImage.GetWidth(fEntrada) / FreeImage.GetResolutionX(fEntrada), 72 * FreeImage.GetHeight(fEntrada) / FreeImage.GetResolutionY(fEntrada))
                    oPDF = New Document(rsize)

                    Dim _PdfWriter As PdfWriter = PdfWriter.GetInstance(oPDF, msPDF)
                    _PdfWriter.SetPdfVersion(PdfWriter.PdfVersion16)

                    If Not String.IsNullOrEmpty(m_PalabrasClave) Then
                        oPDF.AddKeywords(m_PalabrasClave)

                    End If

                    oPDF.Open()

                    Dim CNumPag As Integer = 1
                    If Not ArrFImg Is Nothing Then
                        CNumPag = ArrFImg.Count
                    End If

                    Dim cb As PdfContentByte = _PdfWriter.DirectContent

                    For cPag As Integer = 0 To CNumPag - 1
                        If cPag > 0 Then
                            'Tenemos que poner una nueva pagina
                            ArrFImg(cPag).Position = 0
                            ' Later streams are loaded one at a time; the previous bitmap was
                            ' already unloaded after its page was drawn. A stream that loads as
                            ' null adds no page.
                            fEntrada = FreeImage.LoadFromStream(ArrFImg(cPag))

                            If Not fEntrada.IsNull Then
                                'Debemos obtener el tamaño de la imagen de entrada y la resolucion a la que está
                                'nos aseguramos que el documento pdf se genere a un tamaño similar al original
                                Dim size As Rectangle = New Rectangle(72 * FreeImage.GetWidth(fEntrada) / FreeImage.GetResolutionX(fEntrada), 72 * FreeImage.GetHeight(fEntrada) / FreeImage.GetResolutionY(fEntrada))
                                oPDF.SetPageSize(size)
                                oPDF.NewPage()
                            End If
                        End If
                        If Not fEntrada.IsNull Then
                            'Código que convierte la imagen en memory stream a un objeto image de itextsharp
                            Dim pdfImg As iTextSharp.text.Image
                            Dim resX As Integer
                            resX = FreeImage.GetResolutionX(fEntrada)

                            Dim fmem As FIMEMORY = FreeImage.OpenMemory(0, 0)
                            FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_PNG, fEntrada, fmem, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                            Dim pBuffer As IntPtr = 0
                            Dim bufferLength As Integer = 0
                            FreeImage.AcquireMemory(fmem, pBuffer, bufferLength)
                            Dim bytesImagen(bufferLength) As Byte
                            System.Runtime.InteropServices.Marshal.Copy(pBuffer, bytesImagen, 0, bufferLength)

                            'Ahora cerramos la memoria y creamos la imagen
                            FreeImage.CloseMemory(fmem)
                            pdfImg = Image.GetInstance(bytesImagen)
                            ' At 300 dpi both scales are 24%, so a 2550 x 3300 pixel image becomes
                            ' a 612 x 792 point page.
                            pdfImg.ScalePercent(72F / resX * 100, 72F / FreeImage.GetResolutionY(fEntrada) * 100)

                            pdfImg.SetAbsolutePosition(0, 0)
                            cb.AddImage(pdfImg, True)

                            ' Unloading right after drawing keeps only one decoded bitmap in
                            ' memory at a time. The PNG bytes were already copied into managed
                            ' memory, so the Image no longer depends on the bitmap.
                            FreeImage.Unload(fEntrada)
                        End If
                    Next

                Catch ex As Exception
                    m_UltimaExcepcion = ex.Message
                    ' A page-building failure returns Nothing with the exception message kept;
                    ' codError is not updated.
                    Return Nothing

                Finally
                    oPDF.Close()

                End Try

                Dim rutaPDFHASH As String = String.Empty

                If ponerMetadatoCSV OrElse (MostrarTextoPersonalizadoFirmaVisible AndAlso TextoPersonalizadoFirmaVisible.Contains("$CSV$")) Then

                    ' As in the array overload, the CSV is computed from the unsigned PDF bytes
                    ' before they are reopened for signing.
                    rutaPDFHASH = obtenerHashDocumentoByteArrayYCertificado(rutCertificado, password, msPDF.ToArray)

                End If

                If (ponerMetadatoCSV AndAlso Not String.IsNullOrEmpty(rutaPDFHASH)) Then

                    'IT32247
                    oMetaDatos.AnnadirMetaDato(C_TituloMetadatoCSV, rutaPDFHASH)

                End If


                Dim reader As PdfReader = New PdfReader(msPDF.ToArray())
                Dim fsPdf As FileStream = New FileStream(rutaPDF, FileMode.Create, FileAccess.Write)

                ' The stamper appends the signature to the generated PDF as an incremental update
                ' on fsPdf.
                Dim stamper As PdfStamper = PdfStamper.CreateSignature(reader, fsPdf, ChrW(6), Nothing, True)

                'IT32957
                If (oMetaDatos.bYaInicializado) Then

                    stamper.MoreInfo = oMetaDatos.ObtenerInfo()

                    stamper.XmpMetadata = oMetaDatos.ObtenerStream()

                End If


                ' An existing file selects PKCS#12 signing; any other value is treated as a serial
                ' number in the store.
                Dim esP12 As Boolean = System.IO.File.Exists(rutCertificado)

                Dim store As Pkcs12Store

                If esP12 Then

                    ' Exceptions while loading the store fall outside the signing Try and end as
                    ' Nothing with code 500.
                    store = CrearPkcs12Store(New FileStream(rutCertificado, FileMode.Open, FileAccess.Read), password.ToCharArray())

                End If


                Try

                    Dim appearance As PdfSignatureAppearance = stamper.SignatureAppearance

                    Dim alias_obtenido As String

                    If esP12 Then

                        ' If no alias is a key entry, alias_obtenido ends as the last alias and
                        ' the key access below fails with code 5.
                        Dim ie As IEnumerator = store.Aliases.GetEnumerator()

                        While ie.MoveNext()

                            alias_obtenido = ie.Current

                            If store.IsKeyEntry(alias_obtenido) Then

                                Exit While

                            End If

                        End While

                        Dim pk As AsymmetricKeyParameter = store.GetKey(alias_obtenido).Key

                        Dim chain As X509CertificateEntry() = store.GetCertificateChain(alias_obtenido)

                        Dim chain2 As Org.BouncyCastle.X509.X509Certificate() = New Org.BouncyCastle.X509.X509Certificate(chain.Length - 1) {}

                        For k As Integer = 0 To chain.Length - 1

                            chain2(k) = chain(k).Certificate

                        Next


                        ' With the private key handed to iText, the signature is computed when
                        ' stamper.Close runs in the Finally. Only after that does the file on disk
                        ' hold the signed PDF.
                        appearance.SetCrypto(pk, chain2, Nothing, PdfSignatureAppearance.WincerSigned)

                        appearance.Reason = m_RazondeFirma
                        appearance.Location = m_Localizacion

                        If FirmaVisible Then

                            If FirmaVisible Then

                                'IT33554
                                Dim subfields As PdfPKCS7.X509Name = PdfPKCS7.GetSubjectFields(chain2(0))

                                Dim nombre As String = subfields.GetField("CN")

                                'Coordenadas firma visible IT27044 IT27043
                                realizarRectanguloFirmaVisible(appearance, nombre, rutaPDFHASH)


                            End If

                        End If

                        If usarServicioSelladoTiempo Then


                            ' The repackaged PKCS#12 holds only the leaf certificate and key, so
                            ' they load into an X509Certificate2 for TSASign. password must not be
                            ' Nothing, since ToCharArray is called on it.
                            Dim tsa_store As Pkcs12Store = CrearPkcs12Store()

                            Dim friendlyName As String = chain2(0).SubjectDN.ToString()

                            Dim x_entry As X509CertificateEntry = New X509CertificateEntry(chain2(0))

                            tsa_store.SetCertificateEntry(friendlyName, x_entry)

                            tsa_store.SetKeyEntry(friendlyName, New AsymmetricKeyEntry(pk), {x_entry})


                            Dim random As SecureRandom = New SecureRandom()

                            Dim msstore As MemoryStream = New MemoryStream()

                            tsa_store.Save(msstore, password.ToCharArray(), random)

                            TSASign.SignHashed(New X509Certificate2(msstore.ToArray(), password, X509KeyStorageFlags.PersistKeySet Or X509KeyStorageFlags.Exportable), chain2, appearance, WebSelladoTiempo, UsuarioSelladoTiempo, PasswordSelladoTiempo)

                        End If

                    Else

                        Dim oCollection As X509Certificate2Collection

                        Dim oStore As X509Store

                        Dim cert As X509Certificate2

                        Try

                            oStore = New X509Store()

                            oStore.Open(OpenFlags.ReadOnly)

                            ' Only the first serial-number match is used.
                            oCollection = oStore.Certificates.Find(X509FindType.FindBySerialNumber, rutCertificado, False)

                            If oCollection.Count > 0 Then

                                cert = oCollection.Item(0)

                            End If

                        Catch ex As Exception

                            m_UltimaExcepcion = ex.Message
                            codError = 500
                            Return Nothing

                        Finally

                            oStore.Close()

                        End Try

                        Dim cp As X509CertificateParser = New X509CertificateParser()
                        ' With no match, cert is still Nothing and cert.RawData throws, caught as
                        ' code 5 so the function returns Nothing.
                        Dim chain As Org.BouncyCastle.X509.X509Certificate() = New Org.BouncyCastle.X509.X509Certificate() {cp.ReadCertificate(cert.RawData)}

                        ' SetCrypto without a key leaves signing to the explicit digest below or
                        ' to TSASign.
                        appearance.SetCrypto(Nothing, chain, Nothing, PdfSignatureAppearance.WincerSigned)

                        appearance.Reason = m_RazondeFirma
                        appearance.Location = m_Localizacion

                        If FirmaVisible Then 'Coordenadas firma visible IT27044 IT27043

                            If FirmaVisible Then

                                Dim subfields As PdfPKCS7.X509Name = PdfPKCS7.GetSubjectFields(chain(0))

                                Dim nombre As String = subfields.GetField("CN")

                                realizarRectanguloFirmaVisible(appearance, nombre, rutaPDFHASH)

                            End If


                        End If
                        'IT30777
                        If Not usarServicioSelladoTiempo Then

                            Dim dic As PdfSignature = New PdfSignature(PdfName.AdobePpkms, PdfName.AdbePkcs7Sha1)

                            dic.Date = New PdfDate(appearance.SignDate)

                            'IT33554
                            Dim subfields As PdfPKCS7.X509Name = PdfPKCS7.GetSubjectFields(chain(0))

                            Dim nombre As String = subfields.GetField("CN")

                            dic.Name = nombre

                            If appearance.Reason <> Nothing Then

                                dic.Reason = appearance.Reason

                            End If

                            If appearance.Location <> Nothing Then

                                dic.Location = appearance.Location

                            End If


                            appearance.CryptoDictionary = dic

                            Dim contentEstimated As Integer = 4000

                            Dim exc As New System.util.NullValueDictionary(Of PdfName, Integer)()

                            ' This reserves 8002 characters: two hex digits for each of 4000 bytes
                            ' plus the delimiters.
                            exc(PdfName.CONTENTS) = contentEstimated * 2 + 2

                            appearance.PreClose(exc)

                            'Code to sign document - START

                            Dim messageDigest As HashAlgorithm = New SHA1CryptoServiceProvider()

                            ' The digest covers every byte except the reserved /Contents gap, read
                            ' in 8192-byte blocks.
                            Dim s1 As Stream = appearance.RangeStream

                            ' Read signed bytes and calculate the digest message.

                            Dim read As Integer = 0

                            Dim Buff(8191) As Byte

                            read = s1.Read(Buff, 0, 8192)

                            Do While (read > 0)

                                messageDigest.TransformBlock(Buff, 0, read, Buff, 0)

                                read = s1.Read(Buff, 0, 8192)

                            Loop

                            messageDigest.TransformFinalBlock(Buff, 0, 0)

                            ' SignMsg receives the SHA-1 digest and the store certificate; its
                            ' output becomes /Contents.
                            Dim pk() As Byte = SignMsg(messageDigest.Hash, cert, False)

                            'Code to sign document - END

                            Dim outc As Byte() = New Byte((contentEstimated - 1)) {}

                            ' Place the signature in the /Contents key.

                            Dim dic2 As New PdfDictionary

                            ' Output longer than 4000 bytes makes Array.Copy throw (code 5);
                            ' shorter output is zero-padded.
                            Array.Copy(pk, 0, outc, 0, pk.Length)

                            dic2.Put(PdfName.CONTENTS, New PdfString(outc).SetHexWriting(True))

                            appearance.Close(dic2)

                        Else

                            'Si queremos sello de tiempo, lo aplicamos sobre el hash 
                            TSASign.SignHashed(cert, chain, appearance, WebSelladoTiempo, UsuarioSelladoTiempo, PasswordSelladoTiempo)

                        End If

                        ' The store path returns from inside the Try. fsPdf is closed first so the
                        ' signed bytes are flushed before ReadAllBytes opens the file again. When
                        ' the Finally then reads Length on the closed stream, the exception is
                        ' swallowed and the file is kept.
                        fsPdf.Close()
                        Dim arrPdf As Byte() = System.IO.File.ReadAllBytes(rutaPDF)

                        Return arrPdf

                    End If


                Catch wex As WebException
                    codError = 11 'Excepcion al tratart de conectar con el servidor de sellado de tiempo

                Catch ex As Exception

                    ' Other signing failures give 5, which also prevents the PKCS#12 read after
                    ' the Finally.
                    codError = 5

                Finally
                    ' For the PKCS#12 path without time stamping this Close writes the signature.
                    ' The store path has already closed fsPdf and leaves the stamper alone.
                    If esP12 AndAlso Not usarServicioSelladoTiempo Then

                        stamper.Close()

                    End If


                    Try

                        Dim tamanoPdf As Long = fsPdf.Length

                        fsPdf.Close()

                        If tamanoPdf = 0 Then

                            System.IO.File.Delete(rutaPDF)

                        End If

                    Catch ex As Exception

                    End Try

                End Try

                'Con el P12 el PDF queda firmado al cerrar el stamper en el Finally
                If esP12 AndAlso codError <> 5 AndAlso codError <> 11 Then

                    ' Only codes 5 and 11 are excluded. Any other code, including one returned by
                    ' ResolverRuta, still returns the file's bytes on the PKCS#12 path.
                    Return System.IO.File.ReadAllBytes(rutaPDF)

                End If

            End If

        Catch ex As Exception

            m_UltimaExcepcion = ex.Message
            codError = 500

        End Try

        ' Every path that did not return the file's bytes ends here. The message is set for all
        ' codes except 500, and Nothing is returned.
        If codError <> 500 Then

            m_UltimaExcepcion = Excepciones(codError)

        End If

        Dim datFin As DateTime = DateTime.Now

        Dim datDifer As TimeSpan = datFin.Subtract(datInicio)

        Return Nothing

    End Function


End Class
