' Exposes a COM-visible class that holds the settings for signing a PDF with a certificate and an
' optional timestamp server. It also has helpers that check a licence, fingerprint a document
' together with its signing certificate, and launch an external PDF converter. Licence state lives
' in the validado flag, which ProgLlamante or ValidarLicencia set, and ConvertirPdfATif does
' nothing until that flag is True. Failures are reported by storing text in m_UltimaExcepcion,
' either an entry of Excepciones or an exception message, which COM callers read back through
' CasoError or UltimoError. Document fingerprints first resolve the certificate thumbprint in
' obtenerHashCertificado, from a PFX file or the certificate store, and then hash the document and
' thumbprint together with SHA-256.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ObmezaAgent

<ComClass("5D19D67B-6F36-499a-9BFA-9734EFAEC62E", "C5918CA4-1C3A-4d10-A4E6-9F642BD4202D", "A63B2D8C-7CFA-4108-A04E-2C56A0A42578")>
Partial Public Class PdfNet
    ''' <summary>
    ''' 39.37 is inches per metre and 2.54 is centimetres per inch, the standard factors between
    ''' metric units and the inch-based signature rectangle coordinates below.
    ''' </summary>
    Const C_PULGADAXMETRO As Double = 39.37
    Const C_CMXPULGADA As Double = 2.54

    Private Const C_TituloMetadatoCSV As String = "Valor CSV"

    ''' <summary>
    ''' Created eagerly so ValidarLicencia works without the caller assigning LicControl first;
    ''' replacing it through the property changes which object Comprobar runs on.
    ''' </summary>
    Private _LicControl As PdfNetLicControlador = New PdfNetLicControlador()
    ''' <summary>
    ''' Message table indexed by error code, twelve entries from 0 (success) to 11 (timestamp server
    ''' unreachable). This class itself assigns index 9 (certificate not in the store) and 10 (no
    ''' valid licence); CasoError returns any entry by index, with 500 reserved for the last raw
    ''' exception text.
    ''' </summary>
    Private Excepciones As String() = {"Exito",
                                       "La ruta del pdf es inaccesible, se le ha asignado un archivo temporal",
                                       "El fichero pdf generado no es del todo correcto",
                                       "No existe Fichero de entrada",
                                       "No se ha encontrado el certificado",
                                       "No se ha podido firmar el PDF",
                                       "No se ha introducido palabras clave",
                                       "El fichero de entrada no es un documento PDF adecuado o bien formado",
                                       "El fichero contiene una firma eléctronica, por tanto, no se puede modificar",
                                       "No se ha localizado el certificado en el equipo",
                                       "No se tiene licencia correcta",
                                       "No se ha podido establecer la conexión con el servidor de sellado de tiempo, el PDF no se ha firmado"}
    Private m_oMetaDatos As CMetaDatos = New CMetaDatos()
    Private m_PalabrasClave As String
    ''' <summary>
    ''' Licence flag. It starts False and only ProgLlamante and ValidarLicencia change it;
    ''' ConvertirPdfATif checks it before doing anything.
    ''' </summary>
    Private validado As Boolean = False
    Private m_RazondeFirma As String = "Factura Certificada"
    Private m_Localizacion As String = "España"
    ''' <summary>
    ''' Timestamp settings default to a fixed server address with empty credentials and stay off
    ''' until usarServicioSelladoTiempo is set True.
    ''' </summary>
    Private m_WebSelladoTiempo As String = "http://timestamp.ermis.gov.gr/TSS/HttpTspServer"
    Private m_UsuarioSelladoTiempo As String = String.Empty
    ''' <summary>
    ''' Holds the password in the shifted form that the PasswordSelladoTiempo setter produces, not
    ''' the text the caller passed; reading the property reverses the shift.
    ''' </summary>
    Private m_PasswordSelladoTiempo As String = String.Empty
    Private m_usarSelladoTiempo As Boolean = False
    Private m_ponerMetadatoCSV As Boolean = False
    ''' <summary>
    ''' The default signature rectangle runs from (0, 0) to (2.083, 0.694) inches. Through
    ''' PulgadasAPuntosDeItextSharp that is 0,0 to about 149.98 by 49.97 points, roughly 150 by 50.
    ''' </summary>
    Private _XInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas As Single = 0
    Private _YInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas As Single = 0
    Private _XSuperiorDerechaRectanguloFirmaVisibleEnPulgadas As Single = 2.083F
    Private _YSuperiorDerechaRectanguloFirmaVisibleEnPulgadas As Single = 0.694F
    Private m_RotarRectanguloFirmaVisible As Boolean = False
    Private _AnguloRotacionRectanguloFirmaVisible As EnumAnguloRotacion = EnumAnguloRotacion.Grados0
    ''' <summary>
    ''' Pages are counted from 1 here; the setter stores any integer without a range check.
    ''' </summary>
    Private _NumeroPaginaFirmaVisible As Integer = 1
    Private m_OcultarIconoValidacionFirmaVisible As Boolean = False
    Private m_MostrarTextoPersonalizadoFirmaVisible As Boolean = False
    Private m_TextoPersonalizadoFirmaVisible As String = String.Empty
    Private m_IncluirInformacionFirmaTodasPaginas As Boolean = False
    Private oBlock As Object = New Object()

    Public Property LicControl() As PdfNetLicControlador
        Get
            Return Me._LicControl
        End Get
        Set(ByVal value As PdfNetLicControlador)
            Me._LicControl = value
        End Set
    End Property


    <ComVisible(True)>
    Public WriteOnly Property ProgLlamante() As String
        Set(programa As String)
            ' The licence component is created late-bound by ProgID, so this class needs no
            ' compile-time reference to it. Any failure to create or call it surfaces as an
            ' exception in this block.
            Try
                Dim oNotarLicencia As Object ' NotarLicenciaVb.ClsLicenciavb
                oNotarLicencia = CreateObject("NotarLicenciaVb.ClsLicenciavb")
                oNotarLicencia.mTipoProgramaLlamante = programa
                ' Only a successful key check sets validado. When the check fails, the component
                ' is asked for a key and validado keeps its previous value, so a later
                ' ValidarLicencia call can still set it.
                If oNotarLicencia.validarContraClave <> True Then
                    oNotarLicencia.SolicitarClave()
                Else
                    validado = True
                    oNotarLicencia = Nothing
                End If
            Catch ex As Exception
                ' Errors go to a message box instead of m_UltimaExcepcion, so this setter never
                ' throws back to the COM caller.
                MessageBox.Show(ex.Message)
            End Try
        End Set
    End Property

    <ComVisible(True)>
    Public Sub ValidarLicencia(VersionId As Integer, MayorVersion As Integer,
                               ModeId As Integer, ProgramName As String)
        Try
            ' validado takes Comprobar's result directly, so a failed check clears an earlier
            ' success. On an exception the flag keeps its old value and the message is kept for
            ' UltimoError.
            validado = LicControl.Comprobar(VersionId, MayorVersion, ModeId, ProgramName)
        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            MessageBox.Show("No se ha podido validar la licencia")
        End Try
    End Sub

    <ComVisible(True)>
    Public Property PalabrasClave As String
        Get
            Return m_PalabrasClave
        End Get
        Set(value As String)
            m_PalabrasClave = value
        End Set
    End Property

    <ComVisible(True)>
    Public Property oMetaDatos As CMetaDatos
        Get
            Return m_oMetaDatos
        End Get
        Set(value As CMetaDatos)
            m_oMetaDatos = value
        End Set
    End Property

    ''' <summary>
    ''' Propiedad que indica la palabraClave de la firma
    ''' </summary>
    Public Property RazondeFirma As String
        Get
            Return m_RazondeFirma
        End Get
        Set(value As String)
            m_RazondeFirma = value
        End Set
    End Property

    ''' <summary>
    ''' Propiedad que indica el lugar de firma
    ''' </summary>
    Public Property Localizacion As String
        Get
            Return m_Localizacion
        End Get
        Set(value As String)
            m_Localizacion = value
        End Set
    End Property

    ''' <summary>
    ''' La Web de Selladom de Tiemp
    ''' </summary>
    Public Property WebSelladoTiempo As String
        Get
            Return m_WebSelladoTiempo
        End Get
        Set(value As String)
            m_WebSelladoTiempo = value
        End Set
    End Property

    ''' <summary>
    ''' El Usuario de Sellado de TIempo
    ''' </summary>
    Public Property UsuarioSelladoTiempo As String
        Get
            Return m_UsuarioSelladoTiempo
        End Get
        Set(value As String)
            m_UsuarioSelladoTiempo = value
        End Set
    End Property

    ''' <summary>
    ''' La Password de Sellado de Tiempo
    ''' </summary>
    Public Property PasswordSelladoTiempo As String
        Set(value As String)
            ' Nothing is turned into an empty string so the loop below runs zero times and stores
            ' an empty value.
            If value Is Nothing Then value = String.Empty
            Dim Desenmascarada As String = String.Empty
            Dim contador As Integer
            contador = 0
            ' Each character is shifted up by an offset chosen by its position modulo 10, using
            ' 15, 1, 17, 6, 3, 7, 10, 11, 9, 14 in that order. For example "AB" becomes 'A'
            ' 65+15=80 'P' and 'B' 66+1=67 'C', stored as "PC".
            For Each c As Char In value
                ' The counter wraps after ten characters, so the eleventh character reuses the
                ' first offset, the twelfth the second, and so on.
                If contador = 10 Then
                    contador = 0
                End If
                Select Case contador
                    Case 0
                        Desenmascarada = Desenmascarada & Chr(Asc(c) + 15)
                    Case 1
                        Desenmascarada = Desenmascarada & Chr(Asc(c) + 1)
                    Case 2
                        Desenmascarada = Desenmascarada & Chr(Asc(c) + 17)
                    Case 3
                        Desenmascarada = Desenmascarada & Chr(Asc(c) + 6)
                    Case 4
                        Desenmascarada = Desenmascarada & Chr(Asc(c) + 3)
                    Case 5
                        Desenmascarada = Desenmascarada & Chr(Asc(c) + 7)
                    Case 6
                        Desenmascarada = Desenmascarada & Chr(Asc(c) + 10)
                    Case 7
                        Desenmascarada = Desenmascarada & Chr(Asc(c) + 11)
                    Case 8
                        Desenmascarada = Desenmascarada & Chr(Asc(c) + 9)
                    Case 9
                        Desenmascarada = Desenmascarada & Chr(Asc(c) + 14)
                End Select
                contador = contador + 1
            Next
            m_PasswordSelladoTiempo = Desenmascarada
        End Set
        Get
            ' Subtracts the same ten offsets in the same order, so the getter returns exactly what
            ' was set; the stored "PC" reads back as "AB".
            Dim enmascarada As String = String.Empty
            Dim contador As Integer
            contador = 0
            For Each c As Char In m_PasswordSelladoTiempo
                If contador = 10 Then
                    contador = 0
                End If
                Select Case contador
                    Case 0
                        enmascarada = enmascarada & Chr(Asc(c) - 15)
                    Case 1
                        enmascarada = enmascarada & Chr(Asc(c) - 1)
                    Case 2
                        enmascarada = enmascarada & Chr(Asc(c) - 17)
                    Case 3
                        enmascarada = enmascarada & Chr(Asc(c) - 6)
                    Case 4
                        enmascarada = enmascarada & Chr(Asc(c) - 3)
                    Case 5
                        enmascarada = enmascarada & Chr(Asc(c) - 7)
                    Case 6
                        enmascarada = enmascarada & Chr(Asc(c) - 10)
                    Case 7
                        enmascarada = enmascarada & Chr(Asc(c) - 11)
                    Case 8
                        enmascarada = enmascarada & Chr(Asc(c) - 9)
                    Case 9
                        enmascarada = enmascarada & Chr(Asc(c) - 14)
                End Select
                contador = contador + 1
            Next
            Return enmascarada
        End Get
    End Property

    ''' <summary>
    ''' Propiedad que indica si se desea sellar con TSP la firma
    ''' </summary>
    ''' <value>False</value>
    Public Property usarServicioSelladoTiempo As Boolean
        Get
            Return m_usarSelladoTiempo
        End Get
        Set(value As Boolean)
            m_usarSelladoTiempo = value
        End Set
    End Property

    ''' <summary>
    ''' Propiedad que indica si se desea escribir el codigo CSV que encapsula la info en el PDF
    ''' </summary>
    ''' <value>False</value>
    Public Property ponerMetadatoCSV As Boolean
        Get
            Return m_ponerMetadatoCSV
        End Get
        Set(value As Boolean)
            m_ponerMetadatoCSV = value
        End Set
    End Property

    Public Property XInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas As Single
        Get
            Return Me._XInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas
        End Get
        Set(ByVal value As Single)
            Me._XInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas = value
        End Set
    End Property

    Public Property YInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas As Single
        Get
            Return Me._YInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas
        End Get
        Set(ByVal value As Single)
            Me._YInferiorIzquierdaRectanguloFirmaVisibleEnPulgadas = value
        End Set
    End Property

    Public Property XSuperiorDerechaRectanguloFirmaVisibleEnPulgadas As Single
        Get
            Return Me._XSuperiorDerechaRectanguloFirmaVisibleEnPulgadas
        End Get
        Set(ByVal value As Single)
            Me._XSuperiorDerechaRectanguloFirmaVisibleEnPulgadas = value
        End Set
    End Property

    Public Property YSuperiorDerechaRectanguloFirmaVisibleEnPulgadas As Single
        Get
            Return Me._YSuperiorDerechaRectanguloFirmaVisibleEnPulgadas
        End Get
        Set(ByVal value As Single)
            Me._YSuperiorDerechaRectanguloFirmaVisibleEnPulgadas = value
        End Set
    End Property

    Public Property RotarRectanguloFirmaVisible As Boolean
        Get
            Return Me.m_RotarRectanguloFirmaVisible
        End Get
        Set(ByVal value As Boolean)
            Me.m_RotarRectanguloFirmaVisible = value
        End Set
    End Property

    Public Property AnguloRotacionRectanguloFirmaVisible As EnumAnguloRotacion
        Get
            Return Me._AnguloRotacionRectanguloFirmaVisible
        End Get
        Set(ByVal value As EnumAnguloRotacion)
            Me._AnguloRotacionRectanguloFirmaVisible = value
        End Set
    End Property

    Public Property NumeroPaginaFirmaVisible As Integer
        Get
            Return Me._NumeroPaginaFirmaVisible
        End Get
        Set(ByVal value As Integer)
            Me._NumeroPaginaFirmaVisible = value
        End Set
    End Property

    Public Property OcultarIconoValidacionFirmaVisible As Boolean
        Get
            Return Me.m_OcultarIconoValidacionFirmaVisible
        End Get
        Set(ByVal value As Boolean)
            Me.m_OcultarIconoValidacionFirmaVisible = value
        End Set
    End Property

    Public Property MostrarTextoPersonalizadoFirmaVisible As Boolean
        Get
            Return Me.m_MostrarTextoPersonalizadoFirmaVisible
        End Get
        Set(ByVal value As Boolean)
            Me.m_MostrarTextoPersonalizadoFirmaVisible = value
        End Set
    End Property

    Public Property TextoPersonalizadoFirmaVisible As String
        Get
            Return Me.m_TextoPersonalizadoFirmaVisible
        End Get
        Set(ByVal value As String)
            Me.m_TextoPersonalizadoFirmaVisible = value
        End Set
    End Property

    Public Property IncluirInformacionFirmaTodasPaginas As Boolean
        Get
            Return Me.m_IncluirInformacionFirmaTodasPaginas
        End Get
        Set(ByVal value As Boolean)
            Me.m_IncluirInformacionFirmaTodasPaginas = value
        End Set
    End Property


    ''' <summary>
    ''' PDF user space has 72 points per inch, so 2.083 inches gives 149.976 points.
    ''' </summary>
    Private Function PulgadasAPuntosDeItextSharp(ByVal pulgadas As Single) As Single
        Return pulgadas * 72
    End Function

    ''' <summary>
    ''' Overload for an already loaded certificate, used when no path or serial lookup is needed.
    ''' </summary>
    Private Function obtenerHashDocumentoYCertificado(ByVal certificado As System.Security.Cryptography.X509Certificates.X509Certificate2, ByVal rutaFichero As String) As String
        Dim hashCertificado As String = certificado.GetCertHashString

        ' Takes the file's SHA-256 hash string, appends the certificate thumbprint string, and
        ' hashes that combined text with SHA-256 again. The order matters: swapping the two parts
        ' gives a different value, and existing stored fingerprints would no longer match.
        Dim hasher As String = GartaRia.CalcularValoresHash.HashString_Str(GartaRia.CalcularValoresHash.HashArchivo_Str(rutaFichero, GartaRia.CalcularValoresHash.Algorithm.SHA256) & hashCertificado, GartaRia.CalcularValoresHash.Algorithm.SHA256)

        Return hasher

    End Function

    ''' <summary>
    ''' Returns the thumbprint string of the signing certificate, or Nothing after setting
    ''' m_UltimaExcepcion. rutaCertificado is either a PFX file path or, when no such file exists, a
    ''' certificate serial number.
    ''' </summary>
    Private Function obtenerHashCertificado(ByVal rutaCertificado As String, ByVal Password As String) As String
        Dim clavePrivada As Org.BouncyCastle.Crypto.AsymmetricKeyParameter
        Dim cadenaCertificados As Org.BouncyCastle.Pkcs.X509CertificateEntry()
        Dim certificadosBouncyCastle As Org.BouncyCastle.X509.X509Certificate()
        Dim aliasClave As String
        Dim nParentCertIndex As Integer
        Dim x As System.Collections.IEnumerator
        Dim miFich As System.IO.FileStream
        Dim stConstructor As Org.BouncyCastle.Pkcs.Pkcs12Store
        Dim esArchivo As Boolean = True
        Dim certificado As System.Security.Cryptography.X509Certificates.X509Certificate2 = Nothing

        ' A value that is not an existing file is searched for as a serial number in the current
        ' user's personal store. validOnly is False, so expired or untrusted certificates also
        ' match.
        If System.IO.File.Exists(rutaCertificado) = False Then
            esArchivo = False
            Dim store As System.Security.Cryptography.X509Certificates.X509Store = Nothing
            Try
                store = New System.Security.Cryptography.X509Certificates.X509Store
                store.Open(Security.Cryptography.X509Certificates.OpenFlags.ReadOnly)
                Dim certCollection As System.Security.Cryptography.X509Certificates.X509Certificate2Collection = store.Certificates.Find(Security.Cryptography.X509Certificates.X509FindType.FindBySerialNumber, rutaCertificado, False)
                If certCollection.Count > 0 Then
                    certificado = certCollection.Item(0)

                Else
                    ' With no match, message 9 is recorded and Nothing is returned; every caller
                    ' treats Nothing as failure.
                    m_UltimaExcepcion = Excepciones(9)
                    Return Nothing
                End If
            Catch ex As Exception
                m_UltimaExcepcion = ex.Message
                Return Nothing
            Finally
                ' The Finally runs on the found path and on both early Returns, so the store is
                ' closed in each case.
                store.Close()
            End Try

        End If

        ''''''''''Cargando el certificado de un fichero PFX''''''
        If esArchivo = True Then
            ' Opening the file and CrearPkcs12Store run before the Try, so any exception they
            ' raise propagates out of this method instead of producing Nothing.
            miFich = New System.IO.FileStream(rutaCertificado, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            stConstructor = CrearPkcs12Store(miFich, Password.ToCharArray)
        End If
        Try
            If esArchivo = True Then
                '''''Si el certificado esta cargado almecenado
                ''''''Es imprescindible leer el valor Alias Para obtener la privatekey'''''
                x = stConstructor.Aliases.GetEnumerator()
                ' Aliases are walked in enumeration order, and the loop stops at the first one
                ' that holds a private key; aliases holding only certificates are skipped.
                While x.MoveNext()
                    aliasClave = DirectCast(x.Current(), String)
                    If stConstructor.IsKeyEntry(aliasClave) Then
                        Exit While
                    End If
                End While

                Dim entradaClave As Org.BouncyCastle.Pkcs.AsymmetricKeyEntry = stConstructor.GetKey(aliasClave)

                clavePrivada = entradaClave.Key()
                cadenaCertificados = stConstructor.GetCertificateChain(aliasClave)
                ' nParentCertIndex points at the last certificate of the chain. The signer's
                ' certificate, the first of the chain, is the one re-packaged and hashed below.
                nParentCertIndex = cadenaCertificados.Length() - 1
                ' ReDim takes an upper bound, not a length. A chain of 3 gives nParentCertIndex 2
                ' and an array with slots 0 to 2, one per chain entry.
                ReDim certificadosBouncyCastle(nParentCertIndex)
                '''''''''''''Certifico si tiene Cadena de certificacios'''''''''
                For k As Integer = 0 To cadenaCertificados.Length() - 1
                    certificadosBouncyCastle(k) = cadenaCertificados(k).Certificate
                Next k

                Dim nCerFicheroPfx As Org.BouncyCastle.Pkcs.Pkcs12Store
                Dim certAlias As String
                Dim certEntry As Org.BouncyCastle.Pkcs.X509CertificateEntry
                Dim OSecureRandom As Org.BouncyCastle.Security.SecureRandom
                Dim MemoriaIO As System.IO.MemoryStream

                '''''''Obtengo el Nuevo certificado para anadirlo al KeyStore PKCS#7

                nCerFicheroPfx = CrearPkcs12Store()
                ' The new store holds only the first chain certificate and its private key, under
                ' an alias equal to its subject DN text; the rest of the chain is left out.
                certAlias = certificadosBouncyCastle(0).SubjectDN.ToString
                certEntry = New Org.BouncyCastle.Pkcs.X509CertificateEntry(certificadosBouncyCastle(0))
                nCerFicheroPfx.SetCertificateEntry(certAlias, certEntry)
                nCerFicheroPfx.SetKeyEntry(certAlias, New Org.BouncyCastle.Pkcs.AsymmetricKeyEntry(clavePrivada), New Org.BouncyCastle.Pkcs.X509CertificateEntry() {certEntry})
                OSecureRandom = New Org.BouncyCastle.Security.SecureRandom()
                MemoriaIO = New System.IO.MemoryStream
                ' Saved with the same password so the X509Certificate2 constructor below can open
                ' the bytes with it; SecureRandom supplies the randomness for the encrypted
                ' container.
                nCerFicheroPfx.Save(MemoriaIO, Password.ToCharArray, OSecureRandom)
                ' Exportable lets the private key be exported again, and PersistKeySet keeps the
                ' key container after this object is released.
                certificado = New System.Security.Cryptography.X509Certificates.X509Certificate2(MemoriaIO.ToArray(), Password, System.Security.Cryptography.X509Certificates.X509KeyStorageFlags.Exportable Or System.Security.Cryptography.X509Certificates.X509KeyStorageFlags.PersistKeySet)
            End If
        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Return Nothing
        End Try

        ' GetCertHashString gives the SHA-1 thumbprint as hex, computed from the certificate's
        ' encoded bytes. It therefore matches the first chain entry even though that entry was
        ' re-packaged into a new container.
        Return certificado.GetCertHashString
    End Function

    ''' <summary>
    ''' Overload that resolves the certificate from a path or serial number and a password. A
    ''' Nothing thumbprint is passed on as Nothing, and the reason is already in m_UltimaExcepcion.
    ''' </summary>
    Private Function obtenerHashDocumentoYCertificado(ByVal rutaCertificado As String,
                                                     ByVal Password As String, ByVal rutaFichero As String) As String
        Dim HashCertificado As String
        Dim hasher As String
        HashCertificado = obtenerHashCertificado(rutaCertificado, Password)
        If HashCertificado Is Nothing = True Then Return Nothing
        ' Same combination as the loaded-certificate overload, so both give the same value for the
        ' same file and certificate.
        hasher = GartaRia.CalcularValoresHash.HashString_Str(GartaRia.CalcularValoresHash.HashArchivo_Str(rutaFichero, GartaRia.CalcularValoresHash.Algorithm.SHA256) & HashCertificado, GartaRia.CalcularValoresHash.Algorithm.SHA256)

        Return hasher

    End Function

    ''' <summary>
    ''' Same scheme as the file overload, but it hashes a document already held in memory instead of
    ''' reading it from disk.
    ''' </summary>
    Private Function obtenerHashDocumentoByteArrayYCertificado(ByVal rutaCertificado As String,
                                                   ByVal Password As String, ByVal documento As Byte()) As String
        Dim hashCertificado As String
        Dim hasher As String
        hashCertificado = obtenerHashCertificado(rutaCertificado, Password)
        If hashCertificado Is Nothing = True Then Return Nothing

        hasher = GartaRia.CalcularValoresHash.HashString_Str(GartaRia.CalcularValoresHash.HashByteArray_Str(documento, GartaRia.CalcularValoresHash.Algorithm.SHA256) & hashCertificado, GartaRia.CalcularValoresHash.Algorithm.SHA256)

        Return hasher

    End Function

    ''' <summary>
    ''' Undoes the PasswordSelladoTiempo setter shift by subtracting the same ten position-based
    ''' offsets, exactly as the property getter does; "PC" gives back "AB".
    ''' </summary>
    Private Function obtenerPassword(ByVal cadenaCodificada As String) As String
        Dim Desenmascarada As String = String.Empty
        Dim contador As Integer
        contador = 0
        For Each c As Char In cadenaCodificada
            If contador = 10 Then
                contador = 0
            End If
            Select Case contador
                Case 0
                    Desenmascarada = Desenmascarada & Chr(Asc(c) - 15)
                Case 1
                    Desenmascarada = Desenmascarada & Chr(Asc(c) - 1)
                Case 2
                    Desenmascarada = Desenmascarada & Chr(Asc(c) - 17)
                Case 3
                    Desenmascarada = Desenmascarada & Chr(Asc(c) - 6)
                Case 4
                    Desenmascarada = Desenmascarada & Chr(Asc(c) - 3)
                Case 5
                    Desenmascarada = Desenmascarada & Chr(Asc(c) - 7)
                Case 6
                    Desenmascarada = Desenmascarada & Chr(Asc(c) - 10)
                Case 7
                    Desenmascarada = Desenmascarada & Chr(Asc(c) - 11)
                Case 8
                    Desenmascarada = Desenmascarada & Chr(Asc(c) - 9)
                Case 9
                    Desenmascarada = Desenmascarada & Chr(Asc(c) - 14)
            End Select
            contador = contador + 1
        Next
        Return Desenmascarada

    End Function

    Sub New()
        ' Calls FreeImageHelper.Instance each time an instance is created, before any other member
        ' of this class runs.
        FreeImageAPI.FreeImageHelper.Instance()
    End Sub

    <ComVisible(True)>
    Public Function CasoError(indice As Int32) As String
        ' 500 is the reserved code for the last raw exception text. Any other value outside 0 to
        ' 11 raises IndexOutOfRangeException from the array access.
        If indice = 500 Then
            Return m_UltimaExcepcion
        Else
            Return Excepciones(indice)
        End If

    End Function

    <ComVisible(True)>
    Public Function UltimoError() As String
        Return m_UltimaExcepcion
    End Function

    <ComVisible(False)>
    Private Function ConvertirPdfATif(rutaPdf As String) As Boolean
        ' Licence gate: unless validado is True, message 10 is recorded and False is returned
        ' without touching the file.
        If validado = False Then
            m_UltimaExcepcion = Me.Excepciones(10)
            Return False
        End If
        If IO.File.Exists(rutaPdf) Then
            Try
                Dim strMyPath As String
                ' The converter path is the default value of its App Paths registry entry. If that
                ' key is missing, OpenSubKey returns Nothing, and the resulting exception is
                ' caught below, giving False.
                strMyPath =
                  Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
                    "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\PDFConversor.exe").GetValue("").ToString

                Dim procesoConversor As New Process
                ' The path is wrapped in quotes so that a path with spaces reaches the converter
                ' as one argument.
                procesoConversor.StartInfo.Arguments = """" & rutaPdf & """"
                procesoConversor.StartInfo.FileName = strMyPath
                ' Returns as soon as the process starts, so True means the converter was launched,
                ' not that conversion finished; its result is not checked.
                Return procesoConversor.Start()
            Catch ex As Exception
                Return False
            End Try

        Else
            Return False
        End If

    End Function

    <ComVisible(True)>
    Public Function validoPassword(rutCertificado As String, password As String) As Boolean
        Dim ConstructorCertificado As Org.BouncyCastle.Pkcs.Pkcs12Store

        ' False comes only from an exception while opening the file or in CrearPkcs12Store; every
        ' other path reaches the final Return True.
        Try
            If System.IO.File.Exists(rutCertificado) Then
                Dim fichero As System.IO.FileStream
                fichero = New System.IO.FileStream(rutCertificado, System.IO.FileMode.Open,
                                                   System.IO.FileAccess.Read)
                ConstructorCertificado = CrearPkcs12Store(fichero, password.ToCharArray)

            End If
        Catch
            Return False

        End Try
        Return True
    End Function


End Class
