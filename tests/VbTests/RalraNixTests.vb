' Exercises the PDF library's conversion, signing, encryption, timestamping and metadata calls on
' material made at test time. A shared module creates per-test folders, PFX files, PDFs and
' images, forces the private licence flag on, and counts the signatures that iText verifies. Each
' test then calls one PdfNet entry point and checks the file or bytes it produces. Timestamp tests
' start a local authority on their own fixed port and stop it in Finally. Several tests place
' files, registry keys or fonts relative to the current folder, and the class belongs to the PDF
' collection, so it is not run in parallel with other classes of that collection.
Imports System.IO
Imports System.Reflection
Imports iTextSharp.text.pdf
Imports Org.BouncyCastle.Tsp
Imports RalraNix
Imports Xunit

''' <summary>
''' Test material shared by the PDF tests: a PFX made at test time, a PDF, an image, and the licence state set as
''' the licence check would set it (the check itself always refuses here).
''' </summary>
Friend Module PruebasPdf
    ''' <summary>
    ''' Each call returns a new empty folder under the temp path, named with a GUID so that calls do
    ''' not share a folder.
    ''' </summary>
    Friend Function Carpeta() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "pdf_" & Guid.NewGuid().ToString("N"))).FullName
    End Function

    ''' <param name="conEmisor">The signer's certificate is issued by a test authority, and the file holds both.</param>
    Friend Function CrearPfx(ruta As String, password As String, Optional conEmisor As Boolean = False) As String
        ' Creates a 2048-bit RSA key pair for the signer. When conEmisor is set, a second pair
        ' becomes the issuer; otherwise the signer's own pair signs its certificate, which makes
        ' it self-signed.
        Dim claves As New Org.BouncyCastle.Crypto.Generators.RsaKeyPairGenerator()
        claves.Init(New Org.BouncyCastle.Crypto.KeyGenerationParameters(New Org.BouncyCastle.Security.SecureRandom(), 2048))
        Dim par = claves.GenerateKeyPair()
        Dim emisor = If(conEmisor, claves.GenerateKeyPair(), par)
        Dim nombre As New Org.BouncyCastle.Asn1.X509.X509Name("CN=Firmante de Pruebas,O=Lorvivex")
        Dim nombreEmisor = If(conEmisor, New Org.BouncyCastle.Asn1.X509.X509Name("CN=Emisor de Pruebas,O=Lorvivex"), nombre)
        ' Issues one certificate for the given subject and key, always under nombreEmisor and
        ' signed with emisor's private key. With conEmisor, the issuer's own certificate is
        ' therefore self-signed and the signer's certificate is issued by it. Validity starts a
        ' day back and runs a year ahead, and the serial is a random 62-bit positive number.
        Dim certificar = Function(sujeto As Org.BouncyCastle.Asn1.X509.X509Name, clave As Org.BouncyCastle.Crypto.AsymmetricKeyParameter)
                             Dim gen As New Org.BouncyCastle.X509.X509V3CertificateGenerator()
                             gen.SetSerialNumber(New Org.BouncyCastle.Math.BigInteger(62, New Org.BouncyCastle.Security.SecureRandom()))
                             gen.SetIssuerDN(nombreEmisor)
                             gen.SetSubjectDN(sujeto)
                             gen.SetNotBefore(Date.UtcNow.AddDays(-1))
                             gen.SetNotAfter(Date.UtcNow.AddYears(1))
                             gen.SetPublicKey(clave)
                             Return New Org.BouncyCastle.Pkcs.X509CertificateEntry(gen.Generate(New Org.BouncyCastle.Crypto.Operators.Asn1SignatureFactory("SHA256WithRSA", emisor.Private)))
                         End Function
        ' The store protects both the certificate bags and the key bag with PBE SHA-1 and 3-key
        ' Triple DES.
        Dim tresDes = Org.BouncyCastle.Asn1.Pkcs.PkcsObjectIdentifiers.PbeWithShaAnd3KeyTripleDesCbc
        Dim almacen = New Org.BouncyCastle.Pkcs.Pkcs12StoreBuilder().SetCertAlgorithm(tresDes).SetKeyAlgorithm(tresDes).Build()
        Dim entrada = certificar(nombre, par.Public)
        ' The chain lists the signer first and the issuer second.
        ' GetCertificateChain("firmante")(0) in a later test relies on that order to pick the
        ' signer.
        Dim cadena = If(conEmisor, {entrada, certificar(nombreEmisor, emisor.Public)}, {entrada})
        almacen.SetKeyEntry("firmante", New Org.BouncyCastle.Pkcs.AsymmetricKeyEntry(par.Private), cadena)
        Using fs As New FileStream(ruta, FileMode.Create)
            almacen.Save(fs, password.ToCharArray(), New Org.BouncyCastle.Security.SecureRandom())
        End Using
        Return ruta
    End Function

    ''' <summary>
    ''' Closing the Document finishes the one-page PDF while the stream is still open; the Using
    ''' then disposes the stream.
    ''' </summary>
    Friend Function CrearPdf(ruta As String, Optional texto As String = "Factura de pruebas") As String
        Using fs As New FileStream(ruta, FileMode.Create)
            Dim doc As New iTextSharp.text.Document()
            PdfWriter.GetInstance(doc, fs)
            doc.Open()
            doc.Add(New iTextSharp.text.Paragraph(texto))
            doc.Close()
        End Using
        Return ruta
    End Function

    ''' <summary>
    ''' Makes a 300x200 px image at 150 dpi, that is 2 by 1.33 inches, white with a black rectangle.
    ''' Its width is 300 / 150 * 72 = 144 pt.
    ''' </summary>
    Friend Function CrearImagen(ruta As String, formato As Imaging.ImageFormat) As String
        Using bmp As New Bitmap(300, 200)
            bmp.SetResolution(150, 150)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                g.FillRectangle(Brushes.Black, 20, 20, 100, 60)
            End Using
            bmp.Save(ruta, formato)
        End Using
        Return ruta
    End Function

    ''' <summary>Sets the private licence flag as a granted licence check would.</summary>
    Friend Function Validado(Of T)(objeto As T) As T
        ' The field is looked up on the object's runtime type. If no non-public instance field of
        ' that name exists, GetField returns Nothing and the call throws NullReferenceException.
        objeto.GetType().GetField("validado", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(objeto, True)
        Return objeto
    End Function

    ''' <summary>Verifies every signature of the PDF with iText's own CMS check; returns the number verified.</summary>
    Friend Function FirmasValidas(pdf As String, Optional password As String = Nothing) As Integer
        ' An encrypted PDF is opened with the given password as ASCII bytes; the tests pass the
        ' owner password here.
        Dim reader = If(password Is Nothing, New PdfReader(pdf), New PdfReader(pdf, Text.Encoding.ASCII.GetBytes(password)))
        Dim n As Integer = 0
        For Each nombre In reader.AcroFields.GetSignatureNames()
            ' Each signature is asserted valid, so a bad one fails the test instead of just
            ' lowering the count. A PDF with no signatures returns 0.
            Assert.True(reader.AcroFields.VerifySignature(nombre).Verify())
            n += 1
        Next
        Return n
    End Function
End Module

<Collection("PDF")>
Public Class RalraNixTests
    ''' <summary>
    ''' xUnit creates a new class instance for every test, so each test gets its own folder.
    ''' </summary>
    Private ReadOnly _dir As String = Carpeta()

    <Fact>
    Public Sub ImagenAPdfA_EscribeUnPdfAJuntoALaImagen()
        Dim pdfNet = Validado(New PdfNet())
        Dim imagen = CrearImagen(Path.Combine(_dir, "factura.png"), Imaging.ImageFormat.Png)

        ' Converting the PNG writes factura.pdf next to it, and the next lines open it by that
        ' derived path.
        Assert.True(pdfNet.convertirPDFA(imagen))

        Dim pdf = Path.Combine(_dir, "factura.pdf")
        Assert.True(pdfNet.IsPDFADocument(pdf))
        Assert.Equal(1, New PdfReader(pdf).NumberOfPages)
    End Sub

    <Fact>
    Public Sub ImagenEnMemoriaAPdf_ComoLaLlaman044Y058()
        Dim pdfNet = Validado(New PdfNet())
        ' The TIFF goes in as an open stream, with an empty second argument and the extension tif;
        ' the result is the PDF as a byte array.
        Dim bytes = pdfNet.ConvertirImagenAPDF(File.OpenRead(CrearImagen(Path.Combine(_dir, "m.tif"), Imaging.ImageFormat.Tiff)), "", "tif")

        Dim reader As New PdfReader(bytes)
        Assert.Equal(1, reader.NumberOfPages)
        Assert.InRange(reader.GetPageSize(1).Width, 1, 108) ' 300 px at no less than 200 dpi
    End Sub

    <Fact>
    Public Sub PdfAPdfA_ConvierteElMismoArchivo()
        Dim pdfNet = Validado(New PdfNet())
        Dim pdf = CrearPdf(Path.Combine(_dir, "normal.pdf"))
        ' The plain iText PDF is checked first, so the later True shows that the in-place
        ' conversion made it PDF/A.
        Assert.False(pdfNet.IsPDFADocument(pdf))

        Assert.True(pdfNet.convertirPDF_A_PDFA(pdf))

        Assert.True(pdfNet.IsPDFADocument(pdf))
    End Sub

    <Fact>
    Public Sub FirmarYEncriptar_ConPfx_FirmaVerificableYPideContrasena()
        Dim pdfNet = Validado(New PdfNet())
        Dim pdf = CrearPdf(Path.Combine(_dir, "doc.pdf"))
        Dim pfx = CrearPfx(Path.Combine(_dir, "cert.pfx"), "clave")

        ' 0 is the success code. Afterwards the file demands a password to open, yet the signature
        ' still verifies and its signer is the test certificate.
        Assert.Equal(0, pdfNet.firmarYEncriptarPDF(pdf, pfx, "clave", False, "propietario", "usuario"))

        Assert.Throws(Of BadPasswordException)(Function() New PdfReader(pdf))
        Assert.Equal(1, FirmasValidas(pdf, "propietario"))
        Assert.Contains("CN=Firmante de Pruebas", pdfNet.ObtenerFirmas(pdf, "propietario").Single().SubjectDN.ToString())
    End Sub

    <Fact>
    Public Sub Firmar_ConSelladoDeTiempo_LlevaElTokenDeLaAutoridad()
        ' Each timestamp test uses its own port, so authorities from different tests do not clash.
        ' Detener in Finally frees the port even if an assertion fails.
        Dim tsa As New TimeStampAuthority.Servidor(18790)
        tsa.Iniciar()
        Try
            Dim pdfNet = Validado(New PdfNet())
            pdfNet.usarServicioSelladoTiempo = True
            pdfNet.WebSelladoTiempo = tsa.Url
            Dim pdf = CrearPdf(Path.Combine(_dir, "sellado.pdf"))

            Assert.Equal(0, pdfNet.firmarYEncriptarPDF(pdf, CrearPfx(Path.Combine(_dir, "c.pfx"), "clave"), "clave", False, "", ""))

            Dim reader As New PdfReader(pdf)
            Dim nombre = reader.AcroFields.GetSignatureNames()(0)
            Dim pkcs7 = reader.AcroFields.VerifySignature(nombre)
            Assert.True(pkcs7.Verify())
            ' The token is the authority's, over the SHA-256 of the signature value.
            pkcs7.TimeStampToken.Validate(tsa.Certificado)
            ' The raw /Contents bytes hold the DER CMS blob. ReadObject parses only the first
            ' ASN.1 object, so any zero padding after it is ignored. The single signer's signature
            ' value is then hashed with SHA-256 and compared with the token's message imprint.
            Dim contenido = reader.AcroFields.GetSignatureDictionary(nombre).GetAsString(PdfName.Contents).GetOriginalBytes()
            Dim cms As New Org.BouncyCastle.Cms.CmsSignedData(Org.BouncyCastle.Asn1.Cms.ContentInfo.GetInstance(New Org.BouncyCastle.Asn1.Asn1InputStream(contenido).ReadObject()))
            Dim valorFirma = cms.GetSignerInfos().GetSigners().Cast(Of Org.BouncyCastle.Cms.SignerInformation)().Single().GetSignature()
            Assert.Equal(System.Security.Cryptography.SHA256.Create().ComputeHash(valorFirma), pkcs7.TimeStampToken.TimeStampInfo.GetMessageImprintDigest())
        Finally
            tsa.Detener()
        End Try
    End Sub

    <Fact>
    Public Sub ConSelladoYCadenaDeDosCertificados_TiffYPdfConFirmaVerificable()
        Dim tsa As New TimeStampAuthority.Servidor(18796)
        tsa.Iniciar()
        Try
            Dim pdfNet = Validado(New PdfNet())
            pdfNet.usarServicioSelladoTiempo = True
            pdfNet.WebSelladoTiempo = tsa.Url
            Dim cadena = CrearPfx(Path.Combine(_dir, "cadena.pfx"), "clave", True)
            Dim desdeTiff = Guid.NewGuid().ToString("N") & ".pdf" ' a name alone lands in the program's folder
            Dim pdf = CrearPdf(Path.Combine(_dir, "cadena.pdf"))

            ' The TIFF is converted and signed with the two-certificate PFX into desdeTiff; 0 is
            ' success.
            Assert.Equal(0, pdfNet.ConvertirYFirmarTiff(CrearImagen(Path.Combine(_dir, "t.tif"), Imaging.ImageFormat.Tiff), desdeTiff, cadena, "clave"))
            ' The CSV pairs the document's hash with the signer's certificate, not its issuer's.
            pdfNet.ponerMetadatoCSV = True
            ' The expected CSV is computed before firmarPDF runs, because signing rewrites the
            ' file and would change its SHA-256. It is the file's SHA-256 string followed by
            ' GetCertHashString (the SHA-1 thumbprint as hex), hashed again with SHA-256.
            Dim almacen = New Org.BouncyCastle.Pkcs.Pkcs12StoreBuilder().Build()
            almacen.Load(New MemoryStream(File.ReadAllBytes(cadena)), "clave".ToCharArray())
            Dim firmante = New System.Security.Cryptography.X509Certificates.X509Certificate2(almacen.GetCertificateChain("firmante")(0).Certificate.GetEncoded())
            Dim csv = GartaRia.CalcularValoresHash.HashString_Str(GartaRia.CalcularValoresHash.HashArchivo_Str(pdf, GartaRia.CalcularValoresHash.Algorithm.SHA256) & firmante.GetCertHashString(), GartaRia.CalcularValoresHash.Algorithm.SHA256)
            Assert.Equal(0, pdfNet.firmarPDF(pdf, cadena, "clave", False))
            ' The value is stored in the document Info dictionary under the key Valor CSV.
            Assert.Equal(csv, New PdfReader(pdf).Info("Valor CSV"))

            Assert.Equal(1, FirmasValidas(desdeTiff))
            Assert.Equal(1, FirmasValidas(pdf))
            File.Delete(desdeTiff)
        Finally
            tsa.Detener()
        End Try
    End Sub

    <Fact>
    Public Sub ConSelladoDeUnaAutoridadConCadena_FirmaVerificable()
        ' The token carries the authority's chain (a root and two intermediates): with the signer's certificate the
        ' signature passes 6000 bytes.
        Dim tsa As New TimeStampAuthority.Servidor(18797, 3)
        tsa.Iniciar()
        Try
            Dim pdfNet = Validado(New PdfNet())
            pdfNet.usarServicioSelladoTiempo = True
            pdfNet.WebSelladoTiempo = tsa.Url
            Dim pdf = CrearPdf(Path.Combine(_dir, "cadenatsa.pdf"))

            ' Success plus one verified signature shows that the signature space reserved in the
            ' PDF was large enough for the longer token.
            Assert.Equal(0, pdfNet.firmarPDF(pdf, CrearPfx(Path.Combine(_dir, "t.pfx"), "clave"), "clave", False))

            Assert.Equal(1, FirmasValidas(pdf))
        Finally
            tsa.Detener()
        End Try
    End Sub

    <Fact>
    Public Sub MultiImagenEnMemoria_ConPfx_DevuelveElPdfFirmado()
        Dim pdfNet = Validado(New PdfNet())
        ' The list holds one open PNG stream, so the result carries a single signature field.
        Dim imagenes As New List(Of Stream) From {File.OpenRead(CrearImagen(Path.Combine(_dir, "m.png"), Imaging.ImageFormat.Png))}

        ' Given streams, this overload returns the signed PDF as a byte array, which the test
        ' reads without opening m.pdf.
        Dim bytes = pdfNet.ConvertirYFirmarFMultiImg(imagenes, Path.Combine(_dir, "m.pdf"), CrearPfx(Path.Combine(_dir, "m.pfx"), "clave"), "clave", False)

        Assert.NotNull(bytes)
        Assert.Single(New PdfReader(bytes).AcroFields.GetSignatureNames())
    End Sub

    <Fact>
    Public Sub MultiImagenDeBitmaps_ElLlamadorConservaSusBitmaps()
        Dim pdfNet = Validado(New PdfNet())
        Dim pagina As FreeImageAPI.FIBITMAP
        Using bmp As New Bitmap(300, 200)
            ' FreeImage copies the Bitmap into its own FIBITMAP, so disposing the Bitmap here
            ' leaves pagina usable.
            pagina = FreeImageAPI.FreeImage.CreateFromBitmap(bmp)
        End Using
        Dim pdf = Guid.NewGuid().ToString("N") & ".pdf" ' a name alone lands in the program's folder

        ' With FIBITMAP pages, the overload returns a status code, 0 for success, and writes the
        ' PDF to the relative name.
        Assert.Equal(0, pdfNet.ConvertirYFirmarFMultiImg({pagina}, pdf, CrearPfx(Path.Combine(_dir, "b.pfx"), "clave"), "clave", False))

        ' Reading a width of 300 after the call shows that pagina was not unloaded by the
        ' conversion; the test unloads it itself.
        Assert.Equal(300UI, FreeImageAPI.FreeImage.GetWidth(pagina))
        FreeImageAPI.FreeImage.Unload(pagina)
        File.Delete(pdf)
    End Sub

    <Fact>
    Public Sub GetTimestampToken_DevuelveUnTokenQueValidaConLaAutoridad()
        Dim tsa As New TimeStampAuthority.Servidor(18791)
        tsa.Iniciar()
        Try
            Dim hash = System.Security.Cryptography.SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes("documento"))
            ' Validate throws unless the token is signed by the authority's certificate, and the
            ' imprint must equal the hash that was sent.
            Dim token As New TimeStampToken(New Org.BouncyCastle.Cms.CmsSignedData(X509Utils.GetTimestampToken(tsa.Url, "", "", hash)))
            token.Validate(tsa.Certificado)
            Assert.Equal(hash, token.TimeStampInfo.GetMessageImprintDigest())
        Finally
            tsa.Detener()
        End Try
    End Sub

    <Fact>
    Public Sub Metadatos_PalabrasClaveYLectura()
        Dim pdfNet = Validado(New PdfNet())
        Dim pdf = CrearPdf(Path.Combine(_dir, "meta.pdf"))

        ' Keywords are written as one semicolon-separated string and read back unchanged.
        Assert.Equal(0, pdfNet.AgnadirPalabrasClave(pdf, "factura;proveedor"))

        Dim metadatos As Hashtable = Nothing
        ' Two LeerMetadatos overloads fill a ByRef output, either a Hashtable or a CMetaDatos;
        ' both return 0 and expose Keywords.
        Assert.Equal(0, pdfNet.LeerMetadatos(pdf, metadatos))
        Assert.Equal("factura;proveedor", metadatos("Keywords"))
        Dim cMeta As PdfNet.CMetaDatos = Nothing
        Assert.Equal(0, pdfNet.LeerMetadatos(pdf, cMeta))
        Assert.Equal("factura;proveedor", cMeta.ObtenerMetadato("Keywords"))
    End Sub

    <Fact>
    Public Sub CodigosDeError_LicenciaEntradaYCertificado()
        Dim sinLicencia As New PdfNet()
        Dim pdf = CrearPdf(Path.Combine(_dir, "e.pdf"))
        ' Without the licence flag, signing returns 10 and convertirPDFA returns False.
        ' UltimoError then still holds the message for code 10.
        Assert.Equal(10, sinLicencia.firmarYEncriptarPDF(pdf, "x", "", False, "", ""))
        Assert.False(sinLicencia.convertirPDFA(pdf))
        Assert.Equal(sinLicencia.CasoError(10), sinLicencia.UltimoError())

        Dim pdfNet = Validado(New PdfNet())
        ' With a licence, a missing input yields 3 and a certificate argument that is not a
        ' readable PFX yields 9. validoPassword answers True only for the password the PFX was
        ' saved with.
        Assert.Equal(3, pdfNet.LeerMetadatos(Path.Combine(_dir, "no.pdf"), New Hashtable()))
        Assert.Equal(9, pdfNet.firmarYEncriptarPDF(pdf, "0BADC0FFEE", "", False, "", ""))
        Dim pfx = CrearPfx(Path.Combine(_dir, "w.pfx"), "buena")
        Assert.True(pdfNet.validoPassword(pfx, "buena"))
        Assert.False(pdfNet.validoPassword(pfx, "mala"))
    End Sub

    <Fact>
    Public Sub ListaAPdfA_CadaImagenEnUnaPaginaDeSuTamano()
        Dim pdfNet = Validado(New PdfNet())
        Dim grande = Path.Combine(_dir, "grande.png")
        ' A blank 600x300 px image at the same 150 dpi, twice the width of the 300 px p.png.
        Using bmp As New Bitmap(600, 300)
            bmp.SetResolution(150, 150)
            bmp.Save(grande, Imaging.ImageFormat.Png)
        End Using
        Dim ruta = Path.Combine(_dir, "lista.pdf")
        ' This conversion reads the sRGB profile through a path relative to the current folder on Mono.
        Dim icc = Directory.CreateDirectory(Path.Combine(Environment.CurrentDirectory, "spool", "drivers", "color")).FullName
        File.Copy(Environment.GetFolderPath(Environment.SpecialFolder.System) & "\spool\drivers\color\sRGB Color Space Profile.icm", Path.Combine(icc, "sRGB Color Space Profile.icm"), True)

        ' Inputs are passed as p.png then grande, so page 1 is the 300 px image and page 2 the 600
        ' px one.
        pdfNet.ConvertirPDFA({CrearImagen(Path.Combine(_dir, "p.png"), Imaging.ImageFormat.Png), grande}, ruta)

        GC.Collect() ' the list conversion leaves its output stream to the finalizer
        ' WaitForPendingFinalizers blocks until that finalizer has run, so the output is closed
        ' before PdfReader opens it.
        GC.WaitForPendingFinalizers()
        Dim reader As New PdfReader(ruta)
        Assert.Equal(2, reader.NumberOfPages)
        Assert.Equal(reader.GetPageSize(2).Width / 2, reader.GetPageSize(1).Width, 0) ' 300 px and 600 px at one resolution
    End Sub

    <Fact>
    Public Sub ListaAPdfA_TextoYRutaInexistenteConFuenteIncrustada()
        Dim pdfNet = Validado(New PdfNet())
        Dim texto = Path.Combine(_dir, "nota.txt")
        File.WriteAllText(texto, "Nota de entrega")
        Dim ruta = Guid.NewGuid().ToString("N") & ".pdf" ' a name alone lands in the program's folder
        ' PDF/A reads the sRGB profile and Arial through paths relative to the current folder on Mono.
        Dim icc = Directory.CreateDirectory(Path.Combine(Environment.CurrentDirectory, "spool", "drivers", "color")).FullName
        File.Copy(Environment.GetFolderPath(Environment.SpecialFolder.System) & "\spool\drivers\color\sRGB Color Space Profile.icm", Path.Combine(icc, "sRGB Color Space Profile.icm"), True)
        ' DejaVu Sans is copied under the name arial.ttf into a Fonts folder one level above the
        ' current folder.
        Dim fuentes = Directory.CreateDirectory(Path.Combine(Environment.CurrentDirectory, "..", "Fonts")).FullName
        File.Copy("/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf", Path.Combine(fuentes, "arial.ttf"), True)

        ' The missing path does not fail the call: it returns 0 and the output still has two
        ' pages. Page 1's content stream holds the note text as readable bytes.
        Assert.Equal(0, pdfNet.ConvertirPDFA({texto, Path.Combine(_dir, "no existe")}, ruta))

        GC.Collect() ' the list conversion leaves its output stream to the finalizer
        GC.WaitForPendingFinalizers()
        Dim reader As New PdfReader(ruta)
        Assert.Equal(2, reader.NumberOfPages)
        Assert.Contains("Nota de entrega", Text.Encoding.Default.GetString(reader.GetPageContent(1)))
        File.Delete(ruta)
    End Sub

    <Fact>
    Public Sub PdfATif_RutaConEspaciosLlegaAlConversorComoUnArgumento()
        Dim pdfNet = Validado(New PdfNet())
        Dim pdf = CrearPdf(Path.Combine(_dir, "factura de marzo.pdf"))
        Dim conversor = Path.Combine(_dir, "conversor.sh") ' records the arguments it is given
        ' The script prints each argument on its own line to a .tmp file, then renames it to
        ' .args, so the file appears only once it is complete. A path split at its spaces would
        ' give several lines.
        File.WriteAllText(conversor, "#!/bin/sh" & vbLf & "printf '%s\n' ""$@"" > ""$0.tmp"" && mv ""$0.tmp"" ""$0.args""" & vbLf)
        Process.Start("chmod", "+x " & conversor).WaitForExit()
        Dim clave = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\PDFConversor.exe"
        ' The default value of the App Paths key names the script, so the converter lookup finds
        ' the script instead of a real executable.
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey(clave).SetValue("", conversor)
        Try
            ' ConvertirPdfATif is private, so it is called through reflection. It may return True
            ' before the script has finished, hence the polling that follows.
            Assert.True(CBool(GetType(PdfNet).GetMethod("ConvertirPdfATif", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pdfNet, {pdf})))

            Dim hasta = Date.Now.AddSeconds(10)
            While Not File.Exists(conversor & ".args") AndAlso Date.Now < hasta
                Threading.Thread.Sleep(100)
            End While
            ' Exactly one line equal to the full path shows that the path with spaces arrived as a
            ' single argument.
            Assert.Equal({pdf}, File.ReadAllLines(conversor & ".args"))
        Finally
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(clave)
        End Try
    End Sub
End Class
