' Tests the hot folder certification program. It covers how the program checks its command line,
' token, file name and PDF file before any licence answer, and two full runs of FormCertificar
' against a local web API server that signs uploaded PDFs. The two form tests write the upload
' options to the WebService registry key, prepare a PriviTix session and build the form inside
' PriviTixComTests.CerrandoMensajes, then pump Windows messages while the work runs on its own
' thread. Dispose deletes those registry values and resets AlmacenPriviTix after every test, and
' the PriviTix collection keeps these tests from running alongside others that share that state.
Imports System.IO
Imports Lorvivex.DigiFactIn.HotFolder.Certificar
Imports Lorvivex.DigiFactIn.HotFolder.Config
Imports Xunit

' The checks 043 runs on a PDF handed to it (arguments, token, file name, file data) before the licence answer, and
' the certification behind the licence checks (their state set as they would set it).
<Collection("PriviTix")>
Public Class LorvivexDigiFactInHotFolderCertificarTests
    Implements IDisposable

    ''' <summary>
    ''' Full key name for My.Computer.Registry.SetValue; Dispose opens the same key relative to
    ''' CurrentUser.
    ''' </summary>
    Private Const Clave As String = "HKEY_CURRENT_USER\Software\LorviVex\WebService"

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The key may be missing if no test wrote it, hence k?.; DeleteValue with False does not
        ' throw when a value is absent.
        Using k = My.Computer.Registry.CurrentUser.OpenSubKey("Software\LorviVex\WebService", True)
            For Each v In {"URLSERVICE", "USERSERVICE", "PASSSERVICE", "SIGN"}
                k?.DeleteValue(v, False)
            Next
        End Using
        AlmacenPriviTix.Restablecer()
    End Sub

    ' A scanned page (200 dpi, lossless) as the device writes it, with the device's application in Creator.
    Private Shared Sub EscribirEscaneado(ruta As String)
        ' 1654 by 2339 pixels is A4 at 200 dpi (8.27 by 11.69 inches). The page is white with one
        ' black bar and is saved as PNG, so no detail is lost.
        Using bmp As New Bitmap(1654, 2339), png As New MemoryStream, fs = File.Create(ruta)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                g.FillRectangle(Brushes.Black, 200, 200, 1200, 60)
            End Using
            bmp.Save(png, Imaging.ImageFormat.Png)
            ' Zero margins and an image scaled to the full A4 size make the picture fill the page.
            Dim doc As New iTextSharp.text.Document(iTextSharp.text.PageSize.A4, 0, 0, 0, 0)
            iTextSharp.text.pdf.PdfWriter.GetInstance(doc, fs)
            ' Creator is set before Open so it goes into the document info; the profile below
            ' expects this value.
            doc.AddCreator("Canon iR-ADV C5535")
            doc.Open()
            Dim imagen = iTextSharp.text.Image.GetInstance(png.ToArray())
            imagen.ScaleAbsolute(iTextSharp.text.PageSize.A4.Width, iTextSharp.text.PageSize.A4.Height)
            doc.Add(imagen)
            doc.Close()
        End Using
    End Sub

    <Fact>
    Public Sub Certificar_PdfDelDispositivoFirmadoPorElServicio()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "HotFolderCerti_" & Guid.NewGuid.ToString("N"))
        ' Picks a random port from 20000 to 39999; the server stores what it receives under the
        ' servidor folder.
        Dim servidor As New WebApi.Servidor(New Random().Next(20000, 40000), Path.Combine(dir, "servidor"), "ana", "secreto")
        servidor.Iniciar()
        Try
            ' DigiFactIn's upload options: the web API signs what is sent to it (stubs/WebApi on this machine).
            My.Computer.Registry.SetValue(Clave, "URLSERVICE", servidor.Url)
            My.Computer.Registry.SetValue(Clave, "USERSERVICE", "ana")
            My.Computer.Registry.SetValue(Clave, "PASSSERVICE", "secreto")
            My.Computer.Registry.SetValue(Clave, "SIGN", True)
            PriviTixProcesoTests.PrepararSesion()
            ' The PDF sits in a sub folder of the watched folder, and that sub folder disappearing
            ' is how the test sees the work end.
            Dim pdf As String = Path.Combine(Directory.CreateDirectory(Path.Combine(dir, "hot", "ana")).FullName, "FC_20261214.pdf")
            EscribirEscaneado(pdf)
            ' The profile as the console saves it, with the device's values read from one of its PDFs.
            Dim conf As New HotFolderConfig With {.NombreHotFolder = "Pruebas", .RutaCarpetaMonitorizar = Path.Combine(dir, "hot")}
            conf.DispositivoDefecto.MetadatoAplicacionPdf = "Canon iR-ADV C5535"
            ' Producer is read from the PDF just written, so it matches whatever iTextSharp
            ' recorded there.
            conf.DispositivoDefecto.MetadatoProductorPdf = New iTextSharp.text.pdf.PdfReader(pdf).Info("Producer")
            conf.DispositivoDefecto.UsuarioDispositivo = Environment.UserName
            Dim perfil As String = Path.Combine(dir, "HotFolder_Pruebas.xml")
            Using fs = File.Create(perfil)
                Call New Xml.Serialization.XmlSerializer(GetType(HotFolderConfig)).Serialize(fs, conf)
            End Using

            ' What Sub Main does, with the signer's licence flag set as its check would set it.
            Para.ProcesarParametros.ProcesarArgumentos({pdf, perfil, "/token-digifactin.digitalizar.HotFolder"})
            ' LoadConfiguration returns the text Ok when the profile loads.
            Assert.Equal("Ok", ConfHot.ConfigHotFolder.LoadConfiguration(perfil))
            Dim form As FormCertificar = Nothing
            PriviTixComTests.CerrandoMensajes(Sub()
                                                  UseLibrerias.UsePdfSing = New ntnUsePdfSing
                                                  ' Reads the private _ntnPdfSing field by reflection
                                                  ' and hands it to PruebasPdf.Validado; the field
                                                  ' name here must match the class.
                                                  PruebasPdf.Validado(GetType(ntnUsePdfSing).GetField("_ntnPdfSing", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(UseLibrerias.UsePdfSing))
                                                  UsepriviTix.UseUserfact = New ntnUsepriviTix
                                                  ' The window certifies the PDF of the command line; the work ends on its own thread.
                                                  form = New FormCertificar
                                              End Sub)
            ' Waits up to 90 seconds, pumping messages every 200 ms so the form's callbacks can
            ' run, until the PDF's folder is gone.
            Dim limite = Date.Now.AddSeconds(90)
            While Directory.Exists(Path.GetDirectoryName(pdf)) AndAlso Date.Now < limite
                Application.DoEvents()
                Threading.Thread.Sleep(200)
            End While
            form.Dispose()
            ' The PDF's folder is removed once the certified copy is uploaded; the service signed it.
            Assert.False(Directory.Exists(Path.GetDirectoryName(pdf)))
            ' Single throws unless exactly one PDF reached the server.
            Dim subido As String = Directory.GetFiles(servidor.Carpeta, "*.pdf", SearchOption.AllDirectories).Single()
            ' That uploaded PDF must carry one valid signature.
            Assert.Equal(1, PruebasPdf.FirmasValidas(subido))
        Finally
            servidor.Detener()
        End Try
    End Sub

    <Fact>
    Public Sub ReintentarSubida_PulsadoDosVecesSubeCadaDocumentoUnaVez()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "HotFolderCerti_" & Guid.NewGuid.ToString("N"))
        Dim servidor As New WebApi.Servidor(New Random().Next(20000, 40000), Path.Combine(dir, "servidor"), "ana", "secreto")
        servidor.Iniciar()
        Try
            My.Computer.Registry.SetValue(Clave, "URLSERVICE", servidor.Url)
            My.Computer.Registry.SetValue(Clave, "USERSERVICE", "ana")
            My.Computer.Registry.SetValue(Clave, "PASSSERVICE", "secreto")
            My.Computer.Registry.SetValue(Clave, "SIGN", True)
            PriviTixProcesoTests.PrepararSesion()
            Dim pdf As String = Path.Combine(dir, "Pruebas_FC_1.pdf")
            EscribirEscaneado(pdf)
            ' Sets the shared RutaPdfOrigen before the form is built, to a file other than the one
            ' retried below.
            Para.ProcesarParametros.RutaPdfOrigen = "Vacio.pdf"
            Dim form As FormCertificar = Nothing
            PriviTixComTests.CerrandoMensajes(Sub()
                                                  UsepriviTix.UseUserfact = New ntnUsepriviTix
                                                  form = New FormCertificar
                                              End Sub)
            Using form
                form.Show()
                ' A certified PDF that the processing could not upload; the user presses the retry button twice.
                form.MostrarDocNoSubido(New GestionMensajesProcesamiento With {.PdfCertificado = pdf})
                ' Two clicks in a row; the server must still end up with a single PDF and the
                ' counter at 0.
                form.btnSubirListaNoSubidos.PerformClick()
                form.btnSubirListaNoSubidos.PerformClick()
                ' Waits up to 60 seconds. Once tbaviso shows Finalizado, the deadline is cut to 3
                ' more seconds, which leaves time for a duplicate upload to appear. The check
                ' against the current deadline makes the cut happen once, instead of pushing the
                ' end forward on every pass.
                Dim limite = Date.Now.AddSeconds(60)
                Do While Date.Now < limite
                    Application.DoEvents()
                    Threading.Thread.Sleep(50)
                    If form.tbaviso.Text.Contains("Finalizado") AndAlso limite > Date.Now.AddSeconds(3) Then limite = Date.Now.AddSeconds(3)
                Loop
                Assert.Equal("0", form.lbContadorNoSubidos.Text)
                Assert.Single(Directory.GetFiles(servidor.Carpeta, "*.pdf", SearchOption.AllDirectories))
            End Using
        Finally
            servidor.Detener()
        End Try
    End Sub
    ''' <summary>
    ''' A file holding only a PDF header, in its own fresh folder, which is enough for the checks on
    ''' existence, extension, age and owner.
    ''' </summary>
    Private Shared Function Pdf(nombre As String) As String
        Dim carpeta As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "HotFolderCerti_" & Guid.NewGuid.ToString("N"))
        System.IO.Directory.CreateDirectory(carpeta)
        Dim ruta As String = System.IO.Path.Combine(carpeta, nombre)
        System.IO.File.WriteAllText(ruta, "%PDF-1.4")
        Return ruta
    End Function

    <Fact>
    Public Sub ArgumentosYToken_SoloDesdeElCanalHotFolder()
        Dim p As New ProcesarParametros
        ' A single argument is rejected with ExcepcionCanalSeguro.
        Assert.Contains("Número Parámetros Incorrectos", Assert.Throws(Of ExcepcionCanalSeguro)(Sub() p.ProcesarArgumentos({"a.pdf"})).Message)
        ' The asterisk in the path comes back as a space, and the token is accepted even with
        ' spaces around it.
        p.ProcesarArgumentos({"/tmp/Mis*Docs/FC_1.pdf", "/tmp/p.xml", " /token-digifactin.digitalizar.HotFolder "})
        Assert.Equal("/tmp/Mis Docs/FC_1.pdf", p.RutaPdfOrigen)
        Assert.Equal("/tmp/p.xml", p.RutaArchivoConfiguracion)
        Dim v As New ValidarTokenSeguro
        v.ValidarToken(p.strToken)
        ' Rejected: another device, another product, and the right token with anything appended.
        For Each malo In {"/token-digifactin.digitalizar.KodakPro", "/token-otro.digitalizar.HotFolder", "/token-digifactin.digitalizar.HotFolder.x"}
            Assert.Throws(Of ExcepcionCanalSeguro)(Sub() v.ValidarToken(malo))
        Next
    End Sub

    <Fact>
    Public Sub NombreDelArchivo_TipoSeparadorYFecha()
        Dim n As New CanalHotFolderParametrosNombreArchivo
        ' The name is split on underscores: the type comes first, then the separator.
        n.ObtenerParametros("/tmp/FC_contador_20261214.pdf")
        Assert.Equal("FC", n.TipoDocumento)
        Assert.Equal("contador", n.Separador)
        ' Rejected: no parts after the type, an unknown type, and a name with six parts.
        For Each malo In {"/tmp/FC.pdf", "/tmp/XX_20261214.pdf", "/tmp/FC_a_b_c_d_e.pdf"}
            Assert.Throws(Of ExcepcionCanalSeguro)(Sub() Call New CanalHotFolderParametrosNombreArchivo().ObtenerParametros(malo))
        Next
    End Sub

    <Fact>
    Public Sub NombreDelArchivo_FechaDeOchoCifras()
        Dim n As New CanalHotFolderParametrosNombreArchivo
        ' An eight-digit second part is taken as the date, and in this case no suffix is added to
        ' the certified name.
        n.ObtenerParametros("/tmp/FC_29032019_0001.pdf")
        Assert.Equal("29032019", n.FechaDoc)
        Assert.False(n.AddColetillaPdfCertificado)
    End Sub

    <Fact>
    Public Sub MensajeDeSalidaNoProcesada_GuardaElNombreCertificadoEntero()
        ' The message text before the semicolon is kept whole as PdfCertificado, hot folder prefix
        ' included, rather than rebuilt from the file path.
        Dim m As New GestionMensajesProcesamiento(New DocumentoPDF With {.RutaFile = "/tmp/hot/FC_1.pdf", .NomHotFolder = "Pruebas"}, "Pruebas_FC_1; No se ha podido firmar o securizar el documento.", True)
        Assert.Equal("Pruebas_FC_1", m.PdfCertificado)
    End Sub

    <Fact>
    Public Sub DatosArchivo_ExisteEsPdfRecienteYConPropietario()
        Dim d As New DatosArchivo
        Dim ruta As String = Pdf("FC_1.pdf")
        Assert.True(d.ObtenerDatosArchivoPDF(ruta))
        ' The owner read from the file is the current Windows user.
        Assert.Equal(Environment.UserName, d.UsuarioWindows)
        Assert.Contains("no existe", Assert.Throws(Of ExcepcionArchivo)(Sub() d.ObtenerDatosArchivoPDF(ruta & ".no")).Message)
        Dim txt As String = System.IO.Path.ChangeExtension(ruta, "txt")
        System.IO.File.WriteAllText(txt, "")
        Assert.Contains(".pdf", Assert.Throws(Of ExcepcionArchivo)(Sub() d.ObtenerDatosArchivoPDF(txt)).Message)
        ' A file last written ten minutes ago is refused, with a message about the creation date.
        System.IO.File.SetLastWriteTime(ruta, Now.AddMinutes(-10))
        Assert.Contains("fecha de creación", Assert.Throws(Of ExcepcionArchivo)(Sub() d.ObtenerDatosArchivoPDF(ruta)).Message)
    End Sub
End Class
