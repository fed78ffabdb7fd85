Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports Org.BouncyCastle.Crypto
Imports Org.BouncyCastle.Pkcs
Imports Org.BouncyCastle.X509
Imports Org.BouncyCastle.Security
Imports System.IO
Imports System.Security.Cryptography
Imports iTextSharp.text.pdf
Imports FreeImageAPI

Partial Public Class PdfNet

#Region "TiffToPdf"

    ''' <summary>
    ''' Teniendo en cuenta todas las facilidades para los clientes mientras escanea (TWAIN, ISIS...) nos vamos
    ''' a encontrar con una gran cantidad de formatos de entrada asociados a imágenes raster (TIFF, JB, BMP, JPG, PNG...) y
    ''' en muchos casos de alta resolución (300, 400, 600 dpi...)
    ''' Los formatos que soporta son tiff/tif/tifs, jpg, jpeg, png, gif y wmf
    ''' </summary>
    ''' <param name="rutaTiff">Ruta donde está el fichero rasterizado que hay que convertir a PDF</param>
    ''' <param name="rutaPDF">De momento tiene que ser una ruta absoluta (se podría dejar vacío para dejarlo en el mismo lugar donde esté el TIFF con otra extensión lo cual implica hacer visible esta función para aplicaciones  con ASP.NET)</param>
    ''' <param name="agnadirMetadatos"></param>
    ''' <returns>un array de bytes con el PDF generado</returns>
    ''' <remarks>Se asume que el buffer de entrada está correcto. Es decir, en esta función no se va a gestionar el del error de que el fichero de entrada sea "imposible" de tratar por la causa que sea</remarks>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function ConvertirImagenAPDF(rutaTiff As Stream, Optional ByRef rutaPDF As String = "", Optional ExtTiff As String = "", Optional agnadirMetadatos As Boolean = False) As Byte()

        Dim devolver As Byte()

        ' Until validado is set, every entry point refuses to run.
        If Not validado Then
            m_UltimaExcepcion = Excepciones(10)
            Return Nothing
        End If

        ' rutaPDF is passed on ByRef, so the caller sees whatever ResolverRuta leaves in it. This
        ' overload writes no file and ignores the result.
        ResolverRuta(rutaPDF)

        Try

            Dim k As New FreeImageAPI.FIBITMAP
            Dim m As New FreeImageAPI.FIMULTIBITMAP
            ' Reading restarts from the beginning, so earlier reads by the caller do not shift the
            ' format detection.
            rutaTiff.Position = 0

            ' Any extension containing "tif" goes through the multi-page loader. Other formats
            ' load as a single image, and m stays a null handle.
            If ExtTiff.ToLower.Contains("tif") Then
                m = FreeImageAPI.FreeImage.LoadMultiBitmapFromStream(rutaTiff, FreeImageAPI.FreeImage.GetFileTypeFromStream(rutaTiff))

                Dim paginas As Object = FreeImageAPI.FreeImage.GetPageCount(m)

                ' Page 0 is locked before the document exists so that its size can set the first
                ' page. The loop reuses it for i = 0.
                If Not m.IsNull AndAlso paginas > 0 Then k = FreeImageAPI.FreeImage.LockPage(m, 0)
            Else
                k = FreeImageAPI.FreeImage.LoadFromStream(rutaTiff, FreeImageAPI.FreeImage.GetFileTypeFromStream(rutaTiff))
            End If

            If Not k.IsNull Then

                Dim msOutputPDF As New MemoryStream

                ' Images below 200 dpi are treated as 200 dpi, which gives a smaller page than the
                ' stored resolution would. A 1700-pixel-wide image saved at 100 dpi becomes 612
                ' points wide instead of 1224.
                If FreeImageAPI.FreeImage.GetResolutionX(k) < 200 Then
                    FreeImageAPI.FreeImage.SetResolutionX(k, 200)
                    FreeImageAPI.FreeImage.SetResolutionY(k, 200)
                End If

                Dim doc As iTextSharp.text.Document
                Dim writer As PdfWriter

                Try
                    ' Page size in points is 72 * pixels / dpi. A 2480 x 3508 image at 300 dpi
                    ' gives 595.2 x 841.9 points.
                    Dim pageSize As New iTextSharp.text.Rectangle(CSng(72 * FreeImageAPI.FreeImage.GetWidth(k) / FreeImageAPI.FreeImage.GetResolutionX(k)), CSng(72 * FreeImageAPI.FreeImage.GetHeight(k) / FreeImageAPI.FreeImage.GetResolutionY(k)))
                    doc = New iTextSharp.text.Document(pageSize)
                    writer = PdfWriter.GetInstance(doc, msOutputPDF)

                    writer.SetPdfVersion(PdfWriter.PdfVersion16)

                    If Not String.IsNullOrEmpty(m_PalabrasClave) Then
                        doc.AddKeywords(m_PalabrasClave)

                    End If

                    If oMetaDatos.bYaInicializado Then
                        If agnadirMetadatos Then
                            Dim iDict As IDictionary = oMetaDatos.ObtenerInfo()

                            If iDict IsNot Nothing Then
                                Dim enumerator As System.Collections.IDictionaryEnumerator = iDict.GetEnumerator()
                                While enumerator.MoveNext()
                                    Dim entry As DictionaryEntry = CType(enumerator.Current, DictionaryEntry)
                                    ' Every metadata key becomes an entry name in the document
                                    ' information dictionary. Keys and values are written through
                                    ' ToString.
                                    writer.Info.Put(New PdfName(entry.Key.ToString()), New PdfString(entry.Value.ToString()))
                                End While
                            End If
                        End If
                    End If

                    doc.Open()
                    Dim numPages As Integer = 1
                    If Not m.IsNull Then
                        numPages = FreeImageAPI.FreeImage.GetPageCount(m)
                    End If
                    Dim cb As PdfContentByte = writer.DirectContent
                    For i As Integer = 0 To numPages - 1
                        If (i > 0) Then
                            ' Pages after the first are locked here. A page that fails to lock
                            ' leaves k null and is skipped without adding a page.
                            k = FreeImageAPI.FreeImage.LockPage(m, i)
                            If Not k.IsNull Then
                                doc.SetPageSize(New iTextSharp.text.Rectangle(CSng(72 * FreeImageAPI.FreeImage.GetWidth(k) / FreeImageAPI.FreeImage.GetResolutionX(k)), CSng(72 * FreeImageAPI.FreeImage.GetHeight(k) / FreeImageAPI.FreeImage.GetResolutionY(k))))
                                doc.NewPage()
                            End If
                        End If

                        If Not k.IsNull Then
                            'TIFF es (uno de los pocos) que permite multipágina

                            Dim dpiX As Integer = FreeImageAPI.FreeImage.GetResolutionX(k)


                            Dim ms As FreeImageAPI.FIMEMORY = FreeImageAPI.FreeImage.OpenMemory()
                            FreeImageAPI.FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_PNG, k, ms, 0)
                            Dim ptr As IntPtr = IntPtr.Zero
                            Dim size As Integer = 0
                            Dim imgbyte As Byte()
                            FreeImageAPI.FreeImage.AcquireMemory(ms, ptr, size)
                            ' ReDim takes the upper bound, so the array has size + 1 bytes and
                            ' only the first size bytes are filled.
                            ReDim imgbyte(size)

                            ' The copy must happen before CloseMemory, because ptr points into
                            ' memory owned by ms.
                            System.Runtime.InteropServices.Marshal.Copy(ptr, imgbyte, 0, size)

                            FreeImageAPI.FreeImage.CloseMemory(ms)
                            'End PNG Memory allocation

                            Dim img As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(imgbyte)

                            ' Scaling each axis by 72 / its dpi makes the image match the page. At 300 dpi
                            ' this is 24 percent, so 2480 pixels fill 595.2 points.
                            img.ScalePercent(72.0F / dpiX * 100, 72.0F / FreeImageAPI.FreeImage.GetResolutionY(k) * 100)
                            img.SetAbsolutePosition(0, 0)
                            cb.AddImage(img, True)

                            ' A single image is freed with Unload. A page of a multi-page bitmap
                            ' is unlocked instead, with False so nothing is written back to the
                            ' source.
                            If m.IsNull Then
                                FreeImageAPI.FreeImage.Unload(k)
                            Else
                                FreeImageAPI.FreeImage.UnlockPage(m, k, False)
                            End If

                            Array.Clear(imgbyte, 0, imgbyte.Length)
                            imgbyte = Nothing

                        End If
                    Next i
                    ' Closed only after every locked page has been unlocked.
                    If Not m.IsNull Then
                        FreeImageAPI.FreeImage.CloseMultiBitmap(m)
                    End If

                Catch ex As Exception
                    m_UltimaExcepcion = ex.Message
                    Return Nothing

                Finally
                    ' Closing the document writes the end of the PDF into msOutputPDF, which has
                    ' to happen before ToArray below. It also runs on the early Return.
                    doc.Close()
                    writer.Close()
                End Try

                devolver = msOutputPDF.ToArray()

            End If

        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Return Nothing

        End Try

        Return devolver
    End Function

    ''' <summary>
    ''' Teniendo en cuenta todas las facilidades para los clientes mientras escanea (TWAIN, ISIS...) nos vamos
    ''' a encontrar con una gran cantidad de formatos de entrada asociados a imágenes raster (TIFF, JB, BMP, JPG, PNG...) y
    ''' en muchos casos de alta resolución (300, 400, 600 dpi...)
    ''' Los formatos que soporta son tiff/tif/tifs, jpg, jpeg, png, gif y wmf
    ''' </summary>
    ''' <param name="fTiff">Imagen rasterizada que hay que convertir a PDF</param>
    ''' <param name="rutaPDF">De momento tiene que ser una ruta absoluta (se podría dejar vacío para dejarlo en el mismo lugar donde esté el TIFF con otra extensión lo cual implica hacer visible esta función para aplicaciones  con ASP.NET)</param>
    ''' <param name="agnadirMetadatos"></param>
    ''' <returns>un array de bytes con el PDF generado</returns>
    ''' <remarks>Se asume que el buffer de entrada está correcto. Es decir, en esta función no se va a gestionar el del error de que el fichero de entrada sea "imposible" de tratar por la causa que sea</remarks>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function ConvertirImagenAPDF(fTiff As FreeImageAPI.FIBITMAP, Optional ByRef rutaPDF As String = "", Optional ExtTiff As String = "", Optional agnadirMetadatos As Boolean = False) As Byte()

        If Not validado Then
            m_UltimaExcepcion = Excepciones(10)
            Return Nothing
        End If

        ResolverRuta(rutaPDF)

        Try

            ' m is never opened here, so it stays a null handle. numPages is therefore 1 and the
            ' only page is fTiff.
            Dim m As New FreeImageAPI.FIMULTIBITMAP
            ' fTiff belongs to the caller. With m null, it is neither unloaded nor unlocked here.
            Dim k As FreeImageAPI.FIBITMAP = fTiff

            If Not k.IsNull Then

                Dim msOutputPDF As New MemoryStream
                Dim doc As iTextSharp.text.Document

                Try
                    Dim pageSize As New iTextSharp.text.Rectangle(CSng(72 * FreeImageAPI.FreeImage.GetWidth(k) / FreeImageAPI.FreeImage.GetResolutionX(k)), CSng(72 * FreeImageAPI.FreeImage.GetHeight(k) / FreeImageAPI.FreeImage.GetResolutionY(k)))
                    doc = New iTextSharp.text.Document(pageSize)
                    Dim writer As PdfWriter = PdfWriter.GetInstance(doc, msOutputPDF)

                    writer.SetPdfVersion(PdfWriter.PdfVersion16)

                    If Not String.IsNullOrEmpty(m_PalabrasClave) Then
                        doc.AddKeywords(m_PalabrasClave)

                    End If

                    If oMetaDatos.bYaInicializado Then
                        If agnadirMetadatos Then
                            Dim iDict As IDictionary = oMetaDatos.ObtenerInfo()

                            If iDict IsNot Nothing Then
                                Dim enumerator As System.Collections.IDictionaryEnumerator = iDict.GetEnumerator()
                                While enumerator.MoveNext()
                                    Dim entry As DictionaryEntry = CType(enumerator.Current, DictionaryEntry)

                                    writer.Info.Put(New PdfName(entry.Key.ToString()), New PdfString(entry.Value.ToString()))
                                End While
                            End If
                        End If
                    End If

                    doc.Open()
                    Dim numPages As Integer = 1
                    If Not m.IsNull Then
                        numPages = FreeImageAPI.FreeImage.GetPageCount(m)
                    End If
                    Dim cb As PdfContentByte = writer.DirectContent
                    For i As Integer = 0 To numPages - 1
                        If (i > 0) Then
                            k = FreeImageAPI.FreeImage.LockPage(m, i)
                            If Not k.IsNull Then
                                doc.SetPageSize(New iTextSharp.text.Rectangle(CSng(72 * FreeImageAPI.FreeImage.GetWidth(k) / FreeImageAPI.FreeImage.GetResolutionX(k)), CSng(72 * FreeImageAPI.FreeImage.GetHeight(k) / FreeImageAPI.FreeImage.GetResolutionY(k))))
                                doc.NewPage()
                            End If
                        End If

                        If Not k.IsNull Then
                            Dim dpiX As Integer = FreeImageAPI.FreeImage.GetResolutionX(k)

                            'Creo que en cada iteracion tengo que allocar
                            Dim ms As FreeImageAPI.FIMEMORY = FreeImageAPI.FreeImage.OpenMemory()
                            FreeImageAPI.FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_PNG, k, ms, 0)
                            Dim ptr As IntPtr = IntPtr.Zero
                            Dim size As Integer = 0
                            Dim imgbyte As Byte()
                            FreeImageAPI.FreeImage.AcquireMemory(ms, ptr, size)
                            ReDim imgbyte(size)

                            System.Runtime.InteropServices.Marshal.Copy(ptr, imgbyte, 0, size)

                            FreeImageAPI.FreeImage.CloseMemory(ms)

                            Dim img As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(imgbyte)

                            img.ScalePercent(72.0F / dpiX * 100, 72.0F / FreeImageAPI.FreeImage.GetResolutionY(k) * 100)
                            img.SetAbsolutePosition(0, 0)
                            cb.AddImage(img, True)

                            If Not m.IsNull Then
                                FreeImageAPI.FreeImage.UnlockPage(m, k, False)
                                FreeImageAPI.FreeImage.Unload(k)
                            End If


                        End If



                    Next i
                    If Not m.IsNull Then
                        FreeImageAPI.FreeImage.CloseMultiBitmap(m)
                    End If

                Catch ex As Exception
                    m_UltimaExcepcion = ex.Message
                    Return Nothing

                Finally
                    doc.Close()
                End Try

                ' MemoryStream.ToArray still works after the stream has been closed.
                Return msOutputPDF.ToArray()

            End If

        Catch ex As Exception

        End Try

        ' Failures outside the inner block return Nothing without changing m_UltimaExcepcion.
        Return Nothing
    End Function

    ''' <summary>
    ''' Teniendo en cuenta todas las facilidades para los clientes mientras escanea (TWAIN, ISIS...) nos vamos
    ''' a encontrar con una gran cantidad de formatos de entrada asociados a imágenes raster (TIFF, JB, BMP, JPG, PNG...) y
    ''' en muchos casos de alta resolución (300, 400, 600 dpi...)
    ''' Los formatos que soporta son tiff/tif/tifs, jpg, jpeg, png, gif y wmf
    ''' </summary>
    ''' <param name="rutaTiff">Ruta donde está el fichero rasterizado que hay que convertir a PDF</param>
    ''' <param name="rutaPDF">De momento tiene que ser una ruta absoluta (se podría dejar vacío para dejarlo en el mismo lugar donde esté el TIFF con otra extensión lo cual implica hacer visible esta función para aplicaciones  con ASP.NET)</param>
    ''' <returns>el código de resultado de la operación</returns>
    ''' <remarks>Se asume que el buffer de entrada está correcto. Es decir, en esta función no se va a gestionar el del error de que el fichero de entrada sea "imposible" de tratar por la causa que sea</remarks>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function ConvertirYFirmarTiff(rutaTiff As String, ByRef rutaPDF As String, rutCertificado As String, password As String, FirmaVisible As Boolean, bypass As Boolean) As Integer

        ' Result codes: 10 not validated, 3 missing file or no readable image, 500 unexpected
        ' error, 11 network failure, 5 other signing failure. Otherwise the result is the value
        ' from ResolverRuta.
        If Not validado Then
            m_UltimaExcepcion = Excepciones(10)
            Return 10
        End If

        If Not File.Exists(rutaTiff) Then
            m_UltimaExcepcion = Excepciones(3)
            Return 3

        End If
        Dim codError As Integer = 0

        codError = ResolverRuta(rutaPDF)

        Try

            Dim m As New FreeImageAPI.FIMULTIBITMAP
            Dim k As New FreeImageAPI.FIBITMAP
            If System.IO.Path.GetExtension(rutaTiff).ToLower.Contains("tif") Then
                m = FreeImageAPI.FreeImage.OpenMultiBitmap(FreeImageAPI.FreeImage.GetFIFFromFilename(rutaTiff), rutaTiff, False, True, True, FREE_IMAGE_LOAD_FLAGS.DEFAULT)

                Dim paginas As Object = FreeImageAPI.FreeImage.GetPageCount(m)

                If Not m.IsNull AndAlso paginas > 0 Then k = FreeImageAPI.FreeImage.LockPage(m, 0)
            Else
                k = FreeImageAPI.FreeImage.LoadEx(rutaTiff)
            End If

            If Not k.IsNull Then

                Dim msOutputPDF As New MemoryStream
                Dim strCSV As String
                Dim istr As System.IO.FileStream
                Dim st As PdfStamper
                Dim bExisteCertificado As Boolean
                Dim doc As iTextSharp.text.Document

#Region "OCR"

                Try
                    Dim pageSize As New iTextSharp.text.Rectangle(CSng(72 * FreeImageAPI.FreeImage.GetWidth(k) / FreeImageAPI.FreeImage.GetResolutionX(k)), CSng(72 * FreeImageAPI.FreeImage.GetHeight(k) / FreeImageAPI.FreeImage.GetResolutionY(k)))
                    doc = New iTextSharp.text.Document(pageSize)
                    Dim writer As PdfWriter = PdfWriter.GetInstance(doc, msOutputPDF)

                    If Not String.IsNullOrEmpty(m_PalabrasClave) Then
                        doc.AddKeywords(m_PalabrasClave)

                    End If


                    doc.Open()
                    Dim numPages As Integer = 1
                    If Not m.IsNull Then
                        numPages = FreeImageAPI.FreeImage.GetPageCount(m)
                    End If
                    Dim cb As PdfContentByte = writer.DirectContent
                    For i As Integer = 0 To numPages - 1
                        If (i > 0) Then
                            k = FreeImageAPI.FreeImage.LockPage(m, i)
                            If Not k.IsNull Then
                                doc.SetPageSize(New iTextSharp.text.Rectangle(CSng(72 * FreeImageAPI.FreeImage.GetWidth(k) / FreeImageAPI.FreeImage.GetResolutionX(k)), CSng(72 * FreeImageAPI.FreeImage.GetHeight(k) / FreeImageAPI.FreeImage.GetResolutionY(k))))
                                doc.NewPage()
                            End If
                        End If

                        If Not k.IsNull Then
                            'TIFF es (uno de los pocos) que permite multipágina

                            Dim dpiX As Integer = FreeImageAPI.FreeImage.GetResolutionX(k)


                            Dim ms As FreeImageAPI.FIMEMORY = FreeImageAPI.FreeImage.OpenMemory()
                            FreeImageAPI.FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_PNG, k, ms, 0)
                            Dim ptr As IntPtr = IntPtr.Zero
                            Dim size As Integer = 0
                            Dim imgbyte As Byte()
                            FreeImageAPI.FreeImage.AcquireMemory(ms, ptr, size)
                            ReDim imgbyte(size)

                            System.Runtime.InteropServices.Marshal.Copy(ptr, imgbyte, 0, size)

                            FreeImageAPI.FreeImage.CloseMemory(ms)
                            'End PNG Memory allocation

                            Dim img As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(imgbyte)

                            img.ScalePercent(72.0F / dpiX * 100, 72.0F / FreeImageAPI.FreeImage.GetResolutionY(k) * 100)
                            img.SetAbsolutePosition(0, 0)
                            cb.AddImage(img, True)

                            If m.IsNull Then
                                FreeImageAPI.FreeImage.Unload(k)
                            Else
                                FreeImageAPI.FreeImage.UnlockPage(m, k, False)
                            End If

                        End If
                    Next i
                    If Not m.IsNull Then
                        FreeImageAPI.FreeImage.CloseMultiBitmap(m)
                    End If

                Catch ex As Exception
                    m_UltimaExcepcion = ex.Message
                    ' Returning here skips the end of the function, so m_UltimaExcepcion keeps the
                    ' exception text.
                    Return 500
                Finally
                    doc.Close()
                End Try
#End Region

                ' The CSV value is only computed when it is stored as metadata or when the custom
                ' visible text contains the $CSV$ placeholder. It is derived from the unsigned PDF
                ' bytes, before metadata and signature are added.
                strCSV = String.Empty
                If (ponerMetadatoCSV OrElse (MostrarTextoPersonalizadoFirmaVisible AndAlso TextoPersonalizadoFirmaVisible.Contains("$CSV$"))) Then
                    strCSV = obtenerHashDocumentoByteArrayYCertificado(rutCertificado, password, msOutputPDF.ToArray)
                End If

                ' This must run before the stamper copies oMetaDatos below, otherwise the CSV
                ' entry would be missing from the signed file.
                If (ponerMetadatoCSV AndAlso Not String.IsNullOrEmpty(strCSV)) Then
                    oMetaDatos.AnnadirMetaDato(C_TituloMetadatoCSV, strCSV)
                End If

                Dim rCertGenerado As New PdfReader(msOutputPDF.ToArray())


                ' FileMode.Create overwrites any existing file at rutaPDF.
                istr = New System.IO.FileStream(rutaPDF, System.IO.FileMode.Create, System.IO.FileAccess.Write)

                ' Append mode keeps the generated PDF bytes unchanged and adds the signature as an
                ' incremental revision. Passing Nothing for the version and the temp file keeps
                ' the source version and works in memory.
                st = PdfStamper.CreateSignature(rCertGenerado, istr, Nothing, Nothing, True)

                If oMetaDatos.bYaInicializado Then
                    ' XMP metadata is set as well as the Info entries, both taken from oMetaDatos
                    ' after the CSV value was added.
                    st.MoreInfo = oMetaDatos.ObtenerInfo()

                    'agrega los metadatos xml al pdf
                    st.XmpMetadata = oMetaDatos.ObtenerStream()

                End If

                ' rutCertificado has two meanings. An existing file is read as a PKCS#12 file
                ' opened with password. Anything else is looked up as a certificate serial number
                ' in the Windows store.
                bExisteCertificado = File.Exists(rutCertificado)

                Dim store As Pkcs12Store
                If bExisteCertificado Then
                    'Cargar Certificado de Fichero
                    store = CrearPkcs12Store(New FileStream(rutCertificado, FileMode.Open, FileAccess.Read), password.ToCharArray())
                End If

                Try
                    Dim sap As PdfSignatureAppearance = st.SignatureAppearance

                    If bExisteCertificado Then

                        Dim alias1 As String

                        'Recorrer certificados para sacar usuario y clave privada.
                        Dim aliases As IEnumerator = store.Aliases.GetEnumerator()
                        ' Stops at the first alias that holds a private key. If none does, alias1
                        ' is left at the last alias seen.
                        While aliases.MoveNext()
                            alias1 = DirectCast(aliases.Current, String)
                            If store.IsKeyEntry(alias1) Then
                                Exit While
                            End If
                        End While

                        Dim pk As AsymmetricKeyParameter = store.GetKey(alias1).Key

                        Dim pkAAKP As X509CertificateEntry() = store.GetCertificateChain(alias1)
                        ' Last index of the chain. With three certificates, length is 2: chain(0)
                        ' is the signer whose CN is shown, and chain(2) is the last one.
                        Dim length As Integer = pkAAKP.Length - 1

                        Dim chain(length) As Org.BouncyCastle.X509.X509Certificate

                        For node As Integer = 0 To pkAAKP.Length - 1
                            chain(node) = pkAAKP(node).Certificate
                        Next


                        sap.SetCrypto(pk, chain, Nothing, PdfSignatureAppearance.WincerSigned)

                        sap.Reason = m_RazondeFirma
                        sap.Location = m_Localizacion

                        If FirmaVisible AndAlso FirmaVisible Then
                            Dim fieldName As String = PdfPKCS7.GetSubjectFields(chain(0)).GetField("CN")
                            realizarRectanguloFirmaVisible(sap, fieldName, strCSV)
                        End If

                        If usarServicioSelladoTiempo Then
                            Dim storeTemp As Org.BouncyCastle.Pkcs.Pkcs12Store = CrearPkcs12Store()
                            ' Repackages the Bouncy Castle key with the signer's certificate as PKCS#12
                            ' bytes, protected with the same password, so it can be loaded as the
                            ' X509Certificate2 that TSASign.SignHashed takes.
                            Dim m_alias As String = chain(0).SubjectDN.ToString()
                            Dim entrada As New Org.BouncyCastle.Pkcs.X509CertificateEntry(chain(0))
                            storeTemp.SetCertificateEntry(m_alias, entrada)
                            storeTemp.SetKeyEntry(m_alias, New Org.BouncyCastle.Pkcs.AsymmetricKeyEntry(pk), New Org.BouncyCastle.Pkcs.X509CertificateEntry() {entrada})

                            Dim random As New SecureRandom()
                            Dim msPfx As New MemoryStream()

                            storeTemp.Save(msPfx, password.ToCharArray(), random)

                            'Convertir el almacén temporal en un X509Certificate2
                            TSASign.SignHashed(New System.Security.Cryptography.X509Certificates.X509Certificate2(msPfx.ToArray(), password, System.Security.Cryptography.X509Certificates.X509KeyStorageFlags.PersistKeySet Or System.Security.Cryptography.X509Certificates.X509KeyStorageFlags.Exportable), chain, sap, WebSelladoTiempo, UsuarioSelladoTiempo, PasswordSelladoTiempo)

                        End If
                    Else

                        Dim cCertificadoClient As System.Security.Cryptography.X509Certificates.X509Certificate2
                        Dim almacen As X509Store
                        Dim parserBouncy As Org.BouncyCastle.X509.X509CertificateParser

                        Try
                            ' With no arguments X509Store opens the current user's personal store.
                            ' Passing False to Find also matches expired or unverified
                            ' certificates.
                            almacen = New X509Store()
                            almacen.Open(OpenFlags.ReadOnly)

                            'Cargar el certificado por SerialNumber
                            Dim certificates As X509Certificate2Collection = almacen.Certificates.Find(X509FindType.FindBySerialNumber, rutCertificado, False)
                            ' When no certificate matches, cCertificadoClient stays Nothing and
                            ' reading RawData below throws, which ends as code 5.
                            If certificates.Count > 0 Then cCertificadoClient = certificates.Item(0)

                        Catch ex As Exception
                            m_UltimaExcepcion = ex.Message
                            codError = 500
                            ' This Return runs both Finally blocks and skips the last lines of the
                            ' function, so m_UltimaExcepcion keeps the exception text.
                            Return codError
                        Finally
                            almacen.Close()
                        End Try

                        parserBouncy = New X509CertificateParser

                        'Add entry to certchain
                        Dim certChain As Org.BouncyCastle.X509.X509Certificate() = New Org.BouncyCastle.X509.X509Certificate() {parserBouncy.ReadCertificate(cCertificadoClient.RawData)}

                        ' Only the public certificate is handed to iTextSharp. The signature is
                        ' made afterwards from a hash of the prepared file.
                        sap.SetCrypto(Nothing, certChain, Nothing, PdfSignatureAppearance.WincerSigned)

                        sap.Reason = m_RazondeFirma
                        sap.Location = m_Localizacion

                        If FirmaVisible AndAlso FirmaVisible Then
                            Dim fieldName As String = PdfPKCS7.GetSubjectFields(certChain(0)).GetField("CN")
                            realizarRectanguloFirmaVisible(sap, fieldName, strCSV)
                        End If

                        If Not usarServicioSelladoTiempo Then
                            Dim dic As PdfSignature = New PdfSignature(PdfName.AdobePpkms, PdfName.AdbePkcs7Sha1)

                            dic.Date = New PdfDate(sap.SignDate)

                            dic.Name = PdfPKCS7.GetSubjectFields(certChain(0)).GetField("CN")
                            If sap.Reason <> Nothing Then
                                dic.Reason = sap.Reason
                            End If
                            If sap.Location <> Nothing Then
                                dic.Location = sap.Location
                            End If

                            sap.CryptoDictionary = dic

                            ' Reserves 4000 bytes for the signature. In the file these are written
                            ' as hex text, two characters per byte plus the two angle brackets, so
                            ' 4000 * 2 + 2 = 8002 characters. A signature from SignMsg longer than
                            ' 4000 bytes makes Array.Copy below throw, which ends as code 5.
                            Dim estimatedSize As Integer = 4000
                            Dim exc As New System.util.NullValueDictionary(Of PdfName, Integer)()
                            exc(PdfName.CONTENTS) = estimatedSize * 2 + 2
                            ' PreClose writes the document with that placeholder and fixes the
                            ' byte ranges. RangeStream then yields every byte except the
                            ' placeholder, and those bytes are what gets hashed.
                            sap.PreClose(exc)
                            Dim sha256 As HashAlgorithm = New SHA1CryptoServiceProvider
                            Dim raf As Stream = sap.RangeStream
                            Dim n As Integer = 0
                            Dim buff As Byte() = New Byte(8191) {}
                            ' The range is hashed in 8192-byte chunks. The empty final block
                            ' completes the digest so sha256.Hash can be read.
                            n = raf.Read(buff, 0, 8192)
                            While n > 0
                                sha256.TransformBlock(buff, 0, n, buff, 0)
                                n = raf.Read(buff, 0, 8192)
                            End While
                            sha256.TransformFinalBlock(buff, 0, 0)

                            Dim ocsp As Byte() = SignMsg(sha256.Hash, cCertificadoClient, False)

                            Dim outp As Byte() = New Byte(estimatedSize - 1) {}

                            Dim dic2 As PdfDictionary = New PdfDictionary
                            Array.Copy(ocsp, 0, outp, 0, ocsp.Length)
                            ' Hex writing matches the size of the placeholder. Unused bytes of
                            ' outp stay zero as padding.
                            dic2.Put(PdfName.CONTENTS, New PdfString(outp).SetHexWriting(True))

                            sap.Close(dic2)
                        Else
                            TSASign.SignHashed(cCertificadoClient, certChain, sap, WebSelladoTiempo, UsuarioSelladoTiempo, PasswordSelladoTiempo)
                        End If
                    End If

                Catch wex As WebException
                    ' Network failures, such as contacting the timestamp service, map to 11.
                    codError = 11
                Catch ex As Exception
                    codError = 5
                Finally
                    ' Only the file-certificate path without timestamp closes the stamper here. In
                    ' that path iTextSharp signs during st.Close with the key given to SetCrypto.
                    If bExisteCertificado AndAlso Not usarServicioSelladoTiempo Then
                        st.Close()
                    End If

                    Try
                        ' The length is read before closing. If nothing was written, the empty
                        ' file is removed so no zero-byte PDF is left at rutaPDF. Errors in this
                        ' cleanup are swallowed so they do not replace codError.
                        Dim nTamanoFichero As Long = istr.Length
                        istr.Close()
                        If nTamanoFichero = 0 Then File.Delete(rutaPDF)

                    Catch ex As Exception
                    End Try
                End Try
            Else
                ' A file that exists but yields no image gives the same code as a missing file.
                codError = 3
            End If

        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            codError = 500
        End Try

        ' Except for 500, the message is taken from Excepciones at the returned code, including on
        ' success.
        If codError <> 500 Then m_UltimaExcepcion = Excepciones(codError)
        Return codError

    End Function


#End Region


End Class
