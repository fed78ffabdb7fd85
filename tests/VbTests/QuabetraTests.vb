Imports System.Globalization
Imports System.Reflection
Imports Quabetra
Imports Xunit

<Collection("Licence agent")>
Public Class QuabetraTests
    ' Pages for the TWAIN stand-in's feeder: A4 at 200 dpi, 1 bit per pixel, black inside the rectangles given.
    Friend Shared Sub EscribirPagina(ruta As String, ParamArray negros() As Rectangle)
        Const ancho As Integer = 1654, alto As Integer = 2339, ppm As Integer = 7874
        Dim filaBytes As Integer = ((ancho + 31) \ 32) * 4
        Dim datos(filaBytes * alto - 1) As Byte
        For i As Integer = 0 To datos.Length - 1 : datos(i) = 255 : Next
        For Each r In negros
            For y As Integer = r.Top To r.Bottom - 1
                Dim fila As Integer = (alto - 1 - y) * filaBytes
                For x As Integer = r.Left To r.Right - 1
                    datos(fila + x \ 8) = datos(fila + x \ 8) And CByte(Not (128 >> (x Mod 8)) And 255)
                Next
            Next
        Next
        Using ms As New IO.MemoryStream, w As New IO.BinaryWriter(ms)
            w.Write(New Byte() {66, 77}) : w.Write(62 + datos.Length) : w.Write(0) : w.Write(62)
            w.Write(40) : w.Write(ancho) : w.Write(alto) : w.Write(CShort(1)) : w.Write(CShort(1)) : w.Write(0)
            w.Write(datos.Length) : w.Write(ppm) : w.Write(ppm) : w.Write(2) : w.Write(2)
            w.Write(New Byte() {0, 0, 0, 0, 255, 255, 255, 0}) : w.Write(datos)
            IO.File.WriteAllBytes(ruta, ms.ToArray())
        End Using
    End Sub

    ' A separator sheet: the dark band 1-20 cm across, 27-29 cm down that the default conftwain.ini looks for.
    Friend Shared ReadOnly Banda As New Rectangle(60, 2100, 1540, 200)
    Friend Shared ReadOnly Texto As New Rectangle(200, 200, 1200, 60)

    ' A CODE 128 barcode as the black runs of its rows, placed near the top of the page.
    Friend Shared Function CodigoDeBarras(texto As String) As Rectangle()
        Dim escritor As New ZXing.BarcodeWriter With {.Format = ZXing.BarcodeFormat.CODE_128, .Options = New ZXing.Common.EncodingOptions With {.Width = 600, .Height = 150, .Margin = 10}}
        Dim negros As New List(Of Rectangle)
        Using codigo As Bitmap = escritor.Write(texto)
            For y As Integer = 0 To codigo.Height - 1
                Dim x As Integer = 0
                While x < codigo.Width
                    Dim inicio As Integer = x
                    While x < codigo.Width AndAlso codigo.GetPixel(x, y).R < 128 : x += 1 : End While
                    If x > inicio Then negros.Add(New Rectangle(200 + inicio, 300 + y, x - inicio, 1)) Else x += 1
                End While
            Next
        End Using
        Return negros.ToArray()
    End Function

    Friend Shared Function Alimentador(ParamArray paginas()() As Rectangle) As String
        Dim carpeta As String = IO.Path.Combine(IO.Path.GetTempPath(), "QuabetraTests_" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(carpeta, "salida"))
        For i As Integer = 0 To paginas.Length - 1
            EscribirPagina(IO.Path.Combine(carpeta, String.Format("p{0:00}.bmp", i)), paginas(i))
        Next
        Environment.SetEnvironmentVariable("TWAIN_FEEDER_FOLDER", carpeta)
        Return carpeta
    End Function

    ' The default conftwain.ini writes PORCENTAJE=0,65, read in the culture of the Spanish program. The agent's
    ' sign-in window, which a licence check may open, is cancelled (the agent refuses here).
    Friend Shared Sub EnEspañol(prueba As Action)
        Dim cultura As CultureInfo = CultureInfo.CurrentCulture
        CultureInfo.CurrentCulture = New CultureInfo("es-ES")
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In FormulariosAbiertos().Where(Function(x) x.GetType().Name = "frmClient").ToList()
                                   f.Close()
                               Next
                           End Sub
        t.Start()
        Try
            prueba()
        Finally
            t.Stop()
            CultureInfo.CurrentCulture = cultura
        End Try
    End Sub

    ' The state a licence the agent accepted would leave (the agent refuses here).
    Friend Shared Function EscanerValidado() As ScanDoc
        LicenceAgentEnvironment.Prepare()
        Dim sd As New ScanDoc
        GetType(ScanDoc).GetField("validado", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(sd, True)
        Return sd
    End Function

    Private Shared Function Paginas(tif As String) As Integer
        Dim m = FreeImageAPI.FreeImage.OpenMultiBitmapEx(tif, False, True)
        Paginas = FreeImageAPI.FreeImage.GetPageCount(m)
        FreeImageAPI.FreeImage.CloseMultiBitmapEx(m)
    End Function

    <Fact>
    Public Sub Adquirir_AJpegGuardaLaPrimeraPaginaConElNombreDado()
        Dim carpeta As String = Alimentador({Texto}, {Texto})
        ' A name relative to the program's folder, which Adquirir completes.
        Dim nombre As String = String.Concat(Enumerable.Repeat("../", Application.StartupPath.Count(Function(c) c = "/"c))) & carpeta & "/salida/factura.jpg"
        EnEspañol(Sub() Assert.Equal(0, EscanerValidado().Adquirir(nombre)))
        Assert.Equal({"factura.jpg", "factura0001.jpg"}, IO.Directory.GetFiles(IO.Path.Combine(carpeta, "salida")).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
    End Sub

    <Fact>
    Public Sub AdquirirLote_SinLicenciaDevuelveCodigo7()
        ' No licence has been validated (the agent refuses here): every acquisition answers 7.
        Dim sd As New ScanDoc
        Dim tiffs() As String = Nothing
        EnEspañol(Sub() Assert.Equal(7, sd.AdquirirLote(0, tiffs, IO.Path.GetTempPath())))
        Assert.Equal("No se tiene licencia correcta", sd.UltimoError)
    End Sub

    <Fact>
    Public Sub AdquirirLotePaginaSeparadora_SeparaElLotePorHojaSeparadora()
        Dim carpeta As String = Alimentador({Banda}, {Texto}, {Texto}, {Banda}, {Texto})
        Dim tiffs() As String = Nothing
        EnEspañol(Sub() Assert.Equal(0, EscanerValidado().AdquirirLotePaginaSeparadora(0, tiffs, IO.Path.Combine(carpeta, "salida"), 7)))
        Assert.Equal({"7.tif", "8.tif"}, tiffs.Select(Function(t) IO.Path.GetFileName(t)).ToArray())
        Assert.Equal({2, 1}, tiffs.Select(AddressOf Paginas).ToArray())
    End Sub

    <Fact>
    Public Sub AdquirirLotePaginaSeparadora_SinSeparadorAlPrincipioDevuelveCodigo10()
        Dim carpeta As String = Alimentador({Texto}, {Banda}, {Texto})
        Dim tiffs() As String = Nothing
        Dim sd As ScanDoc = EscanerValidado()
        EnEspañol(Sub() Assert.Equal(10, sd.AdquirirLotePaginaSeparadora(0, tiffs, IO.Path.Combine(carpeta, "salida"), 7)))
        Assert.Equal("La primera página no es una página separadora de DigiFactIn", sd.UltimoError)
        ' The same batch through AdquirirLote with the separator sheet switched on.
        sd.PaginaSeparacion = True
        EnEspañol(Sub() Assert.Equal(10, sd.AdquirirLote(0, tiffs, IO.Path.Combine(carpeta, "salida"))))
    End Sub

    <Fact>
    Public Sub AdquirirLoteCodigoDeBarras_CadaCodigoAbreUnDocumentoConSuNombre()
        Dim carpeta As String = Alimentador(CodigoDeBarras("FACTURA-1"), {Texto}, CodigoDeBarras("FACTURA/2"), {Texto})
        Dim tiffs() As String = Nothing, pdfs() As String = Nothing
        Dim sd As ScanDoc = EscanerValidado()
        sd.PaginaSeparacionCodigoDeBarras = True
        EnEspañol(Sub() Assert.Equal(0, sd.AdquirirLoteCodigoDeBarras(0, tiffs, pdfs, "", Nothing, IO.Path.Combine(carpeta, "salida"), False)))
        ' The code names the document, with the characters a file name cannot hold as "-".
        Assert.Equal({"FACTURA-1", "FACTURA-2"}, tiffs.Select(Function(t) IO.Path.GetFileName(t).Split("."c)(0)).ToArray())
        Assert.Equal({2, 2}, tiffs.Select(AddressOf Paginas).ToArray())
    End Sub

    <Fact>
    Public Sub AdquirirLoteCertificar_CertificadoCaducadoSinSeparadorYConversionSinLicencia()
        Alimentador({Texto}, {Banda}, {Texto})
        Dim tiffs() As String = Nothing, pdfs() As String = Nothing
        Dim sd As ScanDoc = EscanerValidado()
        sd.PaginaSeparacion = True
        ' A certificate that is neither a file nor in the store counts as expired.
        EnEspañol(Sub() Assert.Equal(8, sd.AdquirirLoteCertificar(0, "no-existe.pfx", "", False, Nothing, tiffs, pdfs)))
        Dim pfx As String = IO.Path.Combine(AppContext.BaseDirectory, "TestData", "LorroRa", "prueba.pfx")
        EnEspañol(Sub() Assert.Equal(10, sd.AdquirirLoteCertificar(0, pfx, "prueba", False, Nothing, tiffs, pdfs)))
        ' A batch that starts with its separator reaches the pages-to-PDF step, whose converter asks the licence
        ' again (refused here): code 9, no document.
        Alimentador({Banda}, {Texto}, {Banda}, {Texto})
        EnEspañol(Sub() Assert.Equal(9, sd.AdquirirLoteCertificar(0, pfx, "prueba", False, Nothing, tiffs, pdfs)))
    End Sub

    <Fact>
    Public Sub AdquirirLoteCodigoDeBarras_ElDocumentoLlevaUnaSolaExtensionTif()
        Dim carpeta As String = Alimentador(CodigoDeBarras("FACTURA-3"), {Texto})
        Dim tiffs() As String = Nothing, pdfs() As String = Nothing
        Dim sd As ScanDoc = EscanerValidado()
        sd.PaginaSeparacionCodigoDeBarras = True
        EnEspañol(Sub() Assert.Equal(0, sd.AdquirirLoteCodigoDeBarras(0, tiffs, pdfs, "", Nothing, IO.Path.Combine(carpeta, "salida"), False)))
        Assert.Equal({IO.Path.Combine(carpeta, "salida", "FACTURA-3.tif")}, tiffs)
    End Sub
End Class
