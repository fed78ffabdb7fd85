' Adds signing, metadata replacement and encryption of PDF files to PdfNet. Each operation writes
' its result to a side file named after the input path plus a suffix, copies that file over the
' input only when nothing failed, and then deletes it. Signing without the time-stamp service
' reserves a Contents gap with PreClose, hashes the signed byte ranges with SHA1, signs the digest
' with SignMsg and writes the zero-padded result with Close; with the service enabled, the
' appearance is handed to TSASign.SignHashed instead. PDF/A input, detected by IsPDFADocument, is
' signed in append mode, never encrypted, and its metadata is not replaced. The methods read
' shared state such as validado, oMetaDatos, ponerMetadatoCSV and the time-stamp settings, and
' leave failure messages in m_UltimaExcepcion.
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Text
Imports iTextSharp.text.pdf
Imports Org.BouncyCastle.Asn1
Imports Org.BouncyCastle.Asn1.Cms
Imports Org.BouncyCastle.Tsp
Imports Org.BouncyCastle.Utilities.Collections
Imports Org.BouncyCastle.X509
Imports Org.BouncyCastle.Utilities
Imports obmeza.Utils
Imports System.Security
Imports System.Security.Permissions

Partial Public Class PdfNet

#Region "Propiedades Firma"
#End Region


#Region "Firma y sellado de tiempo"

    ''' <summary>
    ''' Returns True only after the signed copy has replaced the file at rutaPDF; any other outcome
    ''' returns False with the reason in m_UltimaExcepcion.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function firmarPDF(ByVal rutaPDF As String, ByVal FirmaVisible As Boolean) As Boolean
        If Not validado Then
            m_UltimaExcepcion = Excepciones(10)
            Return False
        End If

        ' Example: "C:\a\doc.pdf" gives "C:\a\doc.pdffirmado". The signature is written there
        ' first, so the input stays untouched until signing has finished.
        Dim rutaFirmada As String = rutaPDF & "firmado"

        ' The side file is created before the input is read, so every later exit relies on the
        ' outer Finally to remove it.
        Dim fos As New FileStream(rutaFirmada, FileMode.Create, FileAccess.Write)
        Try
            Dim firmaFallida As Boolean

            Dim reader As New PdfReader(rutaPDF)
            Dim esDocumentoPDFA As Boolean = IsPDFADocument(reader)
            ' Append mode, set by the last argument True, keeps the original bytes and any earlier
            ' signatures. vbNullChar keeps the document's own PDF version.
            Dim stamper As PdfStamper = PdfStamper.CreateSignature(reader, fos, vbNullChar, Nothing, True)
            ' Metadata is set here and set again below, after the CSV value may have been added to
            ' oMetaDatos.
            If Not esDocumentoPDFA AndAlso oMetaDatos.bYaInicializado Then
                stamper.MoreInfo = oMetaDatos.ObtenerInfo()
                stamper.XmpMetadata = oMetaDatos.ObtenerStream
            End If
            Dim appearance As PdfSignatureAppearance = stamper.SignatureAppearance

            Dim certificate As X509Certificate2
            Dim store As X509Store
            Try
                Try
                    store = New X509Store()
                    store.Open(OpenFlags.ReadOnly)
                    ' SeleccionarCertificado returns 0 when a certificate was picked, 1 for an
                    ' empty store and 500 for any failure, a cancelled dialog included. Any
                    ' non-zero code marks the signature as failed.
                    Dim codSeleccion As Integer = SeleccionarCertificado(certificate)

                    If codSeleccion > 0 Then firmaFallida = True
                Catch ex As System.Exception
                    m_UltimaExcepcion = ex.Message
                    ' This Return still passes through the outer Finally, which deletes the side
                    ' file.
                    Return False
                Finally
                    store.Close()
                End Try

                If Not firmaFallida Then

                    Dim textoCSV As String = String.Empty
                    ' The CSV value is computed only when it goes into the metadata or when the
                    ' custom visible text contains the $CSV$ token. In every other case it stays
                    ' empty.
                    If ponerMetadatoCSV OrElse (Me.MostrarTextoPersonalizadoFirmaVisible AndAlso Me.TextoPersonalizadoFirmaVisible.Contains("$CSV$")) Then
                        textoCSV = obtenerHashDocumentoYCertificado(certificate, rutaPDF)

                    End If


                    If Not esDocumentoPDFA Then
                        ' An empty CSV value is never added to the metadata.
                        If ponerMetadatoCSV AndAlso Not String.IsNullOrEmpty(textoCSV) Then
                            oMetaDatos.AnnadirMetaDato(C_TituloMetadatoCSV, textoCSV)
                        End If
                        If oMetaDatos.bYaInicializado Then
                            stamper.MoreInfo = oMetaDatos.ObtenerInfo
                            stamper.XmpMetadata = oMetaDatos.ObtenerStream
                        End If
                    End If

                    Dim cp As New X509CertificateParser()
                    ' The chain holds only the selected certificate, converted to BouncyCastle
                    ' form from its raw DER bytes. SignMsg later embeds the whole chain in the CMS
                    ' message itself.
                    Dim bcchain As Org.BouncyCastle.X509.X509Certificate() = New Org.BouncyCastle.X509.X509Certificate() {cp.ReadCertificate(certificate.RawData)}
                    ' No private key is given, because the signature is produced outside
                    ' iTextSharp by SignMsg and placed into the reserved Contents gap.
                    appearance.SetCrypto(Nothing, bcchain, Nothing, PdfSignatureAppearance.WincerSigned)
                    appearance.Reason = m_RazondeFirma
                    appearance.Location = m_Localizacion
                    If FirmaVisible Then
                        If FirmaVisible Then

                            If esDocumentoPDFA Then
                                'Preparar metadatos de firma visible en pdfa
                                prepararFirmaVisiblePDFA(reader, appearance)
                                ' For PDF/A, a CSV value already stored in the document's own Info
                                ' dictionary takes precedence over the computed one for the
                                ' visible text.
                                Dim oUtilMetaDatos As New CMetaDatos(reader.Info)
                                Dim valorCSVExistente As String = oUtilMetaDatos.ObtenerMetadato(C_TituloMetadatoCSV)
                                If Not valorCSVExistente = "" Then textoCSV = valorCSVExistente
                            End If

                            'Obtener el nombre del firmante
                            Dim sCN As String = iTextSharp.text.pdf.PdfPKCS7.GetSubjectFields(bcchain(0)).GetField("CN")

                            ' The visible text receives the signer's CN and textoCSV, which may be
                            ' empty when no CSV was requested.
                            realizarRectanguloFirmaVisible(appearance, sCN, textoCSV)

                        End If
                    End If

                    If Not usarServicioSelladoTiempo Then

                        ' The Adobe.PPKMS filter with the adbe.pkcs7.sha1 subfilter matches the
                        ' content written below: a CMS message that carries the SHA1 digest of the
                        ' byte ranges.
                        Dim dic As New PdfSignature(PdfName.AdobePpkms, PdfName.AdbePkcs7Sha1)
                        dic.Date = New PdfDate(appearance.SignDate)
                        dic.Name = iTextSharp.text.pdf.PdfPKCS7.GetSubjectFields(bcchain(0)).GetField("CN")
                        If Not appearance.Reason = Nothing Then
                            dic.Reason = appearance.Reason
                        End If
                        If Not appearance.Location = Nothing Then
                            dic.Location = appearance.Location
                        End If
                        appearance.CryptoDictionary = dic

                        ' The PKCS#7 blob gets 4000 bytes. In hex, each byte takes two characters,
                        ' plus the two angle brackets, so the placeholder is 4000 * 2 + 2 = 8002
                        ' characters.
                        Dim estimatedSize As Integer = 4000
                        Dim exc As New System.util.NullValueDictionary(Of PdfName, Integer)()
                        exc(PdfName.CONTENTS) = estimatedSize * 2 + 2
                        ' After PreClose the byte ranges are fixed and only the Contents gap stays
                        ' open, so no other part of the document may change from here on.
                        appearance.PreClose(exc)
                        Dim sha256 As HashAlgorithm = New SHA1CryptoServiceProvider()
                        Dim s As Stream = appearance.RangeStream

                        Dim num As Integer = 0

                        Dim buf(8191) As Byte
                        ' The range stream is read in 8192-byte blocks until Read returns 0. A
                        ' zero-length TransformFinalBlock then completes the digest.
                        num = s.Read(buf, 0, 8192)
                        While num > 0
                            sha256.TransformBlock(buf, 0, num, buf, 0)
                            num = s.Read(buf, 0, 8192)
                        End While
                        sha256.TransformFinalBlock(buf, 0, 0)
                        ' With detached False, the digest travels inside the CMS message, as the
                        ' sha1 subfilter expects.
                        Dim pk As Byte() = SignMsg(sha256.Hash, certificate, False)
                        Dim outc(estimatedSize - 1) As Byte
                        Dim dic2 As New PdfDictionary()
                        ' The signature is zero-padded to exactly 4000 bytes. A longer signature
                        ' makes Array.Copy throw, and the general Catch below turns that into a
                        ' failed signature.
                        Array.Copy(pk, 0, outc, 0, pk.Length)
                        dic2.Put(PdfName.CONTENTS, New PdfString(outc).SetHexWriting(True))
                        ' Close writes the padded hex string into the gap and completes the side
                        ' file.
                        appearance.Close(dic2)
                    Else

                        ' The time-stamp path receives the certificate, the one-element chain, the
                        ' appearance and the service URL and credentials. A WebException raised
                        ' there is reported as Excepciones(11).
                        TSASign.SignHashed(certificate, bcchain, appearance, WebSelladoTiempo, UsuarioSelladoTiempo, PasswordSelladoTiempo)

                    End If
                ElseIf Not esDocumentoPDFA AndAlso oMetaDatos.bYaInicializado Then
                    ' This branch runs only after a failed selection, so firmaFallida is already
                    ' True and the side file is never copied over the input.
                    stamper.MoreInfo = oMetaDatos.ObtenerInfo()
                    stamper.XmpMetadata = oMetaDatos.ObtenerStream
                End If
            Catch ex As System.Net.WebException
                ' A connection failure gets the fixed message 11, while any other exception keeps
                ' its own text.
                m_UltimaExcepcion = Excepciones(11)
                firmaFallida = True
            Catch ex As System.Exception
                m_UltimaExcepcion = ex.Message
                firmaFallida = True
            End Try
            If Not firmaFallida Then

                Try
                    ' The original is overwritten only once the signature has been written
                    ' completely.
                    System.IO.File.Copy(rutaFirmada, rutaPDF, True)
                Catch ex As System.Exception
                    m_UltimaExcepcion = ex.Message
                    Return False
                End Try
            Else
                Return False
            End If
        Catch ex As System.Exception
            m_UltimaExcepcion = ex.Message
            Return False
        Finally
            Try
                ' If deletion fails because fos is still open, the stream is closed and the
                ' deletion retried. A failure of the retry is ignored.
                System.IO.File.Delete(rutaFirmada)
            Catch

                Try
                    fos.Close()
                    System.IO.File.Delete(rutaFirmada)
                Catch ex As System.Exception

                End Try
            End Try
        End Try
        ' Reached only when signing and the copy both succeeded.
        Return True
    End Function
#End Region


#Region "Agnadir metadatos"

    ''' <summary>
    ''' Rewrites the document with oMetaDatos as its Info dictionary and XMP stream, adding the CSV
    ''' value first when requested. It returns True on success, and also for PDF/A, which it leaves
    ''' unchanged.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function agnadirMetadatos(ByVal rutaPDF As String,
                                     Optional ByVal certificate As X509Certificate2 = Nothing) As Boolean
        Dim fallo As Boolean = False
        Dim rutaEnEdicion As String = rutaPDF & "metadatos"
        Dim esDocumentoPDFA As Boolean = False
        Try
            ' Both Using blocks close the input and the side file before Finally copies one over
            ' the other. FileShare.None keeps the side file exclusive while it is written.
            Using readerstream As Stream = New FileStream(rutaPDF, FileMode.Open, FileAccess.Read, FileShare.Read)
                Using writerstream As Stream = New FileStream(rutaEnEdicion, FileMode.Create, FileAccess.Write,
                                                              FileShare.None)
                    Dim reader As New PdfReader(readerstream)

                    esDocumentoPDFA = IsPDFADocument(reader)

                    Dim textoCSV As String = String.Empty
                    If ponerMetadatoCSV OrElse (Me.MostrarTextoPersonalizadoFirmaVisible AndAlso Me.TextoPersonalizadoFirmaVisible.Contains("$CSV$")) Then
                        ' certificate defaults to Nothing and is passed on unchanged to the CSV
                        ' computation.
                        textoCSV = obtenerHashDocumentoYCertificado(certificate, rutaPDF)


                    End If

                    If Not esDocumentoPDFA Then
                        If ponerMetadatoCSV AndAlso Not String.IsNullOrEmpty(textoCSV) Then
                            oMetaDatos.AnnadirMetaDato(C_TituloMetadatoCSV, textoCSV)
                        End If
                        ' Unlike signing, a plain PdfStamper rewrites the whole document into
                        ' writerstream.
                        Dim stamper As New PdfStamper(reader, writerstream)
                        If oMetaDatos.bYaInicializado Then
                            Dim meta As IDictionary = oMetaDatos.ObtenerInfo
                            stamper.MoreInfo = meta
                            stamper.XmpMetadata = oMetaDatos.ObtenerStream
                        End If
                        ' Close flushes the rewritten document. Until then the side file is
                        ' incomplete.
                        stamper.Close()
                    End If
                End Using
            End Using
        Catch ex As System.Exception
            fallo = True
            m_UltimaExcepcion = ex.Message
        Finally
            Try
                ' A PDF/A run writes nothing to the side file, so that file is copied only for a
                ' non-PDF/A document with no failure.
                If Not fallo AndAlso Not esDocumentoPDFA Then
                    System.IO.File.Copy(rutaEnEdicion, rutaPDF, True)
                End If
            Catch ex As System.Exception
                fallo = True
                m_UltimaExcepcion = ex.Message
            End Try
            Try

                ' A failed deletion is ignored, because the result has already been decided.
                System.IO.File.Delete(rutaEnEdicion)
            Catch ex As System.Exception

            End Try
        End Try
        Return Not fallo
    End Function
#End Region

#Region "Encriptar PDF"
    ''' <summary>
    ''' Encrypts the document with AES-128, granting printing as the only permission, and sets the
    ''' metadata when oMetaDatos is ready. PDF/A input is left unchanged and still returns True.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function encriptarPDF(ByVal rutaPDF As String, ByVal passwordEncriptacionPropietario As String,
                                 ByVal passwordEncriptacionUsuario As String) As Boolean
        Dim fallo As Boolean = False
        Dim rutaEnEdicion As String = rutaPDF & "encriptado"
        Dim esDocumentoPDFA As Boolean = False
        Try
            Using readerstream As Stream = New FileStream(rutaPDF, FileMode.Open, FileAccess.Read, FileShare.Read)
                Using writerstream As Stream = New FileStream(rutaEnEdicion, FileMode.Create, FileAccess.Write,
                                                              FileShare.None)
                    ' The owner password lets an already encrypted input be opened. Passwords are
                    ' converted to ASCII bytes, so characters outside ASCII are lost.
                    Dim reader As New PdfReader(readerstream, System.Text.Encoding.ASCII.GetBytes(passwordEncriptacionPropietario))

                    esDocumentoPDFA = IsPDFADocument(reader)

                    If Not esDocumentoPDFA Then

                        Dim stamper As New PdfStamper(reader, writerstream)

                        ' The user password comes first and the owner password second, and the
                        ' same owner password is used for reading and for the new encryption.
                        stamper.SetEncryption(System.Text.Encoding.ASCII.GetBytes(passwordEncriptacionUsuario),
                                              System.Text.Encoding.ASCII.GetBytes(passwordEncriptacionPropietario),
                                              PdfWriter.AllowPrinting,
                                              PdfWriter.ENCRYPTION_AES_128)
                        If oMetaDatos.bYaInicializado Then
                            Dim meta As IDictionary = oMetaDatos.ObtenerInfo
                            stamper.MoreInfo = meta
                            stamper.XmpMetadata = oMetaDatos.ObtenerStream
                        End If
                        stamper.Close()
                    End If
                End Using
            End Using
        Catch ex As System.Exception
            fallo = True
            m_UltimaExcepcion = ex.Message
        Finally
            Try
                If Not fallo AndAlso Not esDocumentoPDFA Then
                    System.IO.File.Copy(rutaEnEdicion, rutaPDF, True)
                End If
            Catch ex As System.Exception
                fallo = True
                m_UltimaExcepcion = ex.Message
            End Try
            Try

                System.IO.File.Delete(rutaEnEdicion)
            Catch ex As System.Exception

            End Try
        End Try
        Return Not fallo
    End Function

#End Region

#Region "Firmar y encriptar"
    ''' <summary>
    ''' Works like firmarPDF, except that non-PDF/A output is also encrypted with AES-128 and the
    ''' input is opened with the owner password.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function firmarYEncriptarPDF(ByVal rutaPDF As String, ByVal FirmaVisible As Boolean, ByVal passwordEncriptacionPropietario As String, ByVal passwordEncriptacionUsuario As String) As Boolean
        If Not validado Then
            m_UltimaExcepcion = Excepciones(10)
            Return False
        End If
        Dim rutaFirmada As String = rutaPDF & "firmado"

        Dim fos As New FileStream(rutaFirmada, FileMode.Create, FileAccess.Write)
        Try
            Dim firmaFallida As Boolean
            ' An input that is already encrypted needs its owner password here, sent as ASCII
            ' bytes.
            Dim reader As New PdfReader(rutaPDF, System.Text.Encoding.ASCII.GetBytes(passwordEncriptacionPropietario))
            Dim esDocumentoPDFA As Boolean = IsPDFADocument(reader)

            Dim stamper As PdfStamper
            ' PDF/A is signed in append mode and never encrypted. Any other document is rewritten
            ' in full and encrypted before the signature is added.
            If esDocumentoPDFA Then
                stamper = iTextSharp.text.pdf.PdfStamper.CreateSignature(reader, fos, vbNullChar, Nothing, True)
            Else

                stamper = iTextSharp.text.pdf.PdfStamper.CreateSignature(reader, fos, vbNullChar, Nothing, False)
                stamper.SetEncryption(System.Text.Encoding.ASCII.GetBytes(passwordEncriptacionUsuario),
                                      System.Text.Encoding.ASCII.GetBytes(passwordEncriptacionPropietario),
                                      PdfWriter.AllowPrinting,
                                      PdfWriter.ENCRYPTION_AES_128)
            End If

            If Not esDocumentoPDFA AndAlso oMetaDatos.bYaInicializado Then
                stamper.MoreInfo = oMetaDatos.ObtenerInfo()
                stamper.XmpMetadata = oMetaDatos.ObtenerStream
            End If

            Dim appearance As PdfSignatureAppearance = stamper.SignatureAppearance

            Dim certificate As X509Certificate2
            Dim store As X509Store
            Try
                Try
                    store = New X509Store()
                    store.Open(OpenFlags.ReadOnly)
                    ' Same selection codes as in firmarPDF: any non-zero code stops the signing.
                    Dim codSeleccion As Integer = SeleccionarCertificado(certificate)

                    If codSeleccion > 0 Then firmaFallida = True
                Catch ex As System.Exception
                    m_UltimaExcepcion = ex.Message
                    Return False
                Finally
                    store.Close()
                End Try

                If Not firmaFallida Then

                    Dim textoCSV As String = String.Empty
                    If ponerMetadatoCSV OrElse (Me.MostrarTextoPersonalizadoFirmaVisible AndAlso Me.TextoPersonalizadoFirmaVisible.Contains("$CSV$")) Then
                        ' The CSV hash is taken from the file on disk at rutaPDF, not from the
                        ' encrypted output.
                        textoCSV = obtenerHashDocumentoYCertificado(certificate, rutaPDF)
                    End If


                    If Not esDocumentoPDFA Then
                        If ponerMetadatoCSV AndAlso Not String.IsNullOrEmpty(textoCSV) Then
                            oMetaDatos.AnnadirMetaDato(C_TituloMetadatoCSV, textoCSV)
                        End If
                        If oMetaDatos.bYaInicializado Then
                            stamper.MoreInfo = oMetaDatos.ObtenerInfo
                            stamper.XmpMetadata = oMetaDatos.ObtenerStream
                        End If
                    End If

                    Dim cp As New X509CertificateParser()
                    Dim bcchain As Org.BouncyCastle.X509.X509Certificate() = New Org.BouncyCastle.X509.X509Certificate() {cp.ReadCertificate(certificate.RawData)}
                    ' The appearance carries only the certificate, and the signature itself comes
                    ' from SignMsg below.
                    appearance.SetCrypto(Nothing, bcchain, Nothing, PdfSignatureAppearance.WincerSigned)
                    appearance.Reason = m_RazondeFirma
                    appearance.Location = m_Localizacion
                    If FirmaVisible Then
                        If FirmaVisible Then

                            If esDocumentoPDFA Then
                                'Preparar metadatos de firma visible en pdfa
                                prepararFirmaVisiblePDFA(reader, appearance)
                                Dim oUtilMetaDatos As New CMetaDatos(reader.Info)
                                Dim valorCSVExistente As String = oUtilMetaDatos.ObtenerMetadato(C_TituloMetadatoCSV)
                                If Not valorCSVExistente = "" Then textoCSV = valorCSVExistente
                            End If

                            'Obtener el nombre del firmante
                            Dim sCN As String = iTextSharp.text.pdf.PdfPKCS7.GetSubjectFields(bcchain(0)).GetField("CN")


                            realizarRectanguloFirmaVisible(appearance, sCN, textoCSV)


                        End If
                    End If

                    If Not usarServicioSelladoTiempo Then
                        Dim dic As New PdfSignature(PdfName.AdobePpkms, PdfName.AdbePkcs7Sha1)
                        dic.Date = New PdfDate(appearance.SignDate)
                        dic.Name = iTextSharp.text.pdf.PdfPKCS7.GetSubjectFields(bcchain(0)).GetField("CN")
                        If Not appearance.Reason = Nothing Then
                            dic.Reason = appearance.Reason
                        End If
                        If Not appearance.Location = Nothing Then
                            dic.Location = appearance.Location
                        End If
                        appearance.CryptoDictionary = dic

                        Dim estimatedSize As Integer = 4000
                        Dim exc As New System.util.NullValueDictionary(Of PdfName, Integer)()
                        ' Same reservation as in firmarPDF: 8002 hex characters for a 4000-byte
                        ' signature.
                        exc(PdfName.CONTENTS) = estimatedSize * 2 + 2
                        appearance.PreClose(exc)
                        Dim sha256 As HashAlgorithm = New System.Security.Cryptography.SHA1CryptoServiceProvider()
                        Dim s As Stream = appearance.RangeStream

                        Dim num As Integer = 0

                        Dim buf(8191) As Byte
                        num = s.Read(buf, 0, 8192)
                        While num > 0
                            sha256.TransformBlock(buf, 0, num, buf, 0)
                            num = s.Read(buf, 0, 8192)
                        End While
                        sha256.TransformFinalBlock(buf, 0, 0)
                        ' The signing key stays in the Windows store certificate, and SignMsg may
                        ' prompt the user for it.
                        Dim pk As Byte() = SignMsg(sha256.Hash, certificate, False)
                        Dim outc(estimatedSize - 1) As Byte
                        Dim dic2 As New PdfDictionary()
                        ' Zero padding keeps the hex string exactly the size reserved by PreClose.
                        Array.Copy(pk, 0, outc, 0, pk.Length)
                        dic2.Put(PdfName.CONTENTS, New PdfString(outc).SetHexWriting(True))
                        appearance.Close(dic2)
                    Else
                        ' With the time-stamp service, the external signer receives the same
                        ' appearance after the metadata and visible text have been set.
                        TSASign.SignHashed(certificate, bcchain, appearance, WebSelladoTiempo, UsuarioSelladoTiempo, PasswordSelladoTiempo)
                    End If
                ElseIf Not esDocumentoPDFA AndAlso oMetaDatos.bYaInicializado Then
                    stamper.MoreInfo = oMetaDatos.ObtenerInfo()
                    stamper.XmpMetadata = oMetaDatos.ObtenerStream
                End If
            Catch ex As System.Net.WebException
                ' Time-stamp connection failures map to message 11, and the side file is not
                ' copied.
                m_UltimaExcepcion = Excepciones(11)
                firmaFallida = True
            Catch ex As System.Exception
                m_UltimaExcepcion = ex.Message
                firmaFallida = True
            End Try
            If Not firmaFallida Then

                Try
                    ' Overwrites the input with the signed, and possibly encrypted, output.
                    System.IO.File.Copy(rutaFirmada, rutaPDF, True)
                Catch ex As System.Exception
                    m_UltimaExcepcion = ex.Message
                    Return False
                End Try
            Else
                Return False
            End If
        Catch ex As System.Exception
            Return False
        Finally
            Try
                ' Same cleanup as in firmarPDF: close fos and retry the deletion if the first
                ' attempt fails.
                System.IO.File.Delete(rutaFirmada)
            Catch

                Try
                    fos.Close()
                    System.IO.File.Delete(rutaFirmada)
                Catch ex As System.Exception

                End Try
            End Try
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns the Integer code of the file- or serial-number-based overload, with no visible
    ''' signature and no input stream.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function firmarYEncriptarPDF(ByVal rutaPDF As String, ByVal rutaCertificado As String, ByVal Password As String, ByVal passwordEncriptacionPropietario As String, ByVal passwordEncriptacionUsuario As String) As Integer
        Return firmarYEncriptarPDF(rutaPDF, rutaCertificado, Password, False, passwordEncriptacionPropietario, passwordEncriptacionUsuario)
    End Function
#End Region

End Class
