' Exposes PDF operations through the _PdfNet interface: it signs a PDF and AES-128 encrypts it,
' using either a PKCS#12 file or an installed certificate found by serial number. It also reads
' document info, rewrites a PDF to add keywords, and extracts embedded images into a multipage
' TIFF. Most public methods report their outcome as an integer code and leave a message in
' m_UltimaExcepcion, usually taken from the shared Excepciones table under that same code. The
' signing and keyword methods refuse to run until the shared validado flag is set. Signing also
' reads shared settings: the oMetaDatos object, the signature reason and location, and the
' timestamp service fields. Signing writes to an auxiliary file beside the source and keyword
' addition writes to a temporary file; in both cases the result replaces the original only after
' the work succeeds.
Imports System
Imports System.Security.Cryptography.X509Certificates
Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.xml
Imports iTextSharp.text.pdf
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Pkcs
Imports Org.BouncyCastle
Imports Org.BouncyCastle.Pkcs
Imports Org.BouncyCastle.Security
Imports System.Collections.Generic
Imports FreeImageAPI
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class PdfNet
    Implements _PdfNet

#Region "Singnature"

#Region "Hash any file"
    ''' <param name="rutaPDF">Ruta al fichero PDF</param>
    ''' <param name="rutaCertificado">RutaCertificado</param>
    ''' <param name="Password">Contraseña</param>
    ''' <param name="passwordEncriptacionPropietario">Contraseña para encriptar el pdf</param>
    ''' <returns>
    ''' 0-Pdf firmado con la info del certificado. El pdf continene un hash SHA1 del documento excluyendo el hash del certificado, encriptado con el certificado instalado en 
    ''' </returns>
    <ComVisible(True)> Public Function firmarYEncriptarPDF(ByVal rutaPDF As String, ByVal rutaCertificado As String, ByVal Password As String, ByVal FirmaVisible As Boolean, ByVal passwordEncriptacionPropietario As String, ByVal passwordEncriptacionUsuario As String, Optional ByVal PDFstream As Stream = Nothing) As Integer Implements _PdfNet.firmarYEncriptarPDF

        ' Returns 10 until the shared validado flag is set, so no file is read or written before
        ' this check.
        If Not validado Then
            m_UltimaExcepcion = Excepciones(10)
            Return 10
        End If

        Dim certificado As X509Certificate2
        Dim Huboerror As Boolean = False
        Dim errorSellado As Boolean = False
        Dim store As X509Store
        Dim pfxStore As Pkcs12Store
        Dim nombreAlias As String
        Dim hash As String = String.Empty
        'Si interesa poner el hash del documento y certificado
        If ponerMetadatoCSV OrElse (MostrarTextoPersonalizadoFirmaVisible AndAlso TextoPersonalizadoFirmaVisible.Contains("$CSV$")) Then hash = obtenerHashDocumentoYCertificado(rutaCertificado, Password, rutaPDF)
        ' The hash is computed only when the CSV metadata entry is wanted or the custom
        ' visible-signature text contains the $CSV$ token. It is stored as metadata only when
        ' non-empty, and the same value is later passed to the visible signature box.
        If ponerMetadatoCSV AndAlso Not String.IsNullOrEmpty(hash) Then
            oMetaDatos.AnnadirMetaDato(C_TituloMetadatoCSV, hash)
        End If

        ' haycertificado stays True when rutaCertificado names an existing PKCS#12 file. Otherwise
        ' the same argument is read as a certificate serial number and searched in the default
        ' X509Store, the current user's personal store, and signing then goes through SignMsg.
        Dim haycertificado As Boolean = True
        'Si no hay certificado se pasará a encriptar
        If Not File.Exists(rutaCertificado) Then
            haycertificado = False
            Try
                store = New X509Store
                store.Open(OpenFlags.ReadOnly)
                Dim certificadoSeleccionado As X509Certificate2Collection = store.Certificates.Find(X509FindType.FindBySerialNumber, rutaCertificado, False)

                ' No match returns 9, and any store failure returns 500 with the exception text.
                ' The lookup passes validOnly False, so expired or untrusted certificates are
                ' found too.
                If Not certificadoSeleccionado.Count > 0 Then
                    m_UltimaExcepcion = Excepciones(9)
                    Return 9
                Else
                    certificado = certificadoSeleccionado.Item(0)
                End If
            Catch ex As Exception
                m_UltimaExcepcion = ex.Message
                Return 500
            Finally
                store.Close()
            End Try
        End If

        Dim codError As Integer = 0
        ' Output goes first to rutaPDF with "firmado" appended, so C:\docs\a.pdf becomes
        ' C:\docs\a.pdffirmado. That file replaces the original only after signing succeeds, and
        ' it is deleted in the Finally.
        Dim rutaAuxiliar As String = rutaPDF + "firmado"
        Dim archivoAuxiliar As New FileStream(rutaAuxiliar, FileMode.Create, FileAccess.Write)
        ' When PDFstream is given it is read instead of the file, but rutaPDF is still the
        ' destination. The owner password lets an already encrypted input be opened.
        Dim reader As iTextSharp.text.pdf.PdfReader = If(PDFstream Is Nothing, New iTextSharp.text.pdf.PdfReader(rutaPDF, System.Text.Encoding.ASCII.GetBytes(passwordEncriptacionPropietario)), New iTextSharp.text.pdf.PdfReader(PDFstream, System.Text.Encoding.ASCII.GetBytes(passwordEncriptacionPropietario), True))
        Dim stamper As PdfStamper = Nothing
        Dim pdfaDocument As Boolean
        Try
            'FiLTRO PARA EL PDF/A
            pdfaDocument = IsPDFADocument(reader)
            ' PDF/A input is stamped in append mode and left unencrypted, since PDF/A does not
            ' allow encryption. Other input is rewritten in full and encrypted with AES-128,
            ' granting only printing to a reader who opens it with the user password.
            If pdfaDocument Then
                stamper = iTextSharp.text.pdf.PdfStamper.CreateSignature(reader, archivoAuxiliar, Chr(0), vbNullString, True)

            Else
                stamper = iTextSharp.text.pdf.PdfStamper.CreateSignature(reader, archivoAuxiliar, Chr(0), vbNullString, False)
                'Se añaden permisos
                stamper.SetEncryption(System.Text.Encoding.ASCII.GetBytes(passwordEncriptacionUsuario), System.Text.Encoding.ASCII.GetBytes(passwordEncriptacionPropietario), PdfWriter.ALLOW_PRINTING, PdfWriter.ENCRYPTION_AES_128)
            End If
            ' Custom info and XMP metadata are written only for non-PDF/A documents, and only once
            ' oMetaDatos has been filled.
            If Not pdfaDocument AndAlso oMetaDatos.bYaInicializado Then
                stamper.MoreInfo = oMetaDatos.ObtenerInfo()
                stamper.XmpMetadata = oMetaDatos.ObtenerStream
            End If

            ' The PKCS#12 file is opened with the same Password that unlocks its private key.
            If haycertificado Then pfxStore = CrearPkcs12Store(New FileStream(rutaCertificado, FileMode.Open, FileAccess.Read), Password.ToCharArray())

            Dim sap As PdfSignatureAppearance = stamper.SignatureAppearance
            If haycertificado Then
                ' Scans the aliases and stops at the first one that holds a private key. The chain
                ' of that alias, signer certificate first, is what gets embedded.
                Dim enum1 As System.Collections.IEnumerator = pfxStore.Aliases.GetEnumerator()
                While enum1.MoveNext()
                    nombreAlias = enum1.Current
                    If pfxStore.IsKeyEntry(nombreAlias) Then Exit While
                End While
                Dim pk As Crypto.AsymmetricKeyParameter = pfxStore.GetKey(nombreAlias).Key
                Dim ce() As X509CertificateEntry = pfxStore.GetCertificateChain(nombreAlias)
                Dim cadenaCertificados(ce.Length - 1) As X509.X509Certificate
                For k As Integer = 0 To ce.Length - 1
                    cadenaCertificados(k) = ce(k).Certificate
                Next
                ' WincerSigned has iTextSharp build the PKCS#7 signature itself from pk and the
                ' chain when the appearance is closed.
                sap.SetCrypto(pk, cadenaCertificados, Nothing, PdfSignatureAppearance.WincerSigned)
                sap.Reason = m_RazondeFirma
                sap.Location = m_Localizacion

                If FirmaVisible Then
                    'Lo ponemos visible, si es un pdfA comprobamos que el espacio para la firma está
                    If FirmaVisible Then
                        Dim sNombre As String
                        ' For PDF/A, prepararFirmaVisiblePDFA places the signature box. A CSV
                        ' value already stored in the document info replaces the computed hash, so
                        ' the box shows the code recorded earlier; the name printed is the CN of
                        ' the signer certificate.
                        If pdfaDocument Then
                            prepararFirmaVisiblePDFA(reader, sap)
                            Dim s As String = (New CMetaDatos(reader.Info)).ObtenerMetadato(C_TituloMetadatoCSV)
                            If s <> "" Then hash = s
                        End If
                        sNombre = PdfPKCS7.GetSubjectFields(cadenaCertificados(0)).GetField("CN")
                        realizarRectanguloFirmaVisible(sap, sNombre, hash)

                    End If
                End If

                ' With a timestamp service, TSASign.SignHashed signs instead of the stamper. It
                ' takes an X509Certificate2 that carries a private key, which is rebuilt below
                ' from the BouncyCastle key.
                If usarServicioSelladoTiempo Then


                    '216de esta forma mantenemos la cadena de certificados
                    Dim nuevoPKS As Pkcs12Store = CrearPkcs12Store()


                    ' The key and the first certificate of the chain, the signer's, are packed into an in-memory
                    ' PKCS#12 under the same password. This yields an X509Certificate2 that
                    ' carries the private key for TSASign.
                    Dim friendlyName As String = cadenaCertificados(0).SubjectDN.ToString()
                    Dim userEntry As New X509CertificateEntry(cadenaCertificados(0))

                    nuevoPKS.SetCertificateEntry(friendlyName, userEntry)
                    nuevoPKS.SetKeyEntry(friendlyName, New AsymmetricKeyEntry(pk), New X509CertificateEntry() {userEntry})

                    Dim random As New SecureRandom
                    Dim mso As New MemoryStream
                    ' The in-memory store is saved under the same Password so the X509Certificate2
                    ' constructor can open it. The Exportable and PersistKeySet flags keep the
                    ' imported key available for signing.
                    nuevoPKS.Save(mso, Password.ToCharArray(), random)

                    TSASign.SignHashed(New X509Certificate2(mso.ToArray, Password, X509KeyStorageFlags.PersistKeySet Or X509KeyStorageFlags.Exportable),
                                       cadenaCertificados, sap, Me.WebSelladoTiempo, Me.UsuarioSelladoTiempo,
                                       Me.PasswordSelladoTiempo)
                End If
            Else
                'Encriptamos
                Dim dic2 As New PdfDictionary()
                Try
                    If Not Huboerror Then
                        Dim pars As X509.X509CertificateParser = New X509.X509CertificateParser()

                        ' Store branch: only the chosen certificate is converted to BouncyCastle
                        ' form for the appearance. Its private key stays with the X509Certificate2
                        ' and is used later through SignMsg, so SetCrypto receives no key.
                        Dim cadenaCertificados(0) As X509.X509Certificate
                        cadenaCertificados(0) = pars.ReadCertificate(certificado.RawData)

                        sap.SetCrypto(Nothing, cadenaCertificados, Nothing, PdfSignatureAppearance.WincerSigned)

                        sap.Reason = m_RazondeFirma
                        sap.Location = m_Localizacion

                        If FirmaVisible Then
                            'Lo ponemos visible, si es un pdfA comprobamos que el espacio para la firma está
                            If FirmaVisible Then
                                Dim sNombre As String
                                If pdfaDocument Then
                                    prepararFirmaVisiblePDFA(reader, sap)
                                    Dim s As String = (New CMetaDatos(reader.Info)).ObtenerMetadato(C_TituloMetadatoCSV)
                                    If s <> "" Then hash = s
                                End If
                                sNombre = PdfPKCS7.GetSubjectFields(cadenaCertificados(0)).GetField("CN")
                                realizarRectanguloFirmaVisible(sap, sNombre, hash)

                            End If
                        End If

                        If Not usarServicioSelladoTiempo Then
                            ' The signature dictionary is built by hand with the adbe.pkcs7.sha1
                            ' subfilter. Under it, the CMS content is the SHA-1 digest of the
                            ' signed byte ranges.
                            Dim dic As PdfSignature = New PdfSignature(PdfName.AdobePpkms, PdfName.AdbePkcs7Sha1)
                            dic.Date = New PdfDate(sap.SignDate)
                            dic.Name = PdfPKCS7.GetSubjectFields(cadenaCertificados(0)).GetField("CN")
                            If sap.Reason <> Nothing Then
                                dic.Reason = sap.Reason
                            End If
                            If sap.Location <> Nothing Then
                                dic.Location = sap.Location
                            End If
                            sap.CryptoDictionary = dic

                            ' Reserves room for a 4000-byte signature. Hex encoding takes two
                            ' characters per byte plus the two angle brackets, so 4000*2+2 = 8002
                            ' characters. PreClose writes the document with this gap left open so
                            ' the other bytes can be hashed.
                            Dim tamanoEstimado As Integer = 4000
                            Dim exc As New System.util.NullValueDictionary(Of PdfName, Integer)()
                            exc(PdfName.CONTENTS) = tamanoEstimado * 2 + 2
                            sap.PreClose(exc)

                            Dim hashSha1 As HashAlgorithm = New SHA1CryptoServiceProvider
                            ' RangeStream yields every byte of the output except the reserved
                            ' Contents gap. It is hashed in 8 KB chunks, and TransformFinalBlock
                            ' with length 0 only finalises the digest.
                            Dim s As Stream = sap.RangeStream
                            Dim q As Integer = 0
                            Dim buf(8191) As Byte
                            q = s.Read(buf, 0, 8192)
                            While q > 0
                                hashSha1.TransformBlock(buf, 0, q, buf, 0)
                                q = s.Read(buf, 0, 8192)
                            End While
                            hashSha1.TransformFinalBlock(buf, 0, 0)
                            ' SignMsg wraps the 20-byte digest in a non-detached CMS message that
                            ' includes the chain. The result is copied into a zero-filled
                            ' 4000-byte array so it fills the reserved gap exactly; a signature
                            ' longer than 4000 bytes makes Array.Copy throw, which ends as code 5.
                            Dim pk As Byte() = SignMsg(hashSha1.Hash, certificado, False)
                            Dim apk(tamanoEstimado - 1) As Byte
                            Array.Copy(pk, 0, apk, 0, pk.Length)
                            dic2.Put(PdfName.CONTENTS, New PdfString(apk).SetHexWriting(True))

                            ' Close writes the padded signature into the gap and finishes the
                            ' auxiliary file.
                            sap.Close(dic2)
                        Else
                            ' With a timestamp service, the installed certificate is passed as it
                            ' is, since it already carries its key.
                            TSASign.SignHashed(certificado, cadenaCertificados, sap, Me.WebSelladoTiempo, Me.UsuarioSelladoTiempo, Me.PasswordSelladoTiempo)

                        End If
                    End If
                Catch ex As System.Net.WebException
                    '"Fallo de conexión con la TSA, se retirado el sello de tiempo"
                    errorSellado = True
                    ' A network failure is treated as the timestamp service being unreachable and
                    ' is reported as code 11. Any other failure in this block becomes code 5.
                    Huboerror = True
                Catch ex As Exception
                    m_UltimaExcepcion = ex.Message
                    Huboerror = True
                End Try
                Try
                    If haycertificado AndAlso Not usarServicioSelladoTiempo Then sap.Close(dic2)
                Catch ex As Exception
                    m_UltimaExcepcion = "No se pudo ejecutar sap.Close(dic2). " + ex.Message
                    Huboerror = True
                End Try
            End If
            If Not Huboerror Then
                Try
                    ' Only the store branch copies here. The PKCS#12 branch copies in the Finally,
                    ' after the stamper is closed. In a single-line If, both statements after Then
                    ' are conditional.
                    If Not haycertificado Then archivoAuxiliar.Close() : File.Copy(rutaAuxiliar, rutaPDF, True)
                Catch ex As Exception
                    codError = 5
                End Try
            Else
                If errorSellado Then
                    m_UltimaExcepcion = Excepciones(11)
                    codError = 11
                Else
                    m_UltimaExcepcion = Excepciones(5)
                    codError = 5
                End If
            End If
        Catch ex As System.Net.WebException
            Huboerror = True
            m_UltimaExcepcion = Excepciones(11)
            codError = 11
        Catch ex As Exception
            Huboerror = True
            m_UltimaExcepcion = Excepciones(5)
            codError = 5
        Finally
            'PARA QUE NO DE ERROR EN Dispose. El documento ya está firmado.
            If haycertificado Then
                ' PKCS#12 branch: closing the stamper completes the signature. Only then is the
                ' auxiliary file closed and copied over the original, and only when no error was
                ' recorded.
                If Not usarServicioSelladoTiempo AndAlso Not stamper Is Nothing Then stamper.Close()
                archivoAuxiliar.Close()
                If Not Huboerror Then File.Copy(rutaAuxiliar, rutaPDF, True)
            End If
            Try
                ' Removal of the auxiliary file is attempted in every case. If it fails, the
                ' stream is closed and deletion is retried, and a second failure is ignored.
                File.Delete(rutaAuxiliar)

            Catch ex As Exception
                Try
                    archivoAuxiliar.Close()
                    File.Delete(rutaAuxiliar)
                Catch ex2 As Exception
                End Try
            End Try
        End Try
        ' Replaces any message set above with the table text for the final code, including the
        ' code 0 entry on success.
        m_UltimaExcepcion = Excepciones(codError)
        Return codError

    End Function


    ''' <summary>
    ''' Builds a CMS SignedData message that encapsulates msg when detached is False, signs it with
    ''' the certificate's private key and returns the encoded bytes. ComputeSignature with silent
    ''' False lets Windows show a prompt, for example for a smart card PIN.
    ''' </summary>
    Public Function SignMsg(ByVal msg As Byte(), ByVal signerCert As X509Certificate2, ByVal detached As Boolean) As Byte() Implements _PdfNet.SignMsg
        Dim contentInfo As ContentInfo = New ContentInfo(msg)
        Dim signedCms As SignedCms = New SignedCms(contentInfo, detached)
        'create a signature for the signing cert and add to SignedCms
        Dim cmsSigner As New CmsSigner(signerCert)

        ' WholeChain embeds the signer certificate plus as much of its chain as can be built on
        ' this machine.
        cmsSigner.IncludeOption = X509IncludeOption.WholeChain
        signedCms.ComputeSignature(cmsSigner, False)
        'encode the SignedCms message and return
        Return signedCms.Encode
    End Function
#End Region


    ''' <param name="cert">certificado seleccionado</param>
    ''' <returns>0-Certificado seleccionado correctamente
    ''' 1-certificado no instalado
    ''' </returns>
    Public Function SeleccionarCertificado(ByRef cert As X509Certificate2) As Integer Implements _PdfNet.SeleccionarCertificado
        Dim store As X509Store

        Try
            store = New X509Store
            store.Open(OpenFlags.ReadOnly)

            ' Returns 1 when the current user's personal store holds no certificates.
            If store.Certificates.Count = 0 Then
                m_UltimaExcepcion = Excepciones(1)
                Return 1
            End If

            ' The chosen certificate is returned through cert. Cancelling the dialog yields an
            ' empty collection, so indexing it throws and the method returns 500.
            cert = X509Certificate2UI.SelectFromCollection(store.Certificates, "Certificados", "Seleccione un certificado", X509SelectionFlag.SingleSelection)(0)
            Return 0
        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Return 500
        Finally
            store.Close()
        End Try


    End Function


    ''' <param name="pdf">Pdf cuyos metadatos se van a obtener</param>
    ''' <param name="metadatos">Objeto donde se va a almacenar los metadatos</param>
    ''' <returns>0-Metadatos accesibles
    ''' 3-No existe el fichero</returns>
    Public Function LeerMetadatos(ByVal pdf As String, ByRef metadatos As Hashtable) As Integer Implements _PdfNet.LeerMetadatos

        If Not File.Exists(pdf) Then
            m_UltimaExcepcion = Excepciones(3)
            Return 3
        End If

        ' The reader is created before the Try, so a file that cannot be opened raises to the
        ' caller instead of returning 500. The info entries are copied into a new Hashtable, which
        ' stays usable after the reader is closed.
        Dim iTextSharpReader As New iTextSharp.text.pdf.PdfReader(pdf)

        Try
            metadatos = New Hashtable(DirectCast(iTextSharpReader.Info, IDictionary))
        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Return 500
        Finally
            iTextSharpReader.Close()
        End Try

        Return 0
    End Function

    ''' <param name="pdf">Pdf cuyos metadatos se van a obtener</param>
    ''' <param name="metadatos">Objeto donde se va a almacenar los metadatos</param>
    ''' <returns>0-Metadatos accesibles
    ''' 3-No existe el fichero</returns>
    Public Function LeerMetadatos(ByVal pdf As String, ByRef metadatos As CMetaDatos) As Integer Implements _PdfNet.LeerMetadatos

        If Not File.Exists(pdf) Then
            m_UltimaExcepcion = Excepciones(3)
            Return 3
        End If

        Dim iTextSharpReader As New iTextSharp.text.pdf.PdfReader(pdf)

        Try
            ' Wraps the same info dictionary in CMetaDatos. The Finally closes the reader
            ' whichever way the Try ends.
            metadatos = New CMetaDatos(iTextSharpReader.Info)
        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Return 500
        Finally
            iTextSharpReader.Close()
        End Try

        Return 0
    End Function

    ''' <param name="rutaPdf">Ruta fichero</param>
    ''' <param name="strPalabrasClave">Palabras separadas por espacios a incluir</param>
    ''' <returns>0- Añadidas palabras
    ''' 3- Ruta pdf inválida
    ''' 6- Cadena palabras clave inválida
    ''' 7- No existe el fichero 
    ''' 8- Documento firmado</returns>
    Public Function AgnadirPalabrasClave(ByVal rutaPdf As String, ByVal strPalabrasClave As String) As Integer Implements _PdfNet.AgnadirPalabrasClave
        If Not validado Then
            m_UltimaExcepcion = Excepciones(10)
            Return 10
        End If
        Try
            ' Codes: 3 for an empty or missing path, 6 for empty keywords, 7 when the PDF cannot
            ' be opened, 8 when it is signed, 500 for any later failure.
            If String.IsNullOrEmpty(rutaPdf) OrElse Not File.Exists(rutaPdf) Then
                m_UltimaExcepcion = Excepciones(3)
                Return 3
            End If
            If String.IsNullOrEmpty(strPalabrasClave) Then
                m_UltimaExcepcion = Excepciones(6)
                Return 6
            End If
            Dim iTextSharpReader As iTextSharp.text.pdf.PdfReader
            Try
                iTextSharpReader = New iTextSharp.text.pdf.PdfReader(rutaPdf)
            Catch ex As Exception
                m_UltimaExcepcion = Excepciones(7)
                Return 7
            End Try


            ' Any existing signature returns 8. The rewrite below copies only page content through
            ' imported pages, so signatures and other annotations would not survive it.
            If Not iTextSharpReader.AcroFields Is Nothing AndAlso
                Not iTextSharpReader.AcroFields.GetSignatureNames Is Nothing AndAlso
                iTextSharpReader.AcroFields.GetSignatureNames.Count > 0 Then
                m_UltimaExcepcion = Excepciones(8)
                Return 8
            End If


            ' The new document is written to a temporary file that replaces rutaPdf only after
            ' everything is closed. The initial size is that of page 1, with 18-point margins, and
            ' each page resets its own size below.
            Dim rutaTemporal As String = IO.Path.GetTempFileName()
            Dim doc As New iTextSharp.text.Document(iTextSharpReader.GetPageSizeWithRotation(1), 18, 18, 18, 18)
            Dim pdfWrite As iTextSharp.text.pdf.PdfWriter = PdfWriter.GetInstance(doc, New FileStream(rutaTemporal, FileMode.Create))

            ' Keywords are added before Open, because iText accepts document metadata only while
            ' the document is not yet open.
            doc.AddKeywords(strPalabrasClave)

            doc.Open()

            Dim cb As PdfContentByte = pdfWrite.DirectContent
            Dim root As iTextSharp.text.pdf.PdfOutline = cb.RootOutline
            Dim Pagina As PdfImportedPage
            For j As Integer = 1 To iTextSharpReader.NumberOfPages

                ' Using the rotated size makes a landscape-rotated page, say 595x842 turned by 90,
                ' produce an 842x595 output page.
                doc.SetPageSize(iTextSharpReader.GetPageSizeWithRotation(j))
                doc.NewPage()

                Pagina = pdfWrite.GetImportedPage(iTextSharpReader, j)

                ' The matrix (a,b,c,d,e,f) maps a point as x' = a*x + c*y + e, y' = b*x + d*y + f.
                ' For rotation 90 on that page, h = 595, so (0,0) goes to (0,595) and (595,842)
                ' goes to (842,0), filling the page. Rotation 270 uses its own offsets of width+60
                ' and -30.
                Dim rotation = iTextSharpReader.GetPageRotation(j)
                If rotation = 90 Then
                    cb.AddTemplate(Pagina, 0, -1, 1, 0, 0, iTextSharpReader.GetPageSizeWithRotation(j).Height)
                ElseIf rotation = 270 Then
                    cb.AddTemplate(Pagina, 0, 1, -1, 0, iTextSharpReader.GetPageSizeWithRotation(j).Width + 60, -30)
                Else
                    cb.AddTemplate(Pagina, 1, 0, 0, 1, 0, 0)
                End If

                ' One outline entry named "grup" plus the page number is added per page. Failures
                ' here are ignored so a bad entry does not stop the copy.
                Try
                    Dim cin As PdfDestination = New PdfDestination(2, CSng(j))
                    Dim lp As PdfOutline = New PdfOutline(cb.RootOutline, cin, "grup" + j.ToString())
                    cb.AddOutline(lp, "Name = grup" + j.ToString())
                Catch ex As Exception

                End Try


            Next

            ' Closing the document and writer flushes the temporary file before it is copied over
            ' rutaPdf. A failure to delete the temporary copy afterwards is ignored.
            doc.Close()

            iTextSharpReader.Close()

            pdfWrite.Close()

            File.Copy(rutaTemporal, rutaPdf, True)

            Try
                File.Delete(rutaTemporal)
            Catch

            End Try

        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Return 500
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Makes ruta absolute against the application directory and returns 0. When the resulting
    ''' directory does not exist, it replaces ruta with a new .pdf name in the temp folder and
    ''' returns 1.
    ''' </summary>
    Private Function ResolverRuta(ByRef ruta As String) As Integer
        'buscar \ en la cadena
        If ruta.Contains(":\") Or ruta.Contains(":/") Then
            'ISNEXT: es una ruta completa
        Else
            ' A leading slash is concatenated rather than combined, because Path.Combine drops the
            ' base when the second path is rooted. So "\out\a.pdf" becomes the application
            ' directory plus "\out\a.pdf", while "out\a.pdf" goes through Combine.
            If (ruta.StartsWith("\") Or ruta.StartsWith("/")) And
                Not (ruta.StartsWith(".\") Or ruta.StartsWith("./") Or ruta.StartsWith("..\") Or ruta.StartsWith("../")) Then
                ruta = My.Application.Info.DirectoryPath + ruta
            Else
                ruta = IO.Path.Combine(My.Application.Info.DirectoryPath, ruta)
            End If
        End If

        If Not IO.Directory.Exists(IO.Path.GetDirectoryName(ruta)) Then
            ' GetTempFileName also creates an empty .tmp file; only its base name is reused, with
            ' a .pdf extension.
            ruta = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetFileNameWithoutExtension(IO.Path.GetTempFileName) + ".pdf")
            Return 1
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Collects the images of fuentePdf and appends them as pages of a new multipage TIFF at
    ''' ArchivoTiff. ArchivoTiff is ByRef, so the caller receives the resolved path. Returns 10 or 4
    ''' on the checks below, and 0 otherwise, even when no image could be read or the TIFF could not
    ''' be opened.
    ''' </summary>
    Public Function ExtraerImagnes(ByVal fuentePdf As String, ByRef ArchivoTiff As String) As Integer Implements _PdfNet.ExtraerImagnes
        If Not validado Then
            m_UltimaExcepcion = Excepciones(10)
            Return 10
        End If
        If Not File.Exists(fuentePdf) Then
            m_UltimaExcepcion = Excepciones(4)
            Return 4
        End If

        ' Resolution runs only when the target directory is missing. A bare file name has an empty
        ' directory part, so "salida.tif" becomes StartupPath\salida.tif. An absolute path to a
        ' missing folder is replaced by a random .tif name in the temp folder.
        If Not IO.Directory.Exists(IO.Path.GetDirectoryName(ArchivoTiff)) Then
            If Not ArchivoTiff.Contains(":\") And Not ArchivoTiff.Contains(":/") Then
                If (ArchivoTiff.StartsWith("\") Or ArchivoTiff.StartsWith("/")) And
                   Not (ArchivoTiff.StartsWith(".\") Or ArchivoTiff.StartsWith("./") Or ArchivoTiff.StartsWith("..\") Or ArchivoTiff.StartsWith("../")) Then
                    ArchivoTiff = Windows.Forms.Application.StartupPath + ArchivoTiff
                Else
                    ArchivoTiff = IO.Path.Combine(Windows.Forms.Application.StartupPath, ArchivoTiff)
                End If

            Else
                ArchivoTiff = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetFileNameWithoutExtension(IO.Path.GetRandomFileName) + ".tif")
            End If
        End If


        Dim imagenesExtraidas As List(Of System.Drawing.Image)
        imagenesExtraidas = ExtractImages(fuentePdf)
        If imagenesExtraidas IsNot Nothing Then
            ' Opens the TIFF with create_new True, read-only False and the cache kept in memory.
            ' Pages accumulate until CloseMultiBitmapEx writes the file.
            Dim tiff As FIMULTIBITMAP = FreeImage.OpenMultiBitmap(FREE_IMAGE_FORMAT.FIF_TIFF, ArchivoTiff, True, False, True, FREE_IMAGE_LOAD_FLAGS.DEFAULT)
            If Not tiff.IsNull Then
                Dim paginafree As FIBITMAP
                For Each item As System.Drawing.Image In imagenesExtraidas
                    ' Each System.Drawing image is copied into a FreeImage bitmap, and that copy
                    ' is released right after AppendPage. Images that fail to convert are skipped.
                    paginafree = FreeImage.CreateFromBitmap(CType(item, Bitmap))
                    If Not paginafree.IsNull Then
                        FreeImage.AppendPage(tiff, paginafree)
                        FreeImage.UnloadEx(paginafree)
                    End If
                Next
                FreeImage.CloseMultiBitmapEx(tiff)
            End If
        End If


        Return 0
    End Function

    ''' <summary>
    ''' Extract all of the images from a PDF file.
    ''' </summary>
    ''' <param name="sourcePdf">Ruta al fichero PDF</param>
    Private Function ExtractImages(ByVal sourcePdf As String) As List(Of System.Drawing.Image)
        Dim extractedImages As List(Of System.Drawing.Image) = New List(Of System.Drawing.Image)()
        Dim accessFile As RandomAccessFileOrArray = Nothing
        Dim reader As PdfReader = Nothing
        Dim obj As PdfObject = Nothing
        Dim stream As PdfStream = Nothing

        Try

            'Open the Pdf File to access the individual pdf objects
            accessFile = New RandomAccessFileOrArray(sourcePdf)
            reader = New PdfReader(accessFile, Nothing)
            ' Walks every object number in the cross-reference table rather than the page
            ' resources, so images that no page uses are returned as well.
            For i As Integer = 0 To reader.XrefSize - 1

                obj = reader.GetPdfObject(i)
                If (Not IsNothing(obj)) AndAlso (obj.IsStream()) Then
                    ' If the object is a stream then obtain that stream and check the "Type" of the object is "Image" or not
                    stream = DirectCast(obj, PdfStream)
                    Dim pdfSubType As PdfObject = stream.Get(PdfName.SUBTYPE)

                    If (Not IsNothing(pdfSubType)) AndAlso (pdfSubType.ToString() = PdfName.IMAGE.ToString()) Then

                        ' If the Object has a PdfName as image then retreive that object as in a byte array.
                        Dim rawBytes As Byte() = PdfReader.GetStreamBytesRaw(CType(stream, PRStream))
                        If (Not IsNothing(rawBytes)) Then
                            Try

                                ' Using System.Drawing Design assembly to get the image from the byte[] array
                                ' The stream stays open: GDI+ reads the image from it for as long as the image is used.
                                Dim streamBytes As New MemoryStream(rawBytes)
                                streamBytes.Position = 0
                                Dim imagen As System.Drawing.Image = System.Drawing.Image.FromStream(streamBytes)
                                extractedImages.Add(imagen)

                            Catch
                                Continue For
                            End Try
                        End If
                    End If
                End If
            Next
            reader.Close()
            Return extractedImages
        Catch ex As Exception
            ' Any failure opening or walking the PDF shows a message box and returns Nothing,
            ' which ExtraerImagnes treats as having no images.
            MessageBox.Show(ex.Message)
        End Try

        Return Nothing
    End Function

    Public Function GetCopyrightMessage() As String Implements _PdfNet.GetCopyrightMessage
        Return My.Application.Info.ProductName + " " + My.Application.Info.Version.ToString + vbCrLf +
            "CopiRight Lorvivex S.L." + vbCrLf + vbCrLf +
            FreeImage.GetCopyrightMessage
    End Function
#End Region


    <ComVisible(True)> Public Function firmarYEncriptarPDF(rutaPDF As String, rutaCertificado As String, Password As String, passwordEncriptacionPropietario As String, passwordEncriptacionUsuario As String, Optional PDFstream As Stream = Nothing) As Integer Implements _PdfNet.firmarYEncriptarPDF
        ' This COM overload has no FirmaVisible argument and always signs with an invisible
        ' signature by forwarding False.
        Return firmarYEncriptarPDF(rutaPDF, rutaCertificado, Password, False, passwordEncriptacionPropietario, passwordEncriptacionUsuario, PDFstream)
    End Function
End Class
