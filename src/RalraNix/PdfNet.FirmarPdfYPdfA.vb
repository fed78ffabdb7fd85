' Signs PDF files and rebuilds them as PDF/A-1B with iTextSharp and BouncyCastle, writing each
' result to a temporary file beside the original and then copying it over the original. firmarPDF
' takes its key from a PKCS#12 file when rutaCertificado exists on disk, and otherwise from the
' current user's personal certificate store, looked up by serial number. It can add a CSV hash as
' metadata and a visible signature rectangle, and it signs either locally or through TSASign with
' a timestamp service. convertirPDF_A_PDFA copies the pages into a new PDF/A writer with an sRGB
' output intent and merges Info metadata from the source and from oMetaDatos. IsPDFADocument,
' prepararFirmaVisiblePDFA and prepararTextoFirmaVisible help with PDF/A detection and the visible
' appearance, while validado, m_UltimaExcepcion and oMetaDatos hold state shared across calls.
Imports FreeImageAPI
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.IO

Imports Org.BouncyCastle.X509
Imports Org.BouncyCastle.Pkcs
Imports Org.BouncyCastle.Crypto
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports ObmezaAgent

Partial Public Class PdfNet


#Region "MANIPULACION FICHERO PDF"


    ''' <summary>
    ''' Returns 0 on success, otherwise an error code, and leaves the matching Excepciones message
    ''' in m_UltimaExcepcion. The PDF at rutaPDF is replaced in place only when signing succeeds.
    ''' </summary>
    <ComVisible(True)> Public Function firmarPDF(ByVal rutaPDF As String, ByVal rutaCertificado As String, _
                                                 ByVal Password As String, ByVal FirmaVisible As Boolean) As Integer

        ' Se controla que sea posible añadir el CSV al pdf antes de firmarlo, ya que de añadirlo despues se rompe la firma.
        If Not Me.validado Then
            ' Returns before any file is opened, so nothing is created or changed on disk.
            Me.m_UltimaExcepcion = Excepciones(10)
            Return 10
        End If

        Dim hayExcepcionDeFirma As Boolean = False
        Dim certificado2 As X509Certificate2
        Dim hayError As Boolean = False
        Dim result As Integer = 0
        Dim hashCSV As String = String.Empty

        ' The hash is needed either for the metadata entry or to fill the $CSV$ placeholder of the
        ' custom visible text. It is computed from the certificate and the unsigned PDF.
        If Me.ponerMetadatoCSV OrElse (Me.MostrarTextoPersonalizadoFirmaVisible AndAlso Me.TextoPersonalizadoFirmaVisible.Contains("$CSV$")) Then
            hashCSV = Me.obtenerHashDocumentoYCertificado(rutaCertificado, Password, rutaPDF)
        End If

        ' The entry reaches the output only through the stamper's MoreInfo and XMP below, and only
        ' for documents that are not PDF/A.
        If (Me.ponerMetadatoCSV AndAlso Not String.IsNullOrEmpty(hashCSV)) Then
            oMetaDatos.AnnadirMetaDato(C_TituloMetadatoCSV, hashCSV)
        End If

        ' True means rutaCertificado names a PKCS#12 file opened with Password; false means it
        ' holds a certificate serial number to look up in the store.
        Dim soloCadenaPwd As Boolean = True

        If Not System.IO.File.Exists(rutaCertificado) Then
            soloCadenaPwd = False
            Dim x509store As X509Store
            Try

                x509store = New X509Store
                x509store.Open(OpenFlags.ReadOnly)
                ' The default X509Store is the current user's personal store. With validOnly
                ' False, expired or untrusted certificates also match, and the first match is
                ' used.
                Dim collection As X509Certificate2Collection = x509store.Certificates.Find(X509FindType.FindBySerialNumber, rutaCertificado, False)

                If collection.Count > 0 Then
                    certificado2 = collection(0)
                Else
                    Me.m_UltimaExcepcion = Excepciones(9)
                    Return 9
                End If

            Catch ex As Exception
                ' Se Ha producido un error
                Me.m_UltimaExcepcion = ex.Message
                ' Store failures return 500 at once, keeping the raw exception message instead of
                ' an Excepciones entry.
                Return 500
            Finally
                ' Cerramos el almacén
                x509store.Close()
            End Try
        End If

        result = 0

        ' Estamos leyendo el documento PDF que deseamos firmar
        Dim ficheroPrevio As String = rutaPDF + "firmado"
        ' The signed output goes to rutaPDF plus "firmado", e.g. "a.pdf" becomes "a.pdffirmado".
        ' It is copied over rutaPDF on success and deleted in the Finally block.
        Dim fs As New FileStream(ficheroPrevio, FileMode.Create, FileAccess.Write)
        Dim reader As New PdfReader(rutaPDF)

        ' With append True the signature is written as an incremental update, so earlier revisions
        ' and any existing signatures stay byte-identical. vbNullChar keeps the source PDF
        ' version.
        Dim stamper As PdfStamper = PdfStamper.CreateSignature(reader, fs, vbNullChar, Nothing, True) 'append=true

        Try

            Dim esPDFA As Boolean = Me.IsPDFADocument(reader)
            ' PDF/A input keeps its own Info and XMP; replacement from oMetaDatos happens only for
            ' other documents, and only once those metadata are initialised.
            If Not esPDFA AndAlso Me.oMetaDatos.bYaInicializado Then
                stamper.MoreInfo = Me.oMetaDatos.ObtenerInfo
                stamper.XmpMetadata = Me.oMetaDatos.ObtenerStream()
            End If

            ' Buscamos el certificado que vamos a usar para firmar
            Dim pk12 As Pkcs12Store
            If soloCadenaPwd Then
                pk12 = CrearPkcs12Store(New FileStream(rutaCertificado, FileMode.Open, FileAccess.Read), Password.ToCharArray)
            End If

            ' La propiedad de firma y los parámetros de certificado y clave se pueden obtener a partir del objeto
            ' PdfStamper
            Dim sap As PdfSignatureAppearance = stamper.SignatureAppearance

            If soloCadenaPwd Then

                ' tenemos que obtener el alias del certificado, para ello se usa un enumerador que nos da el alias del certificado
                ' con clave privada
                Dim Entry As String
                ' Takes the first alias that holds a private key. If none does, Entry is left at
                ' the last alias, and the key lookup below raises an error that ends in result 5.
                Dim aliases As IEnumerator = pk12.Aliases.GetEnumerator
                ' Obtenemos el alias del certificado 
                While (aliases.MoveNext())
                    Entry = DirectCast(aliases.Current, String)
                    If (pk12.IsKeyEntry(Entry)) Then
                        Exit While
                    End If
                End While

                ' Obtenemos la clave
                Dim pk As AsymmetricKeyParameter = pk12.GetKey(Entry).Key

                ' Obtenemos la cadena de confianza
                Dim ne As X509CertificateEntry() = pk12.GetCertificateChain(Entry)
                ' iChain is the upper bound, not the count. With three entries, the array below is
                ' declared (2) and holds indices 0 to 2.
                Dim iChain As Integer = (ne.Length - 1)
                ' En la posición 0 está el certificado de usuario final
                Dim chain As Org.BouncyCastle.X509.X509Certificate() = New Org.BouncyCastle.X509.X509Certificate(iChain) {}

                For k As Integer = 0 To ne.Length - 1
                    chain(k) = ne(k).Certificate
                Next

                ' With the private key given, iText builds the PKCS#7 signature itself when the
                ' stamper is closed in the Finally block.
                sap.SetCrypto(pk, chain, Nothing, PdfSignatureAppearance.WincerSigned)
                sap.Reason = Me.m_RazondeFirma
                sap.Location = Me.m_Localizacion
#Region "Firma con Sellado de Tiempo"

                If FirmaVisible Then
                    ' Si hay algún parámetro de firma visual solicitada creamos el primer rectángulo
                    If FirmaVisible Then
                        Dim nombreFirmante As String
                        ' For PDF/A input, a CSV already stored in the document Info replaces the
                        ' freshly computed hash, so the visible text shows the stored value.
                        If esPDFA Then
                            Me.prepararFirmaVisiblePDFA(reader, sap)
                            Dim csvPrevio As String = New CMetaDatos(reader.Info).ObtenerMetadato(C_TituloMetadatoCSV)
                            If csvPrevio <> "" Then
                                hashCSV = csvPrevio
                            End If
                        End If
                        ' The signer's name is the CN of the end-entity certificate in chain(0).
                        nombreFirmante = PdfPKCS7.GetSubjectFields(chain(0)).GetField("CN")
                        Me.realizarRectanguloFirmaVisible(sap, nombreFirmante, hashCSV)
                    End If
                End If

                ' Timestamp path: the key and the end-entity certificate are repacked into an
                ' in-memory PKCS#12, under the subject DN as alias and protected by the same
                ' password. It is then loaded as an X509Certificate2, so TSASign gets a .NET
                ' certificate with its key plus the service URL and credentials.
                If usarServicioSelladoTiempo Then
                    'Pasamos a byte para guardarlo temporalmente
                    Dim pkTemp As Pkcs12Store = CrearPkcs12Store()

                    Dim nombreSujeto As String = chain(0).SubjectDN.ToString
                    Dim entradaCertificado As New X509CertificateEntry(chain(0))

                    pkTemp.SetCertificateEntry(nombreSujeto, entradaCertificado)
                    pkTemp.SetKeyEntry(nombreSujeto, New AsymmetricKeyEntry(pk), New X509CertificateEntry() {entradaCertificado})

                    Dim rndG As New Org.BouncyCastle.Security.SecureRandom

                    Dim memStream As New System.IO.MemoryStream
                    'Guardamos el PK12 en memStream
                    pkTemp.Save(memStream, Password.ToCharArray, rndG)

                    TSASign.SignHashed(New X509Certificate2(memStream.ToArray, Password, _
                                        X509KeyStorageFlags.Exportable Or X509KeyStorageFlags.PersistKeySet), _
                                        chain, sap, _
                                        Me.WebSelladoTiempo, Me.UsuarioSelladoTiempo, Me.PasswordSelladoTiempo)

                End If

#End Region


            Else

#Region "Firma desde fichero Certificado"

                ' para más información https://www.itextpdf.com/examples/iia.php?id=151

                ' Creamos el diccionario base
                Dim d As New PdfDictionary

                ' Si podemos leer el certificado

                Try
                    If hayExcepcionDeFirma = False Then

                        ' Leemos con Bouncy castle
                        Dim certificateParser As New X509CertificateParser
                        ' The store certificate's DER bytes are parsed into BouncyCastle form,
                        ' giving a one-element chain. SetCrypto then gets no private key because
                        ' the signature bytes come from SignMsg or TSASign instead.
                        Dim chain2 As Org.BouncyCastle.X509.X509Certificate() = New Org.BouncyCastle.X509.X509Certificate() _
                            {certificateParser.ReadCertificate(certificado2.RawData)}

                        ' Creamos el proceso de firma
                        sap.SetCrypto(Nothing, chain2, Nothing, PdfSignatureAppearance.WincerSigned)
                        sap.Reason = Me.m_RazondeFirma
                        sap.Location = Me.m_Localizacion

                        ' Si hay algún parámetro de firma visual solicitado, creamos el primer rectángulo
                        If FirmaVisible Then
                            If FirmaVisible Then
                                Dim nombreFirmante As String
                                If esPDFA Then
                                    Me.prepararFirmaVisiblePDFA(reader, sap)
                                    Dim csvPrevio As String = New CMetaDatos(reader.Info).ObtenerMetadato(C_TituloMetadatoCSV)
                                    If csvPrevio <> "" Then
                                        hashCSV = csvPrevio
                                    End If
                                End If
                                nombreFirmante = PdfPKCS7.GetSubjectFields(chain2(0)).GetField("CN")
                                Me.realizarRectanguloFirmaVisible(sap, nombreFirmante, hashCSV)
                            End If
                        End If

                        ' Manual detached signing: build the signature dictionary, reserve room
                        ' for Contents, hash every byte outside that gap with SHA-1, sign the hash
                        ' with the store certificate and write the result into the gap.
                        If Not usarServicioSelladoTiempo Then

                            ' Asignamos al diccionario
                            Dim dic As PdfSignature = New PdfSignature(PdfName.AdobePpkms, _
                                  PdfName.AdbePkcs7Sha1)

                            dic.Date = New PdfDate(sap.SignDate)
                            dic.Name = PdfPKCS7.GetSubjectFields(chain2(0)).GetField("CN")
                            If (sap.Reason <> Nothing) Then
                                dic.Reason = sap.Reason
                            End If

                            If (sap.Location <> Nothing) Then
                                dic.Location = sap.Location
                            End If

                            sap.CryptoDictionary = dic
                            ' Space reserved for the signature: 4000 bytes, written as hex, take
                            ' two characters each plus the two angle brackets, so 4000 * 2 + 2 =
                            ' 8002 characters.
                            Dim contentEstimated As Integer = 4000

                            Dim TimeStamp As New System.util.NullValueDictionary(Of PdfName, Integer)()
                            TimeStamp(PdfName.CONTENTS) = contentEstimated * 2 + 2

                            ' PreClose writes the whole file except the Contents gap, and
                            ' RangeStream then yields exactly the byte ranges the signature
                            ' covers.
                            sap.PreClose(TimeStamp)

                            ' Cálculo del DIGEST del documento que vamos a firmar
                            Dim hash As System.Security.Cryptography.HashAlgorithm = New System.Security.Cryptography.SHA1CryptoServiceProvider

                            Dim str As System.IO.Stream = sap.RangeStream
                            Dim read As Integer = 0
                            Dim buff As Byte() = New Byte(8191) {}
                            ' Reads in 8192-byte blocks; the zero-length TransformFinalBlock
                            ' afterwards completes the SHA-1 value in hash.Hash.
                            read = str.Read(buff, 0, 8192)
                            While read > 0
                                hash.TransformBlock(buff, 0, read, buff, 0)
                                read = str.Read(buff, 0, 8192)
                            End While

                            hash.TransformFinalBlock(buff, 0, 0)

                            ' A signature longer than 4000 bytes makes the Array.Copy below throw,
                            ' which is reported as result 5.
                            Dim signature As Byte() = SignMsg(hash.Hash, certificado2, False)

                            ' Asignamos la firma calculada
                            Dim outc As Byte() = New Byte((contentEstimated - 1)) {}

                            ' The rest of outc stays zero, so the hex string fills the 8002
                            ' reserved characters exactly, as the gap requires.
                            Array.Copy(signature, 0, outc, 0, signature.Length)
                            d.Put(PdfName.CONTENTS, New PdfString(outc).SetHexWriting(True))
                            sap.Close(d)

                        Else

                            TSASign.SignHashed(certificado2, chain2, sap, Me.WebSelladoTiempo, Me.UsuarioSelladoTiempo, Me.PasswordSelladoTiempo)

                        End If

                    End If

                Catch ex As System.Net.WebException
                    'Es error de web, salimos
                    hayError = True
                    ' hayError marks a network failure, so the end of the method reports code 11
                    ' instead of 5.
                    hayExcepcionDeFirma = True
                Catch ex As Exception
                    Me.m_UltimaExcepcion = ex.Message
                    hayExcepcionDeFirma = True
                End Try
#End Region

                Try
                    If soloCadenaPwd AndAlso Not usarServicioSelladoTiempo Then

                        sap.Close(d)

                    End If

                Catch ex As Exception
                    hayExcepcionDeFirma = True
                End Try

            End If


#Region "FinFirma"

            ' On the store-certificate path, sap.Close has already finished the output, so it can
            ' be copied here. The PKCS#12 path copies in the Finally block, after the stamper and
            ' the stream are closed.
            If Not hayExcepcionDeFirma Then
                Try
                    If Not soloCadenaPwd Then
                        System.IO.File.Copy(ficheroPrevio, rutaPDF, True)
                    End If
                Catch ex As Exception
                    result = 5
                End Try
            Else
                If hayError Then
                    m_UltimaExcepcion = Excepciones(11)
                    result = 11

                Else

                    Me.m_UltimaExcepcion = Excepciones(5)
                    result = 5

                End If

            End If

#End Region

        Catch exWeb As System.Net.WebException

            hayExcepcionDeFirma = True
            Me.m_UltimaExcepcion = Excepciones(11)
            result = 11


        Catch ex As Exception
            hayExcepcionDeFirma = True
            Me.m_UltimaExcepcion = Excepciones(5) + ". " + ex.Message
            result = 5

        Finally
            ' On the PKCS#12 path without a timestamp service, closing the stamper is what
            ' computes and embeds the signature. The copy over rutaPDF follows only if no signing
            ' error was flagged.
            If soloCadenaPwd Then

                If Not usarServicioSelladoTiempo Then

                    stamper.Close()

                End If

                If Not hayExcepcionDeFirma Then
                    fs.Close()
                    System.IO.File.Copy(ficheroPrevio, rutaPDF, True)

                End If
            End If

            ' The temporary file is removed in every outcome. If the delete fails because fs still
            ' holds the file, fs is closed and the delete retried, and any further error is
            ' swallowed.
            Try
                System.IO.File.Delete(ficheroPrevio)
            Catch ex As Exception

                Try
                    fs.Close()
                    System.IO.File.Delete(ficheroPrevio)
                Catch exE As Exception

                End Try

            End Try

        End Try

        ' The message is rebuilt from result here, so the detailed texts set in the catch blocks
        ' above are replaced by the Excepciones entry for that code.
        m_UltimaExcepcion = Excepciones(result)
        Return result

    End Function

#End Region

#Region "CONVERTIR PDF_A"

    ''' <summary>
    ''' The CSV metadata is added to the file first, so the conversion, run with additional metadata
    ''' enabled, carries it into the PDF/A output.
    ''' </summary>
    <ComVisible(True)> Public Function convertirPDF_A_PDFAconCSVYMetadatos(ByVal rutaPDF As String, ByVal rutaCertificado As String, ByVal password As String) As Boolean
        Me.annadirMetadatoCSV(rutaPDF, rutaCertificado, password)
        Return Me.convertirPDF_A_PDFA(rutaPDF, True)
    End Function

    ''' <summary>
    ''' Returns True on success, or False with the exception text in m_UltimaExcepcion. When stream
    ''' is given, pages are read from it, but the result is still written to rutaPDF.
    ''' </summary>
    <ComVisible(True)> Public Function convertirPDF_A_PDFA(ByVal rutaPDF As String, Optional ByVal agnadirMetadatosAdicionales As Boolean = False, Optional ByVal stream As Stream = Nothing) As Boolean
        If Not Me.validado Then
            Me.m_UltimaExcepcion = Excepciones(10)
            Return False
        End If
        Dim ficheroPrevio As String = rutaPDF & "convertido"
        Try
            Using fs As FileStream = New FileStream(ficheroPrevio, FileMode.Create, FileAccess.Write, FileShare.None)
                Dim document = New Document()
                ' PdfSmartCopy imports pages while reusing identical resources. PDFA1B conformance
                ' is set before document.Open so that the writer applies PDF/A-1B rules from the
                ' first object on.
                Dim writer As New PdfSmartCopy(document, fs)
                writer.PDFXConformance = PdfWriter.PDFA1B

                document.Open()

                'Inicializamos outputIntents
                Dim outputIntents As New PdfDictionary(PdfName.OUTPUTINTENT)
                ' The output intent declares sRGB, with the ICC profile read from the Windows
                ' color directory. If that file is missing, the conversion fails and returns
                ' False.
                outputIntents.Put(PdfName.OUTPUTCONDITIONIDENTIFIER, New PdfString("sRGB IEC61966-2.1"))
                outputIntents.Put(PdfName.INFO, New PdfString("sRGB IEC61966-2.1"))
                outputIntents.Put(PdfName.S, PdfName.GtsPdfa1)

                'Installation of the sRGB color profile
                Dim icc As iTextSharp.text.pdf.IccProfile = IccProfile.GetInstance(System.Environment.GetFolderPath(System.Environment.SpecialFolder.System) & "\spool\drivers\color\sRGB Color Space Profile.icm")
                Dim pdfIcc As New PdfICCBased(icc)
                ' The Alternate entry is removed from the embedded ICC stream before it is added
                ' and referenced from the output intent.
                pdfIcc.Remove(PdfName.ALTERNATE)
                outputIntents.Put(PdfName.DESTOUTPUTPROFILE, writer.AddToBody(pdfIcc).IndirectReference())

                writer.ExtraCatalog.Put(PdfName.OUTPUTINTENTS, New PdfArray(outputIntents))

                Dim reader As PdfReader
                If Not IsNothing(stream) Then
                    reader = New PdfReader(stream)
                Else
                    reader = New PdfReader(rutaPDF)
                End If

                ' Pages are numbered from 1, so the loop runs from 1 to NumberOfPages inclusive.
                For page As Integer = 1 To reader.NumberOfPages
                    writer.AddPage(writer.GetImportedPage(reader, page))
                Next

                ' Bookmarks from the source are copied into the new document's outlines.
                Dim outlines = SimpleBookmark.GetBookmark(reader)
                writer.Outlines = outlines

                'Pasamos la info del documento para conservar metadatos.                
                writer.CreateXmpMetadata()

                'Agnadimos metadatos COMPATIBLES
                Dim bAgnadidoMetadato As Boolean = False
                Dim cabeceraActual As String = String.Empty

                ' Every source Info entry is copied as a string value, and the loop records
                ' whether the CSV entry is among them.
                For Each entrada In reader.Info

                    cabeceraActual = entrada.Key.ToString

                    writer.Info.Put(New PdfName(cabeceraActual), New PdfString(entrada.Value.ToString()))

                    If cabeceraActual = C_TituloMetadatoCSV Then

                        bAgnadidoMetadato = True

                    End If

                Next

                'Si indica el usuario queremos agnadir los metadatos que aportamos mediante la integracion
                If Me.oMetaDatos.bYaInicializado Then
                    If agnadirMetadatosAdicionales Then

                        For Each entrada In oMetaDatos.ObtenerInfo

                            cabeceraActual = entrada.Key.ToString

                            ' A CSV value already in the source wins over the one in oMetaDatos.
                            ' Any other key from oMetaDatos overwrites a source entry with the
                            ' same name.
                            If bAgnadidoMetadato Then

                                If cabeceraActual <> C_TituloMetadatoCSV Then
                                    writer.Info.Put(New PdfName(cabeceraActual), New PdfString(entrada.Value.ToString()))
                                End If

                            Else
                                writer.Info.Put(New PdfName(cabeceraActual), New PdfString(entrada.Value.ToString()))
                            End If

                        Next
                    End If
                End If


                ' The reader is released from the writer and closed before the document and writer
                ' are closed, which finishes the file within the Using block.
                writer.FreeReader(reader)
                reader.Close()
                document.Close()
                writer.Close()
            End Using

            Try
                System.IO.File.Copy(ficheroPrevio, rutaPDF, True)
            Catch ex As Exception
                Me.m_UltimaExcepcion = ex.ToString()
                Return False
            End Try
        Catch ex As Exception
            Me.m_UltimaExcepcion = ex.ToString()
            Return False
        Finally
            Try
                ' The temporary file is deleted even after a failure. A delete error is recorded
                ' in m_UltimaExcepcion but does not change the returned value.
                File.Delete(ficheroPrevio)
            Catch ex As Exception
                Me.m_UltimaExcepcion = ex.ToString()
            End Try
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Reads the XMP packet, decodes it with the system default code page and parses it without a
    ''' resolver, so no external resources are fetched. The document counts as PDF/A only if the
    ''' first pdfaid:conformance element has text A or B, compared case-insensitively. Missing XMP,
    ''' a conformance given as an attribute or a value such as U all yield False.
    ''' </summary>
    Private Function IsPDFADocument(ByVal reader As PdfReader) As Boolean
        Dim xmpMetadata As Byte() = reader.Metadata
        Dim resultado As Boolean = False

        If Not xmpMetadata Is Nothing Then
            Dim stringXML As String = System.Text.Encoding.Default.GetString(xmpMetadata)
            Dim xmlDoc As New System.Xml.XmlDocument
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(stringXML)

            Dim element As System.Xml.XmlNodeList = xmlDoc.GetElementsByTagName("pdfaid:conformance")
            If element IsNot Nothing Then
                If element.Count > 0 Then
                    If element.Item(0).FirstChild.Value.ToUpper() = "A" OrElse element.Item(0).FirstChild.Value.ToUpper() = "B" Then
                        resultado = True
                    End If
                End If
            End If
        End If
        Return resultado
    End Function

    ''' <summary>
    ''' Opens the file, delegates to the reader overload and closes the reader before returning.
    ''' </summary>
    <ComVisible(True)> Public Function IsPDFADocument(ByVal rutaPDF As String) As Boolean
        Dim reader As New PdfReader(rutaPDF)
        Dim resultado As Boolean = IsPDFADocument(reader)
        reader.Close()
        Return resultado
    End Function

    ''' <summary>
    ''' Embeds Arial from the Windows Fonts folder with CP1252 as the font for the visible signature
    ''' text. If the catalog has no Lang entry, it also adds an sRGB output intent to both the
    ''' stamper's extra catalog and the reader's catalog.
    ''' </summary>
    Private Sub prepararFirmaVisiblePDFA(ByVal leyente As PdfReader, ByRef sap As PdfSignatureAppearance)
        'Vinculamos la fuente del layer2
        Dim bf As BaseFont
        bf = BaseFont.CreateFont(System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.System), "..\Fonts\arial.ttf"), BaseFont.CP1252, BaseFont.EMBEDDED)
        sap.Layer2Font = New iTextSharp.text.Font(bf)

        'OutputIntent creation
        Dim candado As PdfDictionary = leyente.Catalog
        candado.Get(PdfName.STRUCTTREEROOT)
        candado.GetAsDict(PdfName.MARKINFO)

        Dim lang As PdfString = candado.GetAsString(PdfName.LANG)

        If lang Is Nothing Then
            Dim outputIntents As New PdfDictionary(PdfName.OUTPUTINTENT)
            outputIntents.Put(PdfName.OUTPUTCONDITION, New PdfString("sRGB IEC61966-2.1"))
            outputIntents.Put(PdfName.INFO, New PdfString("sRGB IEC61966-2.1"))
            outputIntents.Put(PdfName.S, PdfName.GtsPdfa1)

            'Installation of the sRGB color profile
            Dim icc As iTextSharp.text.pdf.IccProfile = IccProfile.GetInstance(System.Environment.GetFolderPath(System.Environment.SpecialFolder.System) & "\spool\drivers\color\sRGB Color Space Profile.icm")
            Dim pdfIcc As New PdfICCBased(icc)
            pdfIcc.Remove(PdfName.ALTERNATE)
            outputIntents.Put(PdfName.DESTOUTPUTPROFILE, sap.Stamper.Writer.AddToBody(pdfIcc).IndirectReference())

            sap.Stamper.Writer.ExtraCatalog.Put(PdfName.OUTPUTINTENT, New PdfArray(outputIntents))
            candado.Put(PdfName.OUTPUTINTENT, New PdfArray(outputIntents))

        End If

    End Sub

    ''' <summary>
    ''' Sets and returns the layer-2 text of the visible signature, using sap.Reason and
    ''' sap.Location, so those must be assigned before this runs.
    ''' </summary>
    Private Function prepararTextoFirmaVisible(ByRef sap As PdfSignatureAppearance, ByVal name As String, ByVal CSV As String) As String

        If Me.OcultarIconoValidacionFirmaVisible Then

            ' Acro6Layers is set only when the validation icon is to be hidden.
            sap.Acro6Layers = True

        End If

        If Me.MostrarTextoPersonalizadoFirmaVisible Then

            ' Replaces the $Firmante$, $FechaFirma$, $\n$, $CSV$, $RazonFirma$ and
            ' $LocalizacionFirma$ tokens. The date is the local time at this call, formatted
            ' yyyy.MM.dd HH:mm:ss plus the UTC offset, not sap.SignDate.
            sap.Layer2Text = Me.TextoPersonalizadoFirmaVisible.Replace("$Firmante$", name).Replace("$FechaFirma$", Date.Now.ToString("yyyy.MM.dd HH:mm:ss zzz")).Replace("$\n$", vbNewLine).Replace("$CSV$", CSV).Replace("$RazonFirma$", sap.Reason).Replace("$LocalizacionFirma$", sap.Location)

        Else

            ' Default text: signer, date in the same format, reason and location on separate
            ' lines.
            sap.Layer2Text = "Firmado Digitalmente por " + name + vbNewLine + "Fecha: " + Date.Now.ToString("yyyy.MM.dd HH:mm:ss zzz") + _
                             vbNewLine + "Razón: " + sap.Reason + vbNewLine + _
                             "Ubicación: " + sap.Location

        End If

        Return sap.Layer2Text

    End Function

#End Region

End Class
