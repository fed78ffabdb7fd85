Imports System.Reflection
Imports MeltaVel
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports Xunit

<Collection("Licence agent")>
Public Class MeltaVelTests
    ' A PDF of A4 pages, each the image of a page made by QuabetraTests (separator band, text, barcode).
    Private Shared Function Pdf(ParamArray paginas()() As Rectangle) As Byte()
        Dim carpeta As String = QuabetraTests.Alimentador(paginas)
        Using documento As New PdfDocument, salida As New System.IO.MemoryStream
            For Each bmp In System.IO.Directory.GetFiles(carpeta, "*.bmp").OrderBy(Function(f) f)
                Using imagen As Image = Image.FromFile(bmp), png As New System.IO.MemoryStream
                    imagen.Save(png, Imaging.ImageFormat.Png)
                    Dim pagina As PdfPage = documento.AddPage()
                    pagina.Width = PdfSharp.Drawing.XUnit.FromMillimeter(210) : pagina.Height = PdfSharp.Drawing.XUnit.FromMillimeter(297)
                    Using g As XGraphics = XGraphics.FromPdfPage(pagina)
                        g.DrawImage(XImage.FromStream(png), 0, 0, pagina.Width.Point, pagina.Height.Point)
                    End Using
                End Using
            Next
            documento.Save(salida)
            Return salida.ToArray()
        End Using
    End Function

    ' A separator whose signer holds the licence the agent would have granted (the agent refuses here).
    Private Shared Function SeparadorConLicencia() As Separador
        Dim sep As New Separador
        Dim firma = GetType(Separador).GetField("oSignPdf", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(sep)
        GetType(GalreTec.SignPdf).GetField("validado", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(firma, True)
        Return sep
    End Function

    Private Shared Function Privado(sep As Separador, nombre As String, ParamArray args() As Object) As Object
        Try
            Return GetType(Separador).GetMethod(nombre, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(sep, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    <Fact>
    Public Sub PorNumeroDePaginasPDFByte_SinLicenciaNoSepara()
        Dim ruta As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "lote.pdf")
        ' Licence values the signer refuses without asking the agent: the split stops at the licence answer.
        Dim sep As New Separador
        sep.ValidarLicencia(83, 4, 2, "")
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() sep.PorNumeroDePaginasPDFByte(Pdf({Texto}, {Texto}, {Texto}), ruta, 2, False, New OpcionesFirma.PropiedadesFirma, "", False, Nothing, Nothing))
        Assert.Contains("Error Split PDF", ex.Message)
    End Sub

    <Fact>
    Public Sub PaginasSeparadorasDesdePdfByte_HojasConLaBandaDeLaPlantilla()
        ' The template of the separator sheet is read from the program folder that the installer records.
        For Each clave In {"HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\LorviVex\DigiFactIn 4", "HKEY_LOCAL_MACHINE\SOFTWARE\LorviVex\DigiFactIn 4"}
            Microsoft.Win32.Registry.SetValue(clave, "PATH", AppContext.BaseDirectory)
        Next
        Assert.Equal({1, 4}, Privado(SeparadorConLicencia(), "GetPaginasSeparadorasDesdePdfByte", Pdf({Banda}, {Texto}, {Texto}, {Banda}, {Texto}), "", 0))
        ' A batch that does not start with a separator sheet is refused.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() Privado(SeparadorConLicencia(), "GetPaginasSeparadorasDesdePdfByte", Pdf({Texto}, {Banda}), "", 0))
        Assert.Contains("primera página", ex.Message)
    End Sub

    <Fact>
    Public Sub CodigoBarrasDesdePdfByte_CadaCodigoAbreUnaParteConSuNombre()
        Dim nombres As New List(Of String)
        Dim args() As Object = {Pdf(QuabetraTests.CodigoDeBarras("A-1"), {Texto}, QuabetraTests.CodigoDeBarras("B/2")), "", ZXing.BarcodeFormat.CODE_128, ValneRo.LocalizacionCodigoDeBarras.EnTodaLaPagina, "", nombres}
        Assert.Equal({1, 3}, Privado(SeparadorConLicencia(), "GetCodigoBarrasDesdePdfByte", args))
        Assert.Equal({"A-1", "B/2"}, nombres)
    End Sub

    <Fact>
    Public Sub PartesPDF_QuedanEnLaCarpetaDelLoteConSuNombre()
        ' PorNumeroDePaginasPDF and PorPaginaSeparadoraPDF split through the signer (behind the licence check), then
        ' name each part with CalcularNombre and write it with CrearPDFMetadatoSeguro: those two are called here on
        ' the parts the licensed signer splits at separator pages 1 and 3 of lote.pdf.
        Dim carpeta As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "MeltaVelTests_" & Guid.NewGuid.ToString("N"))
        System.IO.Directory.CreateDirectory(carpeta)
        Dim sep As Separador = SeparadorConLicencia()
        sep.DirectorioLote = carpeta
        sep.RutaImagen = System.IO.Path.Combine(carpeta, "lote.pdf")
        Dim firma = CType(GetType(Separador).GetField("oSignPdf", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(sep), GalreTec.SignPdf)
        Dim partes = firma.SplitPdfsByteIntervalos(Pdf({Banda}, {Texto}, {Banda}, {Texto}), sep.RutaImagen, 1, New List(Of Integer) From {1, 3}, "")
        For i As Integer = 0 To partes.Count - 1
            Privado(sep, "CrearPDFMetadatoSeguro", partes(i), "", Privado(sep, "CalcularNombre", i + 1))
        Next
        Assert.Equal({"lote_1.pdf", "lote_2.pdf"}, System.IO.Directory.GetFiles(carpeta).Select(Function(f) System.IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
    End Sub

    Private Shared ReadOnly Property Texto As Rectangle
        Get
            Return QuabetraTests.Texto
        End Get
    End Property
    Private Shared ReadOnly Property Banda As Rectangle
        Get
            Return QuabetraTests.Banda
        End Get
    End Property
End Class
