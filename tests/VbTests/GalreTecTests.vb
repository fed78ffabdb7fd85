' Tests SignPdf: signing with a PFX, encrypting, PAdES time stamps from a local authority, error
' codes, image-to-PDF, merge, split, text extraction and PDF to bitmaps or TIFF. They also test
' NTPClient against a local SNTP server, metadata INI reading, LogearApp and the certificate hash.
' Each instance gets its own folder through Carpeta. Each signer is passed through Validado before
' use; a SignPdf that skips it fails with 9901. Results are checked with iTextSharp, BouncyCastle
' and FirmasValidas, not only with SignPdf's own answers. Being in the xUnit collection "PDF",
' these tests do not run in parallel with the other tests of that collection.
Imports System.IO
Imports GalreTec
Imports iTextSharp.text.pdf
Imports Xunit

<Collection("PDF")>
Public Class GalreTecTests
    Private ReadOnly _dir As String = Carpeta()

    ' SignPDF as 046 and 057 call it: PDF, its password, certificate (PFX path or store serial), SHA, output, and
    ' the visible-signature, encryption and time-stamp options.
    Private Function Firmar(sign As SignPdf, pdf As Object, pfx As String, salida As String, Optional encriptar As Boolean = False, Optional urlTsa As String = "") As Boolean
        ' Only the PDF, the certificate, the output, the encryption flag and the TSA URL vary, and
        ' the SHA is "256". Time stamping is on exactly when urlTsa is not empty. "admin" is the
        ' password that later opens the encrypted output.
        Return sign.SignPDF(pdf, "", True, pfx, "256", salida, "", False, "", False, False, encriptar, "admin", "usuario", False, False, False, 1,
                            urlTsa <> "", urlTsa, "", "", False, False, 0, 0, 0, 0, False, 0, "", False, False, False, 0)
    End Function

    <Fact>
    Public Sub SignPDF_ConPfx_FirmaQueVerificaOtroLector()
        Dim sign = Validado(New SignPdf())
        Dim salida = Path.Combine(_dir, "firmado.pdf")

        Assert.True(Firmar(sign, CrearPdf(Path.Combine(_dir, "doc.pdf")), CrearPfx(Path.Combine(_dir, "c.pfx"), ""), salida), sign.lastError)

        ' 9900 is the success code, alongside the True result.
        Assert.Equal(9900, sign.idError)
        Assert.Equal(1, FirmasValidas(salida))
        ' The signed bytes are checked three ways: an independent reader, SignPdf's
        ' VerifySignature, and estaFirmado returning 1.
        Assert.True(sign.VerifySignature(File.ReadAllBytes(salida)))
        Assert.Equal(1, sign.estaFirmado(salida, ""))
    End Sub

    <Fact>
    Public Sub SignPDF_Encriptado_PideLaContrasena()
        Dim sign = Validado(New SignPdf())
        Dim salida = Path.Combine(_dir, "cifrado.pdf")

        Assert.True(Firmar(sign, CrearPdf(Path.Combine(_dir, "doc.pdf")), CrearPfx(Path.Combine(_dir, "c.pfx"), ""), salida, encriptar:=True), sign.lastError)

        ' The encrypted output cannot be opened without a password. "admin" opens it, and the
        ' signature is still valid.
        Assert.Throws(Of BadPasswordException)(Function() New PdfReader(salida))
        Assert.Equal(1, FirmasValidas(salida, "admin"))
    End Sub

    <Fact>
    Public Sub SignPDF_ConSelladoDeTiempo_PadesConTokenDeLaAutoridad()
        ' The local time-stamp authority listens on port 18792. Detener runs in Finally, so the
        ' port is released even when an assertion fails.
        Dim tsa As New TimeStampAuthority.Servidor(18792)
        tsa.Iniciar()
        Try
            Dim sign = Validado(New SignPdf())
            Dim salida = Path.Combine(_dir, "pades.pdf")

            Assert.True(Firmar(sign, CrearPdf(Path.Combine(_dir, "doc.pdf")), CrearPfx(Path.Combine(_dir, "c.pfx"), ""), salida, urlTsa:=tsa.Url), sign.lastError)

            Dim reader As New PdfReader(salida)
            Dim pkcs7 = reader.AcroFields.VerifySignature(reader.AcroFields.GetSignatureNames()(0))
            Assert.True(pkcs7.Verify())
            ' Validate throws unless the token inside the signature was signed by this authority's
            ' certificate.
            pkcs7.TimeStampToken.Validate(tsa.Certificado)
        Finally
            tsa.Detener()
        End Try
    End Sub

    <Fact>
    Public Sub SignPDF_ErroresDeLicenciaCertificadoYDestino()
        Dim sinLicencia As New SignPdf()
        ' An unvalidated signer fails with 9901 while given a certificate string that is not a
        ' PFX.
        Assert.False(Firmar(sinLicencia, CrearPdf(Path.Combine(_dir, "a.pdf")), "x", Path.Combine(_dir, "o.pdf")))
        Assert.Equal(9901, sinLicencia.idError)

        Dim sign = Validado(New SignPdf())
        ' a.pdf exists from the call above. A certificate string that yields no certificate gives
        ' 9902.
        Assert.False(Firmar(sign, Path.Combine(_dir, "a.pdf"), "0BADC0FFEE", Path.Combine(_dir, "o.pdf")))
        Assert.Equal(9902, sign.idError)
        Dim existente = CrearPdf(Path.Combine(_dir, "existe.pdf"))
        ' An output path that already exists gives 9903, even with a usable PFX.
        Assert.False(Firmar(sign, Path.Combine(_dir, "a.pdf"), CrearPfx(Path.Combine(_dir, "c.pfx"), ""), existente))
        Assert.Equal(9903, sign.idError)
    End Sub

    <Fact>
    Public Sub ImagenAPdf_UnaPaginaConLaImagen()
        Dim sign = Validado(New SignPdf())
        Dim pdf = sign.ConvertirImagenAPdf(File.OpenRead(CrearImagen(Path.Combine(_dir, "i.png"), Imaging.ImageFormat.Png)))

        Dim reader As New PdfReader(pdf)
        Assert.Equal(1, reader.NumberOfPages)
        ' A "/XObject" entry in the bytes shows that the image is embedded in the page.
        Assert.Contains("/XObject", Text.Encoding.ASCII.GetString(pdf))
    End Sub

    <Fact>
    Public Sub UnirPdfsYCapaDeTexto()
        Dim sign = Validado(New SignPdf())
        Dim unido = sign.Merge(New List(Of Byte()) From {File.ReadAllBytes(CrearPdf(Path.Combine(_dir, "1.pdf"), "Primera")),
                                                        File.ReadAllBytes(CrearPdf(Path.Combine(_dir, "2.pdf"), "Segunda"))}, False)

        Assert.Equal(2, New PdfReader(unido).NumberOfPages)
        Dim texto = sign.getTextLayerFromPDF(New MemoryStream(unido), "")
        Assert.Contains("Primera", texto)
        Assert.Contains("Segunda", texto)
    End Sub

    <Fact>
    Public Sub PdfAImagenes_UnBitmapPorPaginaALaResolucion()
        Dim sign = Validado(New SignPdf())
        ' One bitmap per page at 200 dpi. An A4 page is 595 pt wide: 595 / 72 × 200 ≈ 1653 px,
        ' inside the range checked below.
        Dim paginas = sign.GetListBMPDesdePDF_aByte(File.ReadAllBytes(CrearPdf(Path.Combine(_dir, "p.pdf"))))

        Assert.True(paginas.Count = 1, sign.lastError)
        Assert.Equal(200, CInt(paginas(0).HorizontalResolution))
        Assert.InRange(paginas(0).Width, 1600, 1700) ' A4: 595 pt at 200 dpi
    End Sub

    <Fact>
    Public Sub PdfATiff_UnaPaginaPorPagina()
        Dim sign = Validado(New SignPdf())
        Dim unido = sign.Merge(New List(Of Byte()) From {File.ReadAllBytes(CrearPdf(Path.Combine(_dir, "1.pdf"))), File.ReadAllBytes(CrearPdf(Path.Combine(_dir, "2.pdf")))}, False)
        File.WriteAllBytes(Path.Combine(_dir, "dos.pdf"), unido)
        Dim tif = Path.Combine(_dir, "dos.tif")

        ' The two merged one-page PDFs become a TIFF with 2 frames, also at 200 dpi.
        Assert.True(sign.crearTifDesdePDF(Path.Combine(_dir, "dos.pdf"), tif))

        Using imagen = Image.FromFile(tif)
            Assert.Equal(2, imagen.GetFrameCount(Imaging.FrameDimension.Page))
            Assert.Equal(200, CInt(imagen.HorizontalResolution))
        End Using
    End Sub

    <Fact>
    Public Sub NTPClient_LeeLaHoraDelServidor()
        ' Port 0 lets the system pick a free port, which Puerto then reports.
        Dim servidor As New SntpServer.Servidor(0)
        servidor.Iniciar()
        Try
            Dim cliente As New NTPClient("127.0.0.1")
            ' The client's private port field is pointed at the local server, and the returned
            ' time must be within 5 seconds of the local clock.
            GetType(NTPClient).GetField("puerto", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(cliente, servidor.Puerto)
            cliente.Connect(False)
            Dim hora = cliente.ReceiveTimestamp
            Assert.InRange(hora, Date.Now.AddSeconds(-5), Date.Now.AddSeconds(5))
        Finally
            servidor.Detener()
        End Try
    End Sub

    <Fact>
    Public Sub DividirPorPaginas_OrigenEnMayusculasSeConserva()
        Dim sign = Validado(New SignPdf())
        ' An upper-case name and extension. Splitting into one-page parts must leave this source
        ' file in place with both of its pages.
        Dim origen = Path.Combine(_dir, "FACTURA.PDF")
        File.WriteAllBytes(origen, sign.Merge(New List(Of Byte()) From {File.ReadAllBytes(CrearPdf(Path.Combine(_dir, "1.pdf"))),
                                                                      File.ReadAllBytes(CrearPdf(Path.Combine(_dir, "2.pdf")))}, False))

        Dim partes = sign.SplitPdfsByteNumeroPaginas(File.ReadAllBytes(origen), origen, 1)

        Assert.Equal(2, partes.Count)
        Assert.True(File.Exists(origen))
        Assert.Equal(2, New PdfReader(origen).NumberOfPages)
    End Sub

    <Fact>
    Public Sub SignPDF_ConOpcionesYMetadatos_ElFirmadoLlevaLosMetadatosYUnPeriodoDeDiciembreRevisaSuFecha()
        Dim ini = Path.Combine(_dir, "Metadatos.ini")
        File.WriteAllText(ini, "[Firma]" & vbCrLf & "RazonFirma=Pruebas" & vbCrLf)
        ' The static path and the instance's path both point at the INI. The static one is cleared
        ' once the call returns.
        RalraNix.ntnUsePdfNet.sRutaFijaMetadatos = ini
        Dim sign = Validado(New SignPdf())
        sign.CarpetaBase = _dir
        sign.sRutaFijaMetadatos = ini

        Dim respuesta = sign.SignPDF(New OpcionesFirmaDocumentos.Atributos With {.ExtensionArchivoOrigen = "pdf", .NombreDoc = "conmetadatos", .Metadatos = True,
            .NumSerieCertificado = CrearPfx(Path.Combine(_dir, "c.pfx"), ""), .Archivo = File.ReadAllBytes(CrearPdf(Path.Combine(_dir, "doc.pdf")))})
        RalraNix.ntnUsePdfNet.sRutaFijaMetadatos = ""

        ' 200 means success. The output is named from NombreDoc inside CarpetaBase.
        Assert.Equal(200, respuesta.Id)
        Dim firmado = Path.Combine(_dir, "conmetadatos.pdf")
        Assert.Equal(1, FirmasValidas(firmado))
        Assert.True(New PdfReader(firmado).Info.ContainsKey("Referencia de Homologacion"))
        ' Importing it into a December period with a November date refuses it.
        Dim indice As New Xml.XmlDocument()
        indice.LoadXml("<FACTURAS><FACTURA pdffirmado=""" & firmado & """ numerofactura=""F1"" numeroregistro=""1"" fecha=""01/11/2024"" total=""121""/></FACTURAS>")
        ' The period is December 2024 but the invoice date is 01/11/2024, so nothing is returned
        ' and lastError starts with "VERIFIQUE LA FECHA".
        Assert.Null(sign.ImportarXML(indice, New CCuentaExplotacionSignPDF(), "", 12, 2024))
        Assert.StartsWith("VERIFIQUE LA FECHA", sign.lastError)
        ' In its own month, a supplier with a country keeps the country and the invoice's tax records.
        indice.LoadXml("<FACTURAS><FACTURA pdffirmado=""" & firmado & """ numerofactura=""F1"" numeroregistro=""1"" fecha=""01/11/2024"" total=""121""><PROVEEDOR nif=""B1"" pais=""ES""/><REGISTROSIVA><REGISTROIVA tipo=""21"" baseimponible=""100"" iva=""21""/></REGISTROSIVA></FACTURA></FACTURAS>")
        Dim cierre As New Xml.XmlDocument()
        ' With the period set to November 2024, the export keeps the supplier's country as
        ' EMISOR/PAIS and the tax base 100.
        cierre.Load(New MemoryStream(sign.ImportarXML(indice, New CCuentaExplotacionSignPDF(), "", 11, 2024).ToArray()))
        Assert.Equal("ES", cierre.SelectSingleNode("//FACTURA/EMISOR/PAIS")?.InnerText)
        Assert.Equal("100", cierre.SelectSingleNode("//FACTURA/REGISTROSIVA/REGISTROIVA/BASEIMPONIBLE")?.InnerText)
    End Sub

    <Fact>
    Public Sub LogearApp_GuardarLaConfiguracionNoBorraElLogNiLeeSusLineas()
        Dim logearApp = GetType(SignPdf).Assembly.GetType("GalreTec.LogearApp")
        ' LogearApp is reached by reflection through SignPdf's assembly, and its shared methods
        ' are called with no instance.
        Dim llamar = Function(nombre As String, args As Object()) logearApp.GetMethod(nombre).Invoke(Nothing, args)
        llamar("AñadirLog", {"antes de guardar", ""})
        llamar("AñadirConfig", {"0BADC0FFEE"})
        llamar("AñadirLog", {"despues de guardar", ""})

        ' Storing the configuration leaves the log's earlier line in the log file, and LeerConfig
        ' returns exactly the stored value.
        Assert.Equal("0BADC0FFEE", llamar("LeerConfig", {}))
        Assert.Contains("antes de guardar", File.ReadAllText(CStr(llamar("RutaLog", {}))))
    End Sub

    <Fact>
    Public Sub IniDeMetadatos_UnaLineaSinIgualNoCortaLaLectura()
        Dim ini = Path.Combine(_dir, "m.ini")
        ' A "; comment" line without "=" comes before the key. Reading goes on past it and returns
        ' the flat key-value sequence.
        File.WriteAllText(ini, "[Firma]" & vbCrLf & "; comentario" & vbCrLf & "RazonFirma=Pruebas" & vbCrLf)

        Assert.Equal(New String() {"RazonFirma", "Pruebas"}, RalraNix.ntnUsePdfNet.ObtenerClavesValoresSeccionIni(ini, "Firma").ToArray())
    End Sub

    <Fact>
    Public Sub HashDelCertificadoParaElCsv_EsElDelFirmanteConCadena()
        ' A PFX whose third argument is True, with "clave" as its password. The signer certificate
        ' is taken as the first entry of the chain under the alias "firmante".
        Dim pfx = CrearPfx(Path.Combine(_dir, "cadena.pfx"), "clave", True)
        Dim almacen = New Org.BouncyCastle.Pkcs.Pkcs12StoreBuilder().Build()
        almacen.Load(File.OpenRead(pfx), "clave".ToCharArray())
        Dim firmante = almacen.GetCertificateChain("firmante")(0).Certificate
        Dim hash = GetType(RalraNix.ntnUsePdfNet).GetMethod("obtenerHashCertificado", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {pfx, "clave"})

        ' GetCertHashString gives the certificate's SHA-1 thumbprint in hex. The private method
        ' must return that value for the signer, not for another certificate in the chain.
        Assert.Equal(New System.Security.Cryptography.X509Certificates.X509Certificate2(firmante.GetEncoded()).GetCertHashString(), hash)
    End Sub
End Class
