' Obtains timestamp tokens from a timestamp authority over HTTP. Both public overloads read the
' user, password and server URL from shared configuration and pass a hash to getTSResponse. The
' first overload takes the hash as given, and the second computes a SHA-1 hash of an XML element's
' markup. getTSResponse builds a request with a random nonce, posts it, reads the reply and
' validates it against the request. A successful reply becomes a CSelloTiempo, and any failure
' yields Nothing.
Imports System.Security
Imports System.IO
Imports Org.BouncyCastle.Tsp
Imports Org.BouncyCastle.Asn1.Tsp
Imports Org.BouncyCastle.X509
Imports Org.BouncyCastle.Asn1
Imports Org.BouncyCastle.Asn1.X509
Imports Org.BouncyCastle.Math
Imports Org.BouncyCastle.Asn1.Cms

Friend Class CTimeStamp
    ''' <summary>
    ''' Immutable result holding the authority's generation time and the Base64 form of the encoded
    ''' token.
    ''' </summary>
    Friend Class CSelloTiempo
        Private ReadOnly m_Fecha As Date
        Private ReadOnly m_B64_TimeStampToken As String

        Public ReadOnly Property Fecha As Date
            Get
                Return m_Fecha
            End Get
        End Property

        Public ReadOnly Property B64_TimeStampToken As String
            Get
                Return m_B64_TimeStampToken
            End Get
        End Property

        Friend Sub New(fecha As Date, b64_tst As String)
            m_Fecha = fecha
            m_B64_TimeStampToken = b64_tst
        End Sub
    End Class

    ''' <summary>
    ''' The request labels the hash as SHA-1, so the bytes passed here should be a SHA-1 digest.
    ''' </summary>
    Public Shared Function obtenerSellodeTiempo(HashBytes As Byte()) As CSelloTiempo
        Dim user As String = ""
        Dim password As String = ""

        ' The password is only read when a user is set, so a password without a user is ignored
        ' and no credentials are sent.
        If Not String.IsNullOrEmpty(DLLCOM.CUserFact.m_Configuracion.UserSelladoTiempo) Then
            user = DLLCOM.CUserFact.m_Configuracion.UserSelladoTiempo
            If Not String.IsNullOrEmpty(DLLCOM.CUserFact.m_Configuracion.PasSelladoTiempo) Then password = DLLCOM.CUserFact.m_Configuracion.PasSelladoTiempo
        End If

        Dim tsr As TimeStampResponse = getTSResponse(HashBytes, user, password, DLLCOM.CUserFact.m_Configuracion.WebSelladoTiempo)

        If tsr IsNot Nothing Then
            ' GenTime is the time stamped by the authority, not the local clock.
            Return New CSelloTiempo(tsr.TimeStampToken.TimeStampInfo.GenTime, Convert.ToBase64String(tsr.TimeStampToken.GetEncoded))
        Else
            Return Nothing
        End If


    End Function

    Public Shared Function obtenerSellodeTiempo(mensaje As Xml.XmlElement) As CSelloTiempo

        Dim user As String = ""
        Dim password As String = ""

        If Not String.IsNullOrEmpty(DLLCOM.CUserFact.m_Configuracion.UserSelladoTiempo) Then
            user = DLLCOM.CUserFact.m_Configuracion.UserSelladoTiempo
            If Not String.IsNullOrEmpty(DLLCOM.CUserFact.m_Configuracion.PasSelladoTiempo) Then password = DLLCOM.CUserFact.m_Configuracion.PasSelladoTiempo
        End If

        ' The hash covers the exact OuterXml text, so any change in attribute order or whitespace
        ' gives a different hash and a different token.
        Dim tsr As TimeStampResponse = getTSResponse(GartaRia.CalcularValoresHash.HashString_B(mensaje.OuterXml, GartaRia.CalcularValoresHash.Algorithm.SHA1), user, password, DLLCOM.CUserFact.m_Configuracion.WebSelladoTiempo)

        If tsr IsNot Nothing Then
            Return New CSelloTiempo(tsr.TimeStampToken.TimeStampInfo.GenTime, Convert.ToBase64String(tsr.TimeStampToken.GetEncoded))
        Else
            Return Nothing
        End If

    End Function

    Private Shared Function getTSResponse(hash() As Byte, user As String, password As String, serverTimestamp As String) As TimeStampResponse
        Dim encoded() As Byte = Nothing
        Dim tsResp As TimeStampResponse = Nothing

        Try
            ' Assigning this shared callback affects every later HTTPS connection in the process,
            ' not just this request.
            System.Net.ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf RemoteCertificateValidationCB)


            Dim cred As Net.NetworkCredential = Nothing
            If Not String.IsNullOrEmpty(user) Then
                If Not String.IsNullOrEmpty(password) Then
                    cred = New Net.NetworkCredential(user, password)
                Else
                    ' A user with an empty password still gets a credential, with an empty
                    ' password.
                    cred = New Net.NetworkCredential(user, "")
                End If
            End If

            Dim Url As New System.Uri(serverTimestamp)
            Dim tsaReq As System.Net.HttpWebRequest = System.Net.WebRequest.Create(Url)

            tsaReq.ContentType = "application/timestamp-query"
            tsaReq.Method = "POST"
            If Not String.IsNullOrEmpty(user) Then tsaReq.Credentials = cred

            Dim reqStream As Stream = tsaReq.GetRequestStream()

            Dim tsrGenerator As TimeStampRequestGenerator = New TimeStampRequestGenerator()
            ' Asks the authority to include its signing certificate in the token.
            tsrGenerator.SetCertReq(True)
            tsrGenerator.SetReqPolicy("0.4.0.2023.1.1")

            ' A 64-bit random nonce that the reply must echo, so Validate can reject a reply that
            ' does not belong to this request.
            Dim nonce As BigInteger = New BigInteger(64, New Org.BouncyCastle.Security.SecureRandom())
            Dim tsRequest As TimeStampRequest = tsrGenerator.Generate(X509ObjectIdentifiers.IdSha1.Id, hash, nonce)

            Dim requestBytes() As Byte = tsRequest.GetEncoded()
            reqStream.Write(requestBytes, 0, requestBytes.Length)
            reqStream.Close()

            Using tsaResp As System.Net.WebResponse = tsaReq.GetResponse()
            Dim respStream As Stream = tsaResp.GetResponseStream()

            Dim output As Stream = New MemoryStream()
            ' In VB the bound is the upper index, so this buffer holds 1025 bytes.
            Dim buffer() As Byte = New Byte(1024) {}
            Dim bytesRead As Integer = respStream.Read(buffer, 0, buffer.Length)
            Do While (bytesRead > 0)
                output.Write(buffer, 0, bytesRead)
                bytesRead = respStream.Read(buffer, 0, buffer.Length)
            Loop
            encoded = CType(output, MemoryStream).ToArray()
            End Using

            tsResp = New TimeStampResponse(encoded)
            ' Throws when the reply does not match the request, for example a different nonce or
            ' hash. The Catch below turns that into Nothing.
            tsResp.Validate(tsRequest)
            ' A reply without a token, such as a rejection, is treated as failure.
            If tsResp.TimeStampToken Is Nothing Then Return Nothing

            Return tsResp
        Catch ex As Exception
            ' Errors are only written to the console and swallowed, so callers see just Nothing.
            Console.WriteLine("Exception " + ex.ToString)
        End Try
        Return Nothing
    End Function

    Private Shared Function RemoteCertificateValidationCB(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        ' Accepts the server certificate only when there are no SSL policy errors at all.
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function
End Class
