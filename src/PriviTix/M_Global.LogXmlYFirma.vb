' Writes entries to an XML event log and, when a certificate is configured, signs each one. The
' file also holds the certificate, signing, time-stamp and small user-interface helpers that
' logging uses. XmlLog takes a cross-process flag-file lock and appends a LOG element with an Id.
' It then gets the certificate through Certificado, signs the element with FirmarXML, and saves
' only after VerificarXML accepts the signature. FirmarXML's clock path can call
' SincronizarConROA, which may call XmlLog again on the same thread; the thread-static flag and
' queue turn that nested call into a deferred write. The other helpers show warnings and zoom or
' marquee forms, test connectivity, look up a supplier name and compute two check digits.
Imports System.Drawing.Printing
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Threading
Imports System.Xml
Imports PriviTix.DLLCOM
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Linq.Expressions
Imports System.Reflection.Emit
Imports System.Text
Imports System.CodeDom
Imports System.Security.AccessControl
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports System.Linq
Imports System.IO.Compression
Imports System.Reflection
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Security.Cryptography.X509Certificates
Imports System
Imports System.Collections.Generic

Partial Module M_Global

    ''' <summary>
    ''' True while this thread holds the log lock. It is per thread, so a nested call on the same
    ''' thread is queued rather than retrying a flag file this thread already holds open
    ''' exclusively, which would never succeed.
    ''' </summary>
    <ThreadStatic> Private xmlLogEnCurso As Boolean
    ''' <summary>
    ''' Arguments of nested calls, each stored as tipo, usuario, general and selladoTiempo in that
    ''' order, and replayed and cleared in the Finally block.
    ''' </summary>
    <ThreadStatic> Private xmlLogPendientes As List(Of String())

    Friend Sub XmlLog(tipo As String, usuario As String, general As String, selladoTiempo As String)
        Dim flgInUse As Boolean
        Dim fi As FileStream

        ' A call made on this thread while it already holds the lock is queued and written once
        ' the lock is released.
        If xmlLogEnCurso Then
            If xmlLogPendientes Is Nothing Then xmlLogPendientes = New List(Of String())
            xmlLogPendientes.Add(New String() {tipo, usuario, general, selladoTiempo})
            Exit Sub
        End If

        ' The flag file opened with FileShare.None works as a lock across processes. An
        ' IOException means another writer holds it, so this retries with no delay and no limit.
        ' A missing folder or any other error gives up without writing anything.
        Do
            Try
                ' FileMode.Create makes or empties the flag file. Only its open exclusive handle
                ' matters, not its contents.
                fi = File.Open(Path.Combine(DirectorioConfiguracionUsuario(), C_Flag_ArchivoLogXML), FileMode.Create, FileAccess.ReadWrite, FileShare.None)
                flgInUse = False
            Catch ex As DirectoryNotFoundException
                CUserFact.MensajesError = ex.Message
                Exit Sub
            Catch ex As IOException
                flgInUse = True
            Catch ex As Exception
                CUserFact.MensajesError = ex.Message
                Exit Sub
            End Try
        Loop While flgInUse
        ' Set only once the lock is held, so any XmlLog reached from the signing steps below is
        ' queued.
        xmlLogEnCurso = True

        ' Every exit from here on runs the Finally block that releases the lock and replays queued
        ' calls, including the Exit Sub lines after message boxes.
        Try
            Dim ArchivoLogXML As String = IO.Path.Combine(DirectorioConfiguracionUsuario(), C_ArchivoLogXML)
            Try
                ' Rolls the log over past 2 * 2^20 = 2,097,152 bytes by renaming it with a
                ' timestamp, so the steps below start a new file from the template. When the log
                ' does not exist yet, Length throws and the empty Catch lets the write go on.
                If New FileInfo(ArchivoLogXML).Length > 2 ^ 20 * 2 Then
                    File.Move(ArchivoLogXML, IO.Path.Combine(IO.Path.GetDirectoryName(ArchivoLogXML), "RegistroSucesos - " & Format(Now, "yyyyMMddHHmmss") & ".xml"))
                End If
            Catch
            End Try
            Dim xmlDoc As New XmlDocument

            If File.Exists(ArchivoLogXML) Then
                xmlDoc.Load(ArchivoLogXML)
            Else
                ' A new log starts from the embedded template, whose root element receives every
                ' LOG entry and signature.
                xmlDoc.LoadXml(My.Resources.modLogs)
            End If

            ' Every entry gets the same five children. USUARIO and SELLADO_TIEMPO stay empty when
            ' their arguments are null or empty.
            Dim nivelA As XmlNode = xmlDoc.CreateElement("LOG")

            nivelA.AppendChild(xmlDoc.CreateElement(C_TIPO))
            nivelA.AppendChild(xmlDoc.CreateElement("USUARIO"))
            nivelA.AppendChild(xmlDoc.CreateElement("FECHA"))
            nivelA.AppendChild(xmlDoc.CreateElement("SELLADO_TIEMPO"))
            nivelA.AppendChild(xmlDoc.CreateElement("GENERAL"))

            nivelA(C_TIPO).InnerText = tipo

            If Not String.IsNullOrEmpty(usuario) Then
                nivelA("USUARIO").InnerText = usuario
            End If

            ' Hour and minute are padded. The offset is taken from the local time zone.
            nivelA("FECHA").InnerText = Format(Now, "yyyy-MM-ddTHH:mm:ss.fffzzz")

            If Not String.IsNullOrEmpty(selladoTiempo) Then
                nivelA("SELLADO_TIEMPO").InnerText = selladoTiempo
            End If

            nivelA("GENERAL").InnerText = general

            ' This Id is both the LOG element's Id and the signature's Reference URI (#Id), and
            ' VerificarXML looks the signature up by it. Hour and minute are padded, so
            ' 9:05:07.123 gives a time part of "T090507123". Two calls in the same millisecond get
            ' the same Id.
            Dim stTime As String = Format(Now, "yyyyMMddTHHmmssfff")

            nivelA.Attributes.Append(xmlDoc.CreateAttribute("Id"))
            nivelA.Attributes("Id").Value = stTime
            ' The entry joins the document before signing, because FirmarXML resolves the #Id
            ' reference inside this document.
            xmlDoc.DocumentElement.AppendChild(nivelA)


            ' Without a configured certificate the entry is saved unsigned. With one, failing to
            ' get the certificate or its private key shows a message and leaves the new entry
            ' unsaved.
            If VerificarExisteCertificado() Then
                Dim x509 As X509Certificate2
                Dim Key As RSA
                Try
                    x509 = Certificado()
                    If x509 Is Nothing Then
                        MessageBox.Show("No se ha localizado el certificado en el sistema")
                        Exit Sub
                    End If
                Catch EX As Exception
                    MessageBox.Show(EX.Message)
                    Exit Sub
                End Try

                Try
                    ' PrivateKey is Nothing for a certificate without a private key; FirmarXML
                    ' then throws ArgumentException, which the Catch below logs.
                    Key = x509.PrivateKey
                Catch EX As Exception
                    MessageBox.Show(EX.Message)
                    Exit Sub
                End Try

                ' The certificate subject replaces any usuario passed in, so a signed entry names
                ' its signer.
                nivelA("USUARIO").InnerText = x509.Subject

                Try

                    Dim nodoFirma As XmlNode = FirmarXML(xmlDoc, Key, x509, stTime, True)
                    ' ImportNode makes the element from FirmarXML belong to xmlDoc; it is then
                    ' appended at the root, after the entry it signs.
                    xmlDoc.DocumentElement.AppendChild(xmlDoc.ImportNode(nodoFirma, True))

                    ' The document is saved only when the new signature checks out. On failure the
                    ' entry is dropped and only text lines go to the plain log.
                    If VerificarXML(xmlDoc, stTime, Key) Then
                        xmlDoc.Save(ArchivoLogXML)
                    Else
                        Log("------------------------------------------------")
                        Log("No se ha podido verificar la firma ")
                        Log("------------------------------------------------")
                    End If
                Catch ex As Exception
                    Log(ex)
                    CUserFact.MensajesError = ex.Message
                    Exit Sub
                End Try
            Else
                xmlDoc.Save(ArchivoLogXML)
            End If
        Catch ex As Exception
            Log(ex)
            CUserFact.MensajesError = ex.Message
            Exit Sub
        Finally
            ' Cleared before the replay below, so each queued call takes the lock itself instead
            ' of being queued again.
            xmlLogEnCurso = False
            ' Closing the handle and deleting the flag file lets writers waiting in other
            ' processes open it. A failed delete is ignored, since FileMode.Create reopens an
            ' existing file.
            fi.Close()
            Try
                File.Delete(Path.Combine(DirectorioConfiguracionUsuario(), C_Flag_ArchivoLogXML))
            Catch

            End Try

            ' The queue is detached before replay. A call queued during a replayed write goes into
            ' a fresh list, which that write's own Finally handles.
            Dim pendientes As List(Of String()) = xmlLogPendientes
            xmlLogPendientes = Nothing
            If pendientes IsNot Nothing Then
                For Each p As String() In pendientes
                    XmlLog(p(0), p(1), p(2), p(3))
                Next
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Tries to open the configured certificate file, without a password when the argument is null
    ''' or empty. Any exception while opening returns False.
    ''' </summary>
    Friend Function contraseñaValida(ByVal password As String) As Boolean

        Try
            Dim x509 As X509Certificate2
            If String.IsNullOrEmpty(password) Then
                x509 = New X509Certificate2(CUserFact.m_Configuracion.Certificado)
            Else
                x509 = New X509Certificate2(CUserFact.m_Configuracion.Certificado, password)
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' The configured Certificado value is either a path to a certificate file or a serial number
    ''' looked up in the default X509Store. An empty value returns False.
    ''' </summary>
    Friend Function VerificarExisteCertificado() As Boolean
        If CUserFact.m_Configuracion.Certificado.Length = 0 Then Return False
        If File.Exists(CUserFact.m_Configuracion.Certificado) Then Return True

        Dim store As X509Store

        Try
            ' The parameterless X509Store opens the current user's personal store.
            store = New System.Security.Cryptography.X509Certificates.X509Store
            store.Open(OpenFlags.ReadOnly)

            ' validOnly False also matches certificates that fail validation; Certificado runs the
            ' X509CertCaducado check later.
            Dim result As X509Certificate2Collection = store.Certificates.Find(X509FindType.FindBySerialNumber, CUserFact.m_Configuracion.Certificado, False)

            If result.Count > 0 Then
                Return True
            End If

        Catch ex As Exception
            Return False
        Finally
            store.Close()
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Returns the signing certificate or Nothing, setting CUserFact.MensajesError on most
    ''' failures. A file certificate is opened with the module password CntCrr; a store certificate
    ''' is the first match for the serial number.
    ''' </summary>
    Friend Function Certificado() As X509Certificate2
        If CUserFact.m_Configuracion.Certificado.Length = 0 Then Return Nothing
        Dim x509 As X509Certificate2
        If File.Exists(CUserFact.m_Configuracion.Certificado) Then
            ' CntCrr caches the password. The dialog appears only when the cached value fails, and
            ' a valid entry is kept for later calls.
            If Not contraseñaValida(CntCrr) Then
                Dim Frm As FrmIntroPassword = New FrmIntroPassword()
                If Frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    CntCrr = Frm.TextBox1.Text
                    If Not M_Global.contraseñaValida(CntCrr) Then
                        CUserFact.MensajesError = "La contraseña introducida no es válida"
                        Return Nothing
                    End If
                Else
                    CUserFact.MensajesError = "Acción cancelada por el usuario"
                    Return Nothing
                End If
            End If

            Try
                ' An empty cached password means the file opened without one in the check above.
                If String.IsNullOrEmpty(CntCrr) Then
                    x509 = New X509Certificate2(CUserFact.m_Configuracion.Certificado)
                    ' In both branches a certificate that X509CertCaducado flags is rejected with
                    ' the Caducado error message.
                    If M_Global.X509CertCaducado(x509) Then
                        CUserFact.MensajesError = "Certificado Caducado"
                        Return Nothing
                    End If
                    Return x509
                Else
                    x509 = New X509Certificate2(CUserFact.m_Configuracion.Certificado, CntCrr)
                    If M_Global.X509CertCaducado(x509) Then
                        CUserFact.MensajesError = "Certificado Caducado"
                        Return Nothing
                    End If
                    Return x509
                End If

            Catch ex As Exception
                Log(ex)
                Return Nothing
            End Try
        Else
            Dim store As X509Store
            Dim result As X509Certificate2Collection

            Try
                store = New System.Security.Cryptography.X509Certificates.X509Store
                store.Open(OpenFlags.ReadOnly)

                ' Same search as VerificarExisteCertificado, so a certificate it reported present
                ' is found here too.
                result = store.Certificates.Find(X509FindType.FindBySerialNumber, CUserFact.m_Configuracion.Certificado, False)

                If result.Count > 0 Then
                    x509 = result.Item(0)
                    If M_Global.X509CertCaducado(x509) Then
                        CUserFact.MensajesError = "Certificado Caducado"
                        Return Nothing
                    End If
                    Return result.Item(0)
                End If
            Catch ex As Exception
                ' Store errors return Nothing without setting an error message.
                Return Nothing
            Finally
                store.Close()
            End Try
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' Builds the Signature element for the document element whose Id equals Referencia but does
    ''' not insert it into Doc; the caller imports and appends it. The untyped return value is the
    ''' XmlElement from GetXml.
    ''' </summary>
    Friend Function FirmarXML(ByVal Doc As XmlDocument, ByVal Key As RSA, ByVal cert As X509Certificate2, ByVal Referencia As String, ByVal AddTimeStamp As Boolean)
        If Doc Is Nothing Then Throw New ArgumentException("Doc")
        If Key Is Nothing Then Throw New ArgumentException("Key")
        If cert Is Nothing Then Throw New ArgumentException("cert")


        Dim SignedXml As SignedXmlWithId = New SignedXmlWithId(Doc)
        SignedXml.SigningKey = Key

        Dim Reference As Reference = New Reference()
        ' The reference applies the enveloped-signature transform, then exclusive
        ' canonicalization, before digesting the referenced element.
        Reference.AddTransform(New XmlDsigEnvelopedSignatureTransform())

        Reference.AddTransform(New XmlDsigExcC14NTransform())

        ' A fragment URI selects the element by its Id attribute. VerificarXML strips the # to
        ' match the same value.
        Reference.Uri = "#" & Referencia
        SignedXml.AddReference(Reference)

        Dim keyInfo As KeyInfo = New KeyInfo()
        Dim x509Data As KeyInfoX509Data = New KeyInfoX509Data()

        ' KeyInfo carries the certificate, its subject name and its issuer and serial, so a
        ' verifier can take the public key from the signature itself.
        x509Data.AddCertificate(cert)
        x509Data.AddSubjectName(cert.SubjectName.Name)
        x509Data.AddIssuerSerial(cert.Issuer, cert.SerialNumber)
        keyInfo.AddClause(x509Data)

        SignedXml.KeyInfo = keyInfo

        SignedXml.SignedInfo.SignatureMethod = Key.SignatureAlgorithm
        Try
            SignedXml.ComputeSignature()
        Catch ex As Exception
        End Try

        ' The time stamp is built after ComputeSignature because mode 2 sends the Reference's
        ' DigestValue, which that call fills in.
        If AddTimeStamp Then

            Dim docTime As XmlDocument = New XmlDocument
            ' Mode 2 asks a time-stamp service when the network responds, and falls back to the
            ' local clock when offline or on any error. Mode 1 first runs the clock check in
            ' SincronizarConROA, then uses the local clock; mode 0 uses the local clock. Any other
            ' value loads nothing, so docTime has no root and reading its child nodes below
            ' throws.
            Select Case CUserFact.m_Configuracion.SelladoTiempo
                Case 2
                    If TieneInternet() Then
                        Try
                            Dim st As CTimeStamp.CSelloTiempo = CTimeStamp.obtenerSellodeTiempo(Reference.DigestValue)
                            docTime.LoadXml("<IN><Web_TimeStampService>" & CUserFact.m_Configuracion.WebSelladoTiempo & "</Web_TimeStampService><TimeStamp>" & Format(st.Fecha, "yyyy-MM-ddTHH:mm:ss.fffzzz") & "</TimeStamp><base64_TimeStampToken>" & st.B64_TimeStampToken & "</base64_TimeStampToken></IN>")
                        Catch
                            docTime.LoadXml("<IN><TimeStamp>" & Format(Now, "yyyy-MM-ddTHH:mm:ss.fffzzz") & "</TimeStamp></IN>")
                        End Try

                    Else
                        docTime.LoadXml("<IN><TimeStamp>" & Format(Now, "yyyy-MM-ddTHH:mm:ss.fffzzz") & "</TimeStamp></IN>")
                    End If
                Case 1
                    ' This call can show the agreement form and call XmlLog on this thread, which
                    ' the caller's thread-static queue defers.
                    Call SincronizarConROA()
                    docTime.LoadXml("<IN><TimeStamp>" & Format(Now, "yyyy-MM-ddTHH:mm:ss.fffzzz") & "</TimeStamp></IN>")
                Case 0
                    docTime.LoadXml("<IN><TimeStamp>" & Format(Now, "yyyy-MM-ddTHH:mm:ss.fffzzz") & "</TimeStamp></IN>")
            End Select

            Dim dObj As System.Security.Cryptography.Xml.DataObject = New System.Security.Cryptography.Xml.DataObject()
            dObj.Data = docTime.DocumentElement.ChildNodes
            ' The object holds the children of IN, not IN itself, and appears under the Id
            ' datesign in the Signature's Object element.
            dObj.Id = "datesign"
            SignedXml.AddObject(dObj)

        End If
        Return SignedXml.GetXml()
    End Function

    ''' <summary>
    ''' Picks one Signature element in Doc and checks it with the key from its own KeyInfo. Throws
    ''' CryptographicException when the document has no signature, or none with a matching
    ''' reference.
    ''' </summary>
    Friend Function VerificarXML(ByVal Doc As XmlDocument, ByVal IdNodo As String, ByVal Key As RSA) As Boolean
        If Doc Is Nothing Then Throw New ArgumentException("Doc")


        Dim signedXml As SignedXmlWithId = New SignedXmlWithId(Doc)

        ' GetElementsByTagName matches the qualified name, so it finds unprefixed Signature
        ' elements such as those FirmarXML produces.
        Dim nodeList As XmlNodeList = Doc.GetElementsByTagName("Signature")

        If nodeList.Count <= 0 Then
            Throw New CryptographicException("Fallo en la verificación: No se ha encontrado firma en el documento.")
        End If

        Dim nodoFirma As XmlNode
        Dim bExist As Boolean
        For Each fr As XmlNode In nodeList

            ' Reads the first Reference's URI and drops the leading #, so #X compares equal to an
            ' IdNodo of X.
            Dim Reference As String = fr("SignedInfo")("Reference").Attributes("URI").Value
            If Not String.IsNullOrEmpty(Reference) Then Reference = Reference.Substring(1)
            ' With an empty IdNodo, the first signature whose reference URI is empty is chosen.
            ' Otherwise the first match in document order wins, so for two entries sharing an Id
            ' the older signature is checked.
            If Not String.IsNullOrEmpty(IdNodo) Then
                If IdNodo = Reference Then
                    nodoFirma = fr
                    bExist = True
                    Exit For
                End If
            Else
                If String.IsNullOrEmpty(Reference) Then
                    nodoFirma = fr
                    bExist = True
                    Exit For
                End If
            End If
        Next

        If Not bExist Then
            Throw New CryptographicException("Fallo en la verificación: No se ha encontrado firma en el documento.")
        End If

        signedXml.LoadXml(nodoFirma)
        ' CheckSignature without arguments takes the public key from the signature's KeyInfo.
        Dim valido As Boolean = signedXml.CheckSignature()
        Return valido
    End Function


    ''' <summary>
    ''' Returns True when Connect(False) to the public time server succeeds. On an exception it
    ''' shows a warning naming UDP port 123 and returns the default False.
    ''' </summary>
    Public Function TratarConexion() As Boolean
        Dim servidor As New NTPClient("hora.roa.es")
        Dim ahora As DateTime = Now
        Dim horaDesfasada As Boolean = True
        Try
            servidor.Connect(False)
            Return True
        Catch ex As Exception
            Advertencia("No se ha podido conectar con el servidor de Tiempo ROA" & vbCrLf & vbCrLf & _
                     "Excépción de salida:" & ex.Message & vbCrLf & vbCrLf & _
                     "Esto puede deberse a que el puerto 123 UDP, no esté abierto," & vbCrLf & "" & _
                     " o a que DigiFactIn esté bloqueado por algún cortafuegos" & vbCrLf & vbCrLf & "" & _
                     "Se recomienda que avise al administrador de su sistema sobre             " & vbCrLf & "" & _
                     "esta Advertencia")
        End Try
    End Function

    ''' <summary>
    ''' Compares the local clock with the public time server, skipping the check while the named
    ''' mutex exists. Returns 0, or 500 when the check fails or the user rejects the agreement, with
    ''' CUserFact.MensajesError set.
    ''' </summary>
    Public Function SincronizarConROA() As Integer

        Try
            ' If the named mutex exists the check is skipped and 0 returned. OpenExisting throws
            ' when it does not exist, and the check runs.
            Dim mtx As Mutex = Mutex.OpenExisting("ComprobadaSincronizacion")
            mtx.Dispose()
            Return 0
        Catch
        End Try

        Try
            Dim servidor As New NTPClient("hora.roa.es")
            Dim ahora As DateTime = Now
            Dim horaDesfasada As Boolean = True
            Try
                servidor.Connect(False)
                If servidor.ReceiveTimestamp.Year = ahora.Year Then
                    If servidor.ReceiveTimestamp.Month = ahora.Month Then
                        If servidor.ReceiveTimestamp.Day = ahora.Day Then
                            If servidor.ReceiveTimestamp.Hour = ahora.Hour Then
                                ' The clock passes only when year, month, day, hour and minute all
                                ' match. A local 10:15:59 against a server 10:15:02 passes, while
                                ' 10:15:59 against 10:16:00 counts as offset.
                                If (servidor.ReceiveTimestamp.Minute - ahora.Minute) > -1 AndAlso (servidor.ReceiveTimestamp.Minute - ahora.Minute) < 1 Then
                                    horaDesfasada = False
                                End If
                            End If
                        End If
                    End If
                End If

                ' An offset clock only gets a warning in HoraSistema mode. Every other mode calls
                ' Connect(True).
                If horaDesfasada Then
                    If CUserFact.m_Configuracion.SelladoTiempo = E_TipoSellado.HoraSistema Then
                        Advertencia("La hora del sistema no corresponde con la hora Oficial del Estado" & vbCrLf & _
                               "Hora Sistema: " & ahora.ToShortDateString & " " & ahora.ToShortTimeString & vbCrLf & _
                               "Hora Oficial: " & servidor.ReceiveTimestamp.ToShortDateString & " " & servidor.ReceiveTimestamp.ToShortTimeString)
                    Else
                        servidor.Connect(True)
                    End If
                End If
            Catch ex As Exception
                ' When the server cannot be checked, HoraSistema mode only warns. Every other mode
                ' needs the user to accept the agreement text, and the acceptance is written to
                ' the XML log.
                Advertencia("No se ha podido comprobar de forma automática que la hora del sistema corresponda con la Oficial del Estado" & vbCrLf & vbCrLf & _
                            "Excépción de salida:" & ex.Message & vbCrLf)
                Try


                    If CUserFact.m_Configuracion.SelladoTiempo = E_TipoSellado.HoraSistema Then
                        Advertencia("No se ha podido comprobar de forma automática que la hora del sistema fuera la oficial.")
                    Else
                        'Mostrar Acuerdo
                        Dim b() As Byte = System.Text.Encoding.UTF8.GetBytes(My.Resources.AcuerdoUsarHoraSistema)
                        Dim MemStream As New MemoryStream(b)

                        Dim Frm As New FrmAcuerdo(MemStream)
                        If Frm.ShowDialog = DialogResult.OK Then
                            ' This write may run while XmlLog is already signing on this thread,
                            ' through FirmarXML; it is then queued.
                            XmlLog("Sellado de Tiempo", "", "El usuario ha aceptado tener sincronizado la hora del sistema de su ordenador con la hora oficial del Estado, proporcionada por el Real Observatorio de la Armada", "Hora del sistema")
                        Else
                            CUserFact.MensajesError = "El usuario no ha aceptado el Acuerdo"
                            Return 500
                        End If
                    End If

                Catch exh As Exception
                    Log(exh)
                    CUserFact.MensajesError = exh.Message
                    Return 500
                End Try
            End Try
        Catch ex As Exception
            Log(ex)
            CUserFact.MensajesError = ex.Message
            Return 500
        End Try
        ' Created owned and kept in a module field so the name stays in use and later calls return
        ' early. Only reached when none of the paths above returned 500.
        mtxComprobadaSincronizacion = New System.Threading.Mutex(True, "ComprobadaSincronizacion")
        Return 0
    End Function
    ''' <summary>
    ''' Shows a warning form and runs its own message loop on the calling thread, blocking until the
    ''' form closes. Values that are not strings are ignored.
    ''' </summary>
    Public Sub HAdvertencia(ByVal obj As Object)

        If TypeOf obj Is String Then
            Dim Frm As New FrmAdvertencia(obj)
            SetVisibleNoActivate(Frm, True)
            Application.Run(Frm)
        End If
    End Sub
    ''' <summary>
    ''' Keeps at most one zoom form: while gFrmMarquesinaZoom exists, further calls only set the
    ''' flag. The form's bottom-right corner sits at the given point, so (500, 400) with a 200 by
    ''' 150 form gives Left 300 and Top 250. Errors are ignored.
    ''' </summary>
    Public Sub HazAdvertenciaImagen(ByVal bmp As Bitmap, ByVal PointControl As Point)
        Try
            MarquesinaZoom = True
            If gFrmMarquesinaZoom IsNot Nothing Then Exit Sub
            gFrmMarquesinaZoom = New FrmZoomZona(bmp)
            gFrmMarquesinaZoom.StartPosition = FormStartPosition.Manual
            gFrmMarquesinaZoom.Top = PointControl.Y - gFrmMarquesinaZoom.Height
            gFrmMarquesinaZoom.Left = PointControl.X - gFrmMarquesinaZoom.Width
            SetVisibleNoActivate(gFrmMarquesinaZoom, True)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Clears the flag and forgets the form, so the next HazAdvertenciaImagen creates a new one.
    ''' </summary>
    Public Sub terminarMarquesinazoom()
        MarquesinaZoom = False
        If gFrmMarquesinaZoom IsNot Nothing Then
            gFrmMarquesinaZoom.Close()
            gFrmMarquesinaZoom = Nothing
        End If
    End Sub

    Public Sub Advertencia(ByVal str As String)
        MessageBox.Show(str, "DigiFactIn - Advertencia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub
    ''' <summary>
    ''' Returns True only when a network interface is up and a ping to a public host succeeds. A
    ''' network that blocks ping therefore counts as offline.
    ''' </summary>
    Public Function TieneInternet() As Boolean

        Dim isAvailable As Boolean = NetworkInterface.GetIsNetworkAvailable()

        If isAvailable Then
            ' A host that cannot be resolved throws; that is no internet too.
            Try
                Return My.Computer.Network.Ping("www.google.com")
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Loads the supplier list into CUserFact.m_Proveedores on first use and reuses it afterwards.
    ''' Returns the first supplier name whose NIF equals the argument, or an empty string when there
    ''' is no list or no match.
    ''' </summary>
    Public Function sacarNombreProveedor(ByVal nifproveedor As String) As String
        If CUserFact.m_Proveedores Is Nothing Then
            CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores
        End If
        If CUserFact.m_Proveedores IsNot Nothing Then
            For Each p As CProveedor In CUserFact.m_Proveedores
                If p.NIF = nifproveedor Then
                    Return p.Nombre
                End If
            Next
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Computes two check digits from the bank, branch and account numbers, each a weighted digit
    ''' sum reduced modulo 11. Returns a two-character string, or ** when the calculation throws.
    ''' </summary>
    Public Function CalcularDigitosControl(ByVal strEntidad As String, _
  ByVal strOficina As String, _
  ByVal strNumCuenta As String) As String
        'Inicializamos las variables
        Try
            Dim strCadena As String
            Dim strControl1 As String
            Dim strControl2 As String
            Dim intTotal As Integer
            Dim intResto As Integer

            'Cálculo el primer dígito de control
            strCadena = strEntidad & strOficina
            intTotal = 0
            ' Positions 1 to 8 of the joined entity and office take weights 4, 8, 5, 10, 9, 7, 3,
            ' 6. Mid past the end gives an empty string and Val gives 0, so missing digits count
            ' as 0. With 2085 and 9252 the sum is 8+0+40+50+81+14+15+12 = 220.
            intTotal = intTotal + Val(Mid(strCadena, 8, 1)) * 6
            intTotal = intTotal + Val(Mid(strCadena, 7, 1)) * 3
            intTotal = intTotal + Val(Mid(strCadena, 6, 1)) * 7
            intTotal = intTotal + Val(Mid(strCadena, 5, 1)) * 9
            intTotal = intTotal + Val(Mid(strCadena, 4, 1)) * 10
            intTotal = intTotal + Val(Mid(strCadena, 3, 1)) * 5
            intTotal = intTotal + Val(Mid(strCadena, 2, 1)) * 8
            intTotal = intTotal + Val(Mid(strCadena, 1, 1)) * 4

            ' Eleven minus the remainder lies from 1 to 11, and below 10 becomes 1 and 11 becomes
            ' 0. For 220 the remainder is 0, 11 - 0 = 11, and the digit is 0.
            intResto = intTotal Mod 11
            intResto = Math.Abs(11 - intResto)

            If intResto > 9 Then intResto = Math.Abs(intResto - 11)
            ' Str puts a leading space before a non-negative number, which the trims remove.
            strCadena = LTrim(RTrim(Str(intResto)))
            strControl1 = strCadena
            'Cálculo el segundo dígito de control
            strCadena = strNumCuenta
            intTotal = 0
            ' The ten account digits take weights 1, 2, 4, 8, 5, 10, 9, 7, 3, 6 from the left,
            ' with the same modulo 11 rule. 0330200710 gives 0+6+12+0+10+0+0+49+3+0 = 80,
            ' remainder 3, digit 8. With the first example the result is 08.
            intTotal = intTotal + Val(Mid(strCadena, 10, 1)) * 6
            intTotal = intTotal + Val(Mid(strCadena, 9, 1)) * 3
            intTotal = intTotal + Val(Mid(strCadena, 8, 1)) * 7
            intTotal = intTotal + Val(Mid(strCadena, 7, 1)) * 9
            intTotal = intTotal + Val(Mid(strCadena, 6, 1)) * 10
            intTotal = intTotal + Val(Mid(strCadena, 5, 1)) * 5
            intTotal = intTotal + Val(Mid(strCadena, 4, 1)) * 8
            intTotal = intTotal + Val(Mid(strCadena, 3, 1)) * 4
            intTotal = intTotal + Val(Mid(strCadena, 2, 1)) * 2
            intTotal = intTotal + Val(Mid(strCadena, 1, 1)) * 1

            intResto = intTotal Mod 11
            intResto = Math.Abs(11 - intResto)


            If intResto > 9 Then intResto = Math.Abs(intResto - 11)
            strCadena = LTrim(RTrim(Str(intResto)))
            strControl2 = strCadena
            Return strControl1 & strControl2
        Catch ex As Exception
            Log(ex)
            'Calculo incorrecto
        End Try
        Return "**"

    End Function

    ''' <summary>
    ''' Closes any running marquee, then starts AbrirMarquesina on a background STA thread. STA is
    ''' what Windows Forms UI requires, and a background thread does not keep the process alive.
    ''' This overload returns the default False.
    ''' </summary>
    Public Function ComenzarMarquesina() As Boolean

        If Marquesina IsNot Nothing Then terminarEsperaPlain()
        Dim t As New Thread(AddressOf AbrirMarquesina)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
    End Function
    ''' <summary>
    ''' The label texts are set before the thread starts: text goes to textoLabel2 and text1 to
    ''' textoLabel1.
    ''' </summary>
    Public Function ComenzarMarquesina(ByVal text As String, Optional ByVal text1 As String = "") As Boolean
        If Marquesina IsNot Nothing Then terminarEsperaPlain()
        textoLabel2 = text
        textoLabel1 = text1
        Dim t As New Thread(AddressOf AbrirMarquesina)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Return True
    End Function

End Module
