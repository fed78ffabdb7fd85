' Signs a PDF with a Windows certificate as a detached CAdES signature that carries an RFC 3161
' time-stamp token. The public SignHashed overload wraps the certificate as a one-element
' BouncyCastle chain and opens an appending stamper on the output file. It then hands the
' appearance to the other SignHashed, which reserves the Contents space, collects the signed byte
' ranges and calls SignMsg. SignMsg signs the ranges with SignedCms, then for each signer fetches
' a token over the signature value through X509Utils.GetTimestampToken and GetTimeStampResponse
' and attaches it. The container is padded into the reserved space and written by Close.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates
Imports itextsharp.text.pdf
Imports Org.BouncyCastle.Asn1
Imports Org.BouncyCastle.Asn1.Cms
Imports Org.BouncyCastle.Cms
Imports Org.BouncyCastle.Math
Imports Org.BouncyCastle.Tsp
Imports Org.BouncyCastle.X509

Public Class TSASign

    ''' <summary>
    ''' OID of id-aa-timeStampToken, the unsigned attribute under which each signer's TSA token is
    ''' stored.
    ''' </summary>
    Const ID_TIME_STAMP_TOKEN As String = "1.2.840.113549.1.9.16.2.14"

    ''' <summary>
    ''' Opens the stamper in signature mode on a newly created or truncated file; with append True
    ''' the original revision is kept and the signature is added as an incremental update. The file
    ''' stream stays open until the appearance is closed.
    ''' </summary>
    Private Shared Function CreateSignatureAppearance(ByVal reader As PdfReader, ByVal signedFileName As String, ByVal append As Boolean) As PdfSignatureAppearance
        Dim stamper As PdfStamper

        stamper = PdfStamper.CreateSignature(reader, New FileStream(signedFileName, FileMode.Create), ControlChars.NullChar, Nothing, append)

        Return stamper.SignatureAppearance

    End Function

    ''' <summary>
    ''' Expects an appearance on which SetCrypto has run and a chain whose first certificate
    ''' supplies the signer name; PreClose must come before Close.
    ''' </summary>
    Public Shared Sub SignHashed(ByVal card As X509Certificate2, ByVal chain As Org.BouncyCastle.X509.X509Certificate(), ByVal sap As PdfSignatureAppearance, TsaServerUrl As String, TsaServerUser As String, TsaServerPassword As String)

        Dim dic As New PdfSignature(PdfName.AdobePpklite, New PdfName("ETSI.CAdES.detached"))
        dic.Date = New PdfDate(sap.SignDate)
        dic.Name = PdfPKCS7.GetSubjectFields(chain(0)).GetField("CN")

        If sap.Reason IsNot Nothing Then
            dic.Reason = sap.Reason
        End If
        If sap.Location IsNot Nothing Then
            dic.Location = sap.Location
        End If

        sap.CryptoDictionary = dic
        ' Bytes reserved for the CMS container, which must hold the signature, the signer
        ' certificate and the embedded time-stamp token.
        Dim contentEstimated As Integer = 16384

        'Preserve space for the signature
        Dim exc As New System.util.NullValueDictionary(Of PdfName, Integer)()
        ' Hex writing doubles the byte count, plus two for the angle brackets: 16384 bytes give
        ' 32770 characters.
        exc(PdfName.CONTENTS) = contentEstimated * 2 + 2
        ' Fixes the byte ranges around the reserved hole; RangeStream can only be read after this
        ' call.
        sap.PreClose(exc)

        'Create the signature
        Dim hasher As System.Security.Cryptography.HashAlgorithm = New SHA256CryptoServiceProvider()
        Dim s As Stream = sap.RangeStream
        Dim n As Integer = 0
        Dim buff As Byte() = New Byte(8191) {}
        ' Keeps a full copy of the ranges because SignMsg signs the whole content, not a digest.
        Dim rangos As New MemoryStream()
        n = s.Read(buff, 0, 8192)

        While n > 0
            hasher.TransformBlock(buff, 0, n, buff, 0)
            rangos.Write(buff, 0, n)
            n = s.Read(buff, 0, 8192)
        End While

        hasher.TransformFinalBlock(buff, 0, 0)

        ' The byte ranges are signed as detached content, as ETSI.CAdES.detached requires.
        Dim signedData1 As Byte() = SignMsg(rangos.ToArray(), card, True, TsaServerUrl, TsaServerUser, TsaServerPassword)

        ' Zero-filled to the reserved size, so the hex string is always 32770 characters whatever
        ' the real signature length; a container over 16384 bytes makes Array.Copy throw before
        ' Close.
        Dim paddedSig As Byte() = New Byte(contentEstimated - 1) {}

        Dim pdfObject As New PdfDictionary()
        System.Array.Copy(signedData1, 0, paddedSig, 0, signedData1.Length)
        pdfObject.Put(PdfName.CONTENTS, New PdfString(paddedSig).SetHexWriting(True))

        'Add the signature to the document
        sap.Close(pdfObject)
    End Sub


    ''' <summary>
    ''' SignedCms computes the signature with only the end certificate included; the result is
    ''' re-read with BouncyCastle because the token can only be added once the signature value
    ''' exists.
    ''' </summary>
    Public Shared Function SignMsg(ByVal msg As Byte(), ByVal signerCert As X509Certificate2, ByVal detached As Boolean, TsaServerUrl As String, TsaServerUser As String, TsaServerPassword As String) As Byte()


        Dim s As New System.Security.Cryptography.Pkcs.ContentInfo(msg)
        Dim sc As New SignedCms(s, detached)
        Dim signerParams As New CmsSigner(signerCert)

        signerParams.IncludeOption = X509IncludeOption.EndCertOnly

        ' Silent False lets Windows show a prompt, such as a PIN dialog for a smart card key.
        sc.ComputeSignature(signerParams, False)

        Dim sPkcs7 As Byte() = sc.Encode()

        Dim signedData = New CmsSignedData(sPkcs7)

        'New Arraylist for added SignerInfo
        Dim newSigners As New List(Of SignerInformation)()

        'Loop for each SIgnerInfo in cmsSignedData
        For Each signer As SignerInformation In signedData.GetSignerInfos().GetSigners()

            'Get the string signature from signeInfo.
            Dim SignedSignature As Byte() = signer.GetSignature()

            ' The token covers a SHA-256 digest of the signature value, so a 256-byte RSA
            ' signature is sent as a 32-byte hash.
            Dim OtherHash As Byte() = New SHA256CryptoServiceProvider().ComputeHash(SignedSignature)

            'Search for a TimeStamp web in internet
            Dim TSAResponse As Byte() = X509Utils.GetTimestampToken(TsaServerUrl, TsaServerUser, TsaServerPassword, OtherHash)

            'Create the unsigned attribute
            Dim unsignedAttributes As New Dictionary(Of DerObjectIdentifier, Object)()

            Dim timestamp As Byte() = TSAResponse

            Dim asn1Timestamp As Asn1Object = New Asn1InputStream(timestamp).ReadObject()

            Dim unsignedAtt As New DerSet(asn1Timestamp)

            Dim atributoSello As New Org.BouncyCastle.Asn1.Cms.Attribute(New DerObjectIdentifier(ID_TIME_STAMP_TOKEN), unsignedAtt)

            ' The table holds only this attribute, so ReplaceUnsignedAttributes drops any unsigned
            ' attributes the signer already had.
            unsignedAttributes.Add(atributoSello.AttrType, atributoSello)

            Dim attributeSigner As New AttributeTable(unsignedAttributes)

            newSigners.Add(SignerInformation.ReplaceUnsignedAttributes(signer, attributeSigner))

        Next

        Dim newSignersStore As New SignerInformationStore(newSigners)

        Return CmsSignedData.ReplaceSigners(signedData, newSignersStore).GetEncoded()

    End Function

    ''' <summary>
    ''' Posts an RFC 3161 request for the hash with Basic credentials and returns the whole
    ''' response, status included. The nonce is the current UTC tick count, and SetCertReq asks the
    ''' TSA to include its certificate. Validate throws if the response does not match this request.
    ''' </summary>
    Public Shared Function GetTimeStampResponse(ByVal hash As Byte(), ByVal serverTimestampURL As String, ByVal user As String, ByVal password As String) As Byte()

        Dim uriServidor As New Uri(serverTimestampURL)


        Dim request As HttpWebRequest = DirectCast(WebRequest.Create(uriServidor), HttpWebRequest)
        request.ContentType = "application/timestamp-query"
        request.Method = "POST"
        Dim credenciales As New CredentialCache()
        credenciales.Add(uriServidor, "Basic", New NetworkCredential(user, password))

        request.Credentials = credenciales
        Dim reqStream As Stream = request.GetRequestStream()

        'Create TSP (Timestamp protocol), request by help of BouncyCastle classes
        Dim tspGenerator As New TimeStampRequestGenerator()
        'It ask for certificate
        tspGenerator.SetCertReq(True)

        'Request a timestamp of the hash
        Dim tspRequest As TimeStampRequest = tspGenerator.Generate(TspAlgorithms.Sha256, hash, BigInteger.ValueOf(DateTime.UtcNow.Ticks))
        Dim tspEncoded As Byte() = tspRequest.GetEncoded()

        'Write to the request SPT bytes
        reqStream.Write(tspEncoded, 0, tspEncoded.Length)
        reqStream.Close()

        'Get the response
        Dim response As WebResponse = request.GetResponse()
        Dim respStream As Stream = New BufferedStream(response.GetResponseStream())

        'Create the TSP
        Dim tspResp As New TimeStampResponse(respStream)
        ' Closed only after TimeStampResponse has parsed the stream.
        response.Close()
        tspResp.Validate(tspRequest)

        'Get the CMS container with the certificate and encode it
        tspResp.TimeStampToken.ToCmsSignedData().GetEncoded()

        Return tspResp.GetEncoded()

    End Function

    ''' <summary>
    ''' The chain holds just the card's own certificate, and SetCrypto gets no private key because
    ''' signing is done by SignMsg through the X509Certificate2.
    ''' </summary>
    Public Shared Sub SignHashed(ByVal card As X509Certificate2, ByVal reader As PdfReader, ByVal signedFileName As String, ByVal reason As String, ByVal location As String, TsaServerUrl As String, TsaServerUser As String, TsaServerPassword As String)
        Dim certParser As New X509CertificateParser()
        Dim chain As Org.BouncyCastle.X509.X509Certificate() = New Org.BouncyCastle.X509.X509Certificate() {certParser.ReadCertificate(card.RawData)}
        Dim sap As PdfSignatureAppearance = CreateSignatureAppearance(reader, signedFileName, True)
        sap.SetCrypto(Nothing, chain, Nothing, PdfSignatureAppearance.WincerSigned)
        sap.Reason = reason
        sap.Location = location

        SignHashed(card, chain, sap, TsaServerUrl, TsaServerUser, TsaServerPassword)

    End Sub

End Class

''' <summary>
''' Time-stamp helpers used by TSASign.SignMsg.
''' </summary>
Public Class X509Utils
    ''' <summary>
    ''' Asks the time-stamp authority for a token over the hash and returns the token (DER), without the response status.
    ''' </summary>
    Public Shared Function GetTimestampToken(ByVal serverTimestampURL As String, ByVal user As String, ByVal password As String, ByVal hash As Byte()) As Byte()
        Return New TimeStampResponse(TSASign.GetTimeStampResponse(hash, serverTimestampURL, user, password)).TimeStampToken.GetEncoded()
    End Function
End Class
