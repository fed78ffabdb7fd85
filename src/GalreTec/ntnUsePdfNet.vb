' Builds PDF and PDF/A output through the shared propRalraNix object, filling its metadata and
' signature properties from an INI file before each conversion. ObtenerClavesValoresSeccionIni
' turns an INI section into a flat list of alternating keys and values, and every reader here
' walks that list in steps of two. Values written as $name$ are replaced through
' sustituirVariable. A CSV value is a SHA512 hash of the document combined with the certificate
' thumbprint. Each conversion entry point resets propRalraNix's metadata, reloads the INI, and
' only then picks the plain, PDF/A or CSV-signed path.
Imports System.IO
Imports System.Security.Cryptography

Imports GemBox.Pdf
Imports System.IO.File

' 2021.11.25 Se elimina parámetro Firma para convertirPdf_A_PdfA, pero se deja aún en la convertirPdfaConCsvYMetadatos
Public Module ntnUsePdfNet

    ''' <summary>
    ''' Shared by every method in the module, so metadata and signature settings left by one call
    ''' stay in place until the next conversion resets oMetaDatos.
    ''' </summary>
    Public propRalraNix As New RalraNix.PdfNet
    
    Public strnumseriecert As String = ""
    Public shaalgorithm As String = ""

    ''' <summary>
    ''' Set by annadirMetadatosIni from the ORGANO key and kept between calls, so a later INI
    ''' without that key reuses the previous value.
    ''' </summary>
    Public organo As String = String.Empty


    Public bRutaFijaMetadatos As Boolean = False
    ''' <summary>
    ''' When not empty, rutaIniMetadatos uses this path as it stands instead of the path under the
    ''' user's application-data folder.
    ''' </summary>
    Public sRutaFijaMetadatos As String = "" 'Ruta absoluta del ini de metadatos.	


    ' Constantes globales privadas
    '----------------------------
    Friend Const nombreSeccionFirma As String = "Firma"
    ' Estos valores son los que estaban en Webconfig, y ya no están configurables en el mismo:
    Private WebSelladoTiempo As Object = True
    Private MetadatosAdicionalesDesdeArchivo As Object = True
    Private NumSerieCertificado As Object = True

    'Dependen de Ente y de Aplicación:
    Public rutaConfiguracion As String = "Lorvivex\" & My.Resources.C_APPLICATION_NAME_CONFIG
    ''' <summary>
    ''' Combined with rutaConfiguracion under ApplicationData by rutaIniMetadatos when no fixed path
    ''' is set.
    ''' </summary>
    Public nombreArchivoIniMetadatos As String = "Metadatos.ini"
    Public nombreSeccionMetadatos As String = "Metadatos"

    ''' <summary>
    ''' Obtiene las claves-valor de la sección de metadatos que se vayan a añadir al PDF, distingue las líneas en blanco.
    ''' </summary>
    ''' <param name="inifile">La ruta física del archivo .ini que contiene los metadatos</param>
    ''' <param name="section">El nombre de la sección que contiene los metadatos</param>
    ''' <returns>Lista de String con claves y valores alternos</returns>
    Public Function ObtenerClavesValoresSeccionIni(ByVal inifile As String, ByVal section As String) As List(Of String)

        ' Read with the system default ANSI code page unless the file starts with a byte order
        ' mark.
        Dim sr As New System.IO.StreamReader(inifile, System.Text.Encoding.Default)
        Dim l As String
        Dim aList As New List(Of String)
        Dim start As Boolean = False
        While sr.Peek <> -1
            l = sr.ReadLine
            ' The header must match the whole line apart from letter case, so leading or trailing
            ' spaces around "[Section]" prevent a match.
            If LCase(l) = "[" & LCase(section) & "]" Then
                start = True
            ElseIf start Then
                ' A blank line or the next section header ends collection, but a later repeat of
                ' the same header starts it again.
                If Trim(l) <> "" AndAlso Mid(l, 1, 1) <> "[" Then
                    ' Splits at the first "=" only, so values may contain "=". A line without "=" is skipped.
                    Dim semiparsed As String() = Strings.Split(l, "=", 2)
                    ' Keys and values are only ever added together, so the list always has an even
                    ' count and callers may read index i+1 for every even i.
                    If semiparsed.Length = 2 Then
                        aList.Add(semiparsed(0))
                        aList.Add(semiparsed(1))
                    End If
                Else : start = False ' Si la línea existe pero es \r\n dejamos de coger más datos.
                End If
            End If
        End While
        sr.Close()

        ' An absent section gives an empty list, which callers treat as "nothing to add".
        Return aList
    End Function


    Public Function CalcularIdentificador(organo As String) As String
        'Mediante una regla el organo se podría cambiar si fuese necesario (delegaciones)
        Dim s As String = ""
        If String.IsNullOrEmpty(organo) Then
            organo = "000000000"
        End If

        ' Only values longer than 10 characters are cut to 9, so a 10-character value is kept
        ' whole. For example, "[A12345678]" (11 characters, with a bracket) becomes "A12345678",
        ' taken from index 1 to skip the leading bracket.
        If organo.Length > 10 Then
            If organo.Contains("[") Then
                organo = organo.Substring(1, 9)
            Else
                organo = organo.Substring(0, 9)
            End If
        End If

        ' With an empty organo the result looks like "ES_000000000_" plus the year, "_", twelve
        ' zeros and the current timestamp, so two calls within the same ten-thousandth of a second
        ' give the same identifier.
        s = "ES_" & organo & "_" & Now.Year & "_" & ("000000000000") & Format(Now, "yyyyMMddhhmmssffff")

        Return s

    End Function

    ''' <summary>
    ''' Método que añade los metadatos especificados en el archivo ini a propRalraNix.
    ''' </summary>
    ''' <param name="rutaIni">Ruta física del archivo .ini de metadatos</param>
    ''' <returns>Boolean, true si se añadió al menos uno</returns>
    ''' <remarks>El archivo de metadatos no debe estar en \Windows\ por problemas de serización.</remarks>
    Public Function annadirMetadatosIni(ByVal rutaIni As String) As Boolean
        If Not File.Exists(rutaIni) Then Return False
        Dim sClaveValorMD() As String = Nothing
        sClaveValorMD = ObtenerClavesValoresSeccionIni(rutaIni, nombreSeccionMetadatos).ToArray
        If sClaveValorMD.Length = 0 Then Return False
        ' The first key equal to ORGANO, ignoring case and spaces, wins. It must be read before
        ' the substitution loop below, which passes it to $identificador$.
        For n = 0 To sClaveValorMD.Length - 1 Step 2
            If sClaveValorMD(n).ToUpper.Trim = "ORGANO" Then
                organo = sClaveValorMD(n + 1)
                Exit For
            End If
        Next
        ' Only odd indices are checked, so substitution applies to values and never to keys. Array
        ' elements are passed ByRef, so each value is replaced in place, e.g. "$fechahora$"
        ' becomes the current timestamp.
        For iValor = 1 To sClaveValorMD.Length - 1 Step 2
            If sClaveValorMD(iValor).StartsWith("$") And sClaveValorMD(iValor).EndsWith("$") Then
                sustituirVariable(sClaveValorMD(iValor), organo)
            End If
        Next
        ' Reset before the scan so the flag reflects only this file. A CSV key does not add
        ' metadata itself; it only asks the caller to compute and add the hash.
        propRalraNix.ponerMetadatoCSV = False
        Dim i As Integer
        For i = 0 To sClaveValorMD.Length - 1 Step 2
            ' This comparison is not trimmed, so " CSV" would be stored as ordinary metadata
            ' instead of setting the flag.
            If sClaveValorMD(i).ToUpper = "CSV" OrElse sClaveValorMD(i).ToUpper = "VALOR CSV" Then
                propRalraNix.ponerMetadatoCSV = True
            Else
                propRalraNix.oMetaDatos.AnnadirMetaDato(sClaveValorMD(i), sClaveValorMD(i + 1))
            End If
        Next
        Return True
    End Function
    Private Function annadirMetadatoCSV(ByVal rutaDocumento As String, ByVal rutaCertificado As String, ByVal password As String) As Boolean
        Dim hashDocumentoYCertificado As String = String.Empty
        hashDocumentoYCertificado = obtenerHashDocumentoYCertificado(rutaCertificado, password, rutaDocumento)
        If Not String.IsNullOrEmpty(hashDocumentoYCertificado) Then
            propRalraNix.oMetaDatos.AnnadirMetaDato("CSV", hashDocumentoYCertificado)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns Nothing when the certificate cannot be resolved, which annadirMetadatoCSV reports as
    ''' False.
    ''' </summary>
    Private Function obtenerHashDocumentoYCertificado(ByVal rutaCertificado As String, ByVal Password As String, ByVal rutaFichero As String) As String
        Dim sHashCertificado As String = obtenerHashCertificado(rutaCertificado, Password)
        If sHashCertificado Is Nothing Then Return Nothing
        ' The string form of the document's SHA512 hash is joined to the certificate hash string,
        ' and that combined text is hashed again with SHA512, so the value changes if either the
        ' file or the certificate changes.
        Return GartaRia.CalcularValoresHash.HashString_Str(GartaRia.CalcularValoresHash.HashArchivo_Str(rutaFichero, GartaRia.CalcularValoresHash.Algorithm.SHA512) & sHashCertificado, GartaRia.CalcularValoresHash.Algorithm.SHA512)
    End Function
    Private Function obtenerHashCertificado(ByVal rutaCertificado As String, ByVal Password As String) As String
        Dim almacenPfx As Org.BouncyCastle.Pkcs.Pkcs12Store
        Dim bandera As Boolean = True
        Dim xcert2 As X509Certificates.X509Certificate2 = Nothing
        ' A path that is not an existing file is treated as a certificate serial number and looked
        ' up in the local machine's personal store. The first match is used.
        If Not File.Exists(rutaCertificado) Then
            bandera = False
            Dim st As X509Certificates.X509Store = Nothing
            Try
                st = New X509Certificates.X509Store(X509Certificates.StoreName.My, X509Certificates.StoreLocation.LocalMachine)
                st.Open(X509Certificates.OpenFlags.ReadOnly)
                Dim array2 As System.Security.Cryptography.X509Certificates.X509Certificate2Collection = st.Certificates.Find(X509Certificates.X509FindType.FindBySerialNumber, CType(rutaCertificado, Object), False)
                If array2.Count() > 0 Then
                    xcert2 = array2(0)
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            Finally
                st.Close()
            End Try
        End If

        If bandera Then
            ' Password is required here; the PKCS#12 store is opened from the file with it.
            Dim fout As New FileStream(rutaCertificado, FileMode.Open, FileAccess.Read)
            almacenPfx = CrearPkcs12Store(fout, Password.ToCharArray)
        End If

        Try
            Dim strkey As String
            If bandera Then
                ' Picks the first alias that holds a private key. The key and its chain are read
                ' under that alias below.
                For Each strkey In almacenPfx.Aliases
                    If almacenPfx.IsKeyEntry(strkey) Then
                        Exit For
                    End If
                Next
                Dim pvtkey As Org.BouncyCastle.Crypto.AsymmetricKeyParameter = almacenPfx.GetKey(strkey).Key
                Dim chain As Org.BouncyCastle.Pkcs.X509CertificateEntry() = almacenPfx.GetCertificateChain(strkey)
                Dim count As Integer = chain.Length - 1
                Dim certs(count) As Org.BouncyCastle.X509.X509Certificate
                For i As Integer = 0 To chain.Length - 1
                    certs(i) = chain(i).Certificate
                Next
                ' Rebuilds a store holding only the first certificate of the chain and its private
                ' key, then saves and reloads it as an X509Certificate2. The thumbprint therefore
                ' comes from that certificate alone.
                Dim temppks As Org.BouncyCastle.Pkcs.Pkcs12Store = CrearPkcs12Store()
                Dim newalias = certs(0).SubjectDN.ToString
                Dim certent As New Org.BouncyCastle.Pkcs.X509CertificateEntry(certs(0))
                temppks.SetCertificateEntry(newalias, certent)
                Dim kentry As New Org.BouncyCastle.Pkcs.AsymmetricKeyEntry(pvtkey)
                temppks.SetKeyEntry(newalias, kentry, New Org.BouncyCastle.Pkcs.X509CertificateEntry() {certent})
                Dim sr As New Org.BouncyCastle.Security.SecureRandom()
                Dim ms3 As New MemoryStream
                temppks.Save(ms3, Password.ToCharArray, sr)
                xcert2 = New X509Certificates.X509Certificate2(ms3.ToArray, Password, X509Certificates.X509KeyStorageFlags.Exportable Or X509Certificates.X509KeyStorageFlags.PersistKeySet)

            End If
        Catch ex As Exception
            ' Any failure while reading the store or rebuilding the certificate gives Nothing
            ' instead of an exception.
            Return Nothing
        End Try
        ' GetCertHashString returns the certificate's SHA-1 thumbprint as a hexadecimal string.
        Return xcert2.GetCertHashString()
    End Function

    ' PRIVADAS
    '---------

#Region "Funciones para sustituciones"
    Private Function GetCadenasDeVariables(ByVal miCadena As String, ByVal OpenDelimiter As String, ByVal CloseDelimiter As String) As List(Of String)
        Dim myarray As New List(Of String)
        Dim objStart As Integer
        Dim objEnd As Integer
        Dim debug As Integer = 0
        ' Delimiters are consumed in pairs, left to right. For "a $x$ b $y$" the result is x and
        ' y; text between a closing and the next opening delimiter is never returned, and a lone
        ' trailing opener is ignored.
        Do ' hasta que no hayan cadenas que procesar
            ' buscar el inicio del objeto
            objStart = miCadena.IndexOf(OpenDelimiter, debug)
            If objStart < 0 Then ' no hay mas cadenas que coger return
                debug = -1
                Return myarray
            End If
            ' Buscar su fin
            objStart += OpenDelimiter.Length
            objEnd = miCadena.IndexOf(CloseDelimiter, objStart)
            If objEnd < 0 Then ' no hay mas cadenas que coger return
                debug = -1
                Return myarray
            End If
            ' Searching resumes after the closing delimiter, so it cannot also serve as the next
            ' opener.
            debug = objEnd + CloseDelimiter.Length

            myarray.Add(miCadena.Substring(objStart, objEnd - objStart))

        Loop While debug <= miCadena.Length - 1
        Return myarray
    End Function

    Private Sub CambiarVariables(ByRef cadena As String)
        Dim listaVariables As List(Of String) = GetCadenasDeVariables(cadena, "$", "$")

        Dim sClaveValorMD() As String = Nothing

        ' Calling rutaIniMetadatos here may create the INI from the embedded template as a side
        ' effect.
        sClaveValorMD = ObtenerClavesValoresSeccionIni(rutaIniMetadatos, nombreSeccionMetadatos).ToArray
        ' If the metadata section is empty, the text is returned with its $variables$ untouched.
        If sClaveValorMD.Length = 0 Then Exit Sub

        ' This local organo shadows the module field, so this routine neither reads nor changes
        ' the shared value.
        Dim organo As String = String.Empty
        For n = 0 To sClaveValorMD.Length - 1 Step 2
            If sClaveValorMD(n).ToUpper.Trim = "ORGANO" Then
                organo = sClaveValorMD(n + 1)
                Exit For
            End If
        Next

        Dim strVariable As String = String.Empty
        Dim strValor As String = String.Empty

        For Each variableActual As String In listaVariables
            strVariable = "$" & variableActual & "$"
            sustituirVariable(strVariable, organo)
            ' Unknown names come back from sustituirVariable unchanged, so the Replace leaves them
            ' as written.
            cadena = cadena.Replace("$" & variableActual & "$", strVariable)
        Next

    End Sub

    Public Function rutaIniMetadatos() As String
        Dim RutaIni As String = ""
        If Not String.IsNullOrEmpty(sRutaFijaMetadatos) Then
            RutaIni = sRutaFijaMetadatos
        Else
            RutaIni = IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), rutaConfiguracion), nombreArchivoIniMetadatos)
        End If

        ' The file is created only when its folder already exists, so a missing folder gives a
        ' path to a file that does not exist, and readers return False or empty.
        If Not IO.File.Exists(RutaIni) And IO.Directory.Exists(IO.Path.GetDirectoryName(RutaIni)) Then
            Dim fs As FileStream = IO.File.Create(RutaIni)
            ' The template is written as UTF-8 with a byte order mark.
            Dim info As Byte() = New System.Text.UTF8Encoding(True).GetBytes(My.Resources.MetadatosPDF)
            fs.Write(info, 0, info.Length)
            fs.Close()
        End If
        Return RutaIni
    End Function
    Public Sub sustituirVariable(ByRef variable As String, ByVal organo As String)
        ' Matching ignores letter case, so "$FechaHora$" is also replaced.
        Select Case variable.ToLower
            Case "$software+version$"
                variable = My.Resources.C_APPLICATION_NAME
            Case "$referenciahomologacion$"
                variable = "0520A319F218D85C"
            Case "$marcahora$"
                ' Hour and minute are zero-padded and the offset is the local one.
                variable = Format(Now, "yyyy-MM-ddTHH:mmzzz")
            Case "$fechahora$"
                variable = Format(Now, "yyyy-MM-ddThh:mm:ss")
            Case "$identificador$"
                variable = CalcularIdentificador(organo)
            Case "$tipoexpediente$"
                variable = "Expediente_tipo"
            Case "$organo$"
                variable = "ORGANO_ES"
            Case Else
                ' Unknown names leave the argument as it was.
                Exit Sub
        End Select
    End Sub

#End Region

#Region "Sellado de tiempo"

#End Region
#Region "PropiedadesUsuarioFirmarPDF"
    ''' <summary>
    ''' Reads the Firma section of the same INI file. Returns False, leaving signature properties
    ''' unchanged, when the file is missing or the section has no entries.
    ''' </summary>
    Public Function annadirPropiedadesFirmaMetadatosIni(ByVal rutaIni As String) As Boolean
        Dim bWebRazon As Boolean = False
        Dim bWebLocalizacion As Boolean = False

        If Not File.Exists(rutaIni) Then Return False
        Dim sClaveValorMD() As String = Nothing
        sClaveValorMD = ObtenerClavesValoresSeccionIni(rutaIni, nombreSeccionFirma).ToArray
        If sClaveValorMD.Length = 0 Then Return False

        For i = 0 To sClaveValorMD.Length - 1 Step 2
            If sClaveValorMD(i).ToUpper.Trim = "RAZONFIRMA" Then
                propRalraNix.RazondeFirma = sClaveValorMD(i + 1)
                bWebRazon = True
            ElseIf sClaveValorMD(i).ToUpper.Trim = "LOCALIZACION" Then
                propRalraNix.Localizacion = sClaveValorMD(i + 1)
                bWebLocalizacion = True
            End If
        Next
        ' Defaults apply only when the key is absent. A key present with an empty value keeps the
        ' empty value.
        If Not bWebRazon Then
            propRalraNix.RazondeFirma = "Documento Certificado"
        End If
        If Not bWebLocalizacion Then
            propRalraNix.Localizacion = "España"
        End If
        Return True
    End Function

    Private Function ObtenerTextoPersonalizadoFirmaVisible(ByVal rutaIni As String) As String

        Dim textoPersonalizado As String = String.Empty
        If Not File.Exists(rutaIni) Then Return textoPersonalizado

        Dim sClaveValorMD() As String = Nothing
        sClaveValorMD = ObtenerClavesValoresSeccionIni(rutaIni, nombreSeccionFirma).ToArray
        If sClaveValorMD.Length = 0 Then Return textoPersonalizado

        For i = 0 To sClaveValorMD.Length - 1 Step 2
            ' Only the first TEXTOPERSONALIZADO entry is used. A missing key gives an empty
            ' string, which CambiarVariables leaves empty.
            If sClaveValorMD(i).ToUpper.Trim = "TEXTOPERSONALIZADO" Then
                textoPersonalizado = sClaveValorMD(i + 1)
                Exit For
            End If
        Next
        CambiarVariables(textoPersonalizado) 'Reemplaza los valores de $valores$ por los valores reales
        Return textoPersonalizado
    End Function


#End Region

#Region "Convertir a PDFA o PDF"
    Public Function ConvertirImagenToPDF(ByVal InputFilePath As String, ByVal ToPDFA As Boolean, ByVal firmarElectronicamente As Boolean, ByVal agnadirMetadatos As Boolean) As Boolean
        ' The non-PDF/A branch skips metadata entirely, so propRalraNix keeps whatever metadata a
        ' previous call left.
        If ToPDFA Then

            propRalraNix.oMetaDatos = New RalraNix.PdfNet.CMetaDatos()
            propRalraNix.ponerMetadatoCSV = False
            ' The CSV path is taken only when the INI asks for CSV and a signature is requested.
            ' Otherwise the loaded metadata goes to a plain PDF/A conversion, where
            ' agnadirMetadatos decides whether it is used.
            If CType(MetadatosAdicionalesDesdeArchivo, Boolean) Then
                annadirMetadatosIni(rutaIniMetadatos)
                If propRalraNix.ponerMetadatoCSV Then
                    If firmarElectronicamente Then
                        Return propRalraNix.convertirPDFAconCSVYMetadatos(InputFilePath, CType(NumSerieCertificado, String), "")
                    End If
                End If
            End If
            Return propRalraNix.convertirPDFA(InputFilePath, agnadirMetadatos)
        Else
            Return propRalraNix.convertirPDF(InputFilePath)
        End If
    End Function

    Public Function ConvertirPDFToPDFA(ByVal InputFilePath As String, ByVal firmarElectronicamente As Boolean, ByVal agnadirMetadatos As Boolean, Optional ByVal stream As IO.Stream = Nothing) As Boolean

        ' Metadata and the CSV flag are reset first so that nothing from an earlier conversion
        ' leaks into this one.
        propRalraNix.oMetaDatos = New RalraNix.PdfNet.CMetaDatos()
        propRalraNix.ponerMetadatoCSV = False
        If CType(MetadatosAdicionalesDesdeArchivo, Boolean) Then
            annadirMetadatosIni(rutaIniMetadatos)
            If propRalraNix.ponerMetadatoCSV Then 'Añade el metadato solo si se ha indicado en el ini
                If firmarElectronicamente Then
                    Return propRalraNix.convertirPDF_A_PDFAconCSVYMetadatos(InputFilePath, CType(NumSerieCertificado, String), "")
                End If
            End If
        End If
        ' The optional stream is passed through unchanged. The CSV-signed path above does not
        ' receive it.
        Return propRalraNix.convertirPDF_A_PDFA(InputFilePath, agnadirMetadatos, stream)
    End Function
#End Region


End Module
