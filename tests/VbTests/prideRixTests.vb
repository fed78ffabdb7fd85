' Runs obmezaQuery over analyses of a drawn three-line invoice returned by a local FormRecognizer
' server, and over a hand-built three-page model. The tests cover paragraph lists, the tab report,
' word and paragraph lookups by rectangle, and HTML output with pages stacked vertically. They
' also cover the IsResultOK and MensajeError status after a success, after a failed lookup and for
' an empty model. xUnit creates the class for each test, so the constructor starts a server and
' Dispose stops it around every test.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports prideRix
Imports Xunit

Public Class prideRixTests
    Implements IDisposable
    ''' <summary>
    ''' The port is fixed; under xUnit's default, tests in one class run one after another, so each
    ''' server has the port to itself.
    ''' </summary>
    Private ReadOnly servidor As New FormRecognizer.ServidorFormRecognizer(5113)

    Public Sub New()
        servidor.Iniciar()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        servidor.Dispose()
    End Sub

    ''' <summary>The analysis of a scanned-looking invoice, as 044 gets it through 036 from the service.</summary>
    Private Function Analizar() As ObmezaFormRecognizerModel
        Using bmp As New Bitmap(900, 340, PixelFormat.Format24bppRgb), g = Graphics.FromImage(bmp), font As New Font("DejaVu Sans", 26), ms As New MemoryStream()
            g.Clear(Color.White)
            Dim lineas = {"FACTURA 2024/0153", "NIF B12345678", "TOTAL 1.210,00"}
            For i = 0 To lineas.Length - 1
                ' Lines are drawn at y 40, 125 and 210, 85 pixels apart, each with two words,
                ' which gives the six words the report counts.
                g.DrawString(lineas(i), font, Brushes.Black, 60, 40 + i * 85)
            Next
            bmp.Save(ms, ImageFormat.Jpeg)
            ' The Return sits inside the Using, so the bitmap and stream are disposed only after
            ' SendInvoice has taken the bytes.
            Return New CymeRix.Communications(servidor.Url, "clave").SendInvoice(ms.ToArray())
        End Using
    End Function

    <Fact>
    Public Sub ParagraphsAndTabReport()
        Dim q As New obmezaQuery(Analizar())
        Assert.Equal({"FACTURA 2024/0153", "NIF B12345678", "TOTAL 1.210,00"}, q.TodasLosParrafos())
        Dim informe = q.ConvertirDatosFacturaToStringEstructurado()
        Assert.True(q.IsResultOK)
        Assert.Contains("NIF B12345678 -> ", informe)
        ' Width and height match the drawn bitmap, and the spacing, with two blanks before each
        ' count, is part of the expected text.
        Assert.Contains("PAGINA Nª: 1- Ancho: 900 - Alto: 340 -Lineas:  3 -Palabras:  6", informe)
    End Sub

    <Fact>
    Public Sub RectangleQueriesAndHtml()
        Dim q As New obmezaQuery(Analizar())
        Dim nif As Rectangle = q.FindFirstWordRectangle("B12345678", False)
        Assert.True(q.IsResultOK)
        Dim zona = Rectangle.Inflate(nif, 4, 4)
        Assert.Equal("B12345678", q.GetPalabraTextIncludedInRectangle(zona))
        ' Starting 10 pixels above the NIF word takes the NIF and TOTAL paragraphs but not
        ' FACTURA, and the paragraphs are joined with a space.
        Assert.Equal("NIF B12345678 TOTAL 1.210,00", q.GetParrafoTextIncludedInRectangle(New Rectangle(0, nif.Top - 10, 900, 340)))
        ' Word HTML places each word at its box's top and left and uses the box height as the font
        ' size.
        Assert.Contains(String.Format("top:{0} ;left:{1};font-size:{2}px"">B12345678</div>", nif.Top, nif.Left, nif.Height), q.PalabrasToHtml())
        Assert.Contains(">NIF B12345678</div>", q.ParrafosToHtml())
    End Sub

    <Fact>
    Public Sub HtmlOfThreePages_EachPageFollowsTheOneBefore()
        ' Three pages, each with one line and one word at top 100. Page 1 ends at 100 (label 110), page 2 starts at 115
        ' (its line at 215, label 225), page 3 at 230 (its line at 330).
        Dim caja = Function() New List(Of BoundingPolygon) From {New BoundingPolygon With {.X = 50, .Y = 100}, New BoundingPolygon With {.X = 250, .Y = 100}, New BoundingPolygon With {.X = 250, .Y = 120}}
        Dim q As New obmezaQuery(New ObmezaFormRecognizerModel With {.FormRecognizerJsonPaginas = Enumerable.Range(1, 3).Select(Function(n) New FormRecognizerJsonPaginas.Pagina With {.PageNumber = n,
            .Lines = New List(Of FormRecognizerJsonPaginas.Pagina.Line) From {New FormRecognizerJsonPaginas.Pagina.Line With {.Content = "L" & n, .BoundingPolygon = caja()}},
            .Words = New List(Of FormRecognizerJsonPaginas.Pagina.Word) From {New FormRecognizerJsonPaginas.Pagina.Word With {.Content = "P" & n, .BoundingPolygon = caja()}}}).ToList()})
        Assert.Contains("top:330;left:50;font-size:20px"">L3</div>", q.LineasToHtml())
        ' Word HTML has a space after the top value, while line HTML does not.
        Assert.Contains("top:330 ;left:50;font-size:20px"">P3</div>", q.PalabrasToHtml())
    End Sub

    <Fact>
    Public Sub FindFirsRectangleParrafo_GivesTheFirstParagraph()
        Dim q As New obmezaQuery(Analizar())
        Dim r As Rectangle = q.FindFirsRectangleParrafo()
        Assert.True(q.IsResultOK)
        Assert.Equal("FACTURA 2024/0153", q.GetParrafoTextIncludedInRectangle(Rectangle.Inflate(r, 2, 2)))
    End Sub

    <Fact>
    Public Sub FindFirstWordRectangle_AbsentWordAfterAFoundOne_Fails()
        Dim q As New obmezaQuery(Analizar())
        q.FindFirstWordRectangle("B12345678", False)
        Assert.True(q.IsResultOK)
        Assert.Equal(Rectangle.Empty, q.FindFirstWordRectangle("AUSENTE", False))
        ' The earlier success does not mask this failure, because each lookup sets the status
        ' anew.
        Assert.False(q.IsResultOK)
    End Sub

    <Fact>
    Public Sub EmptyModel_FailsWithMessage()
        Dim q As New obmezaQuery(New ObmezaFormRecognizerModel())
        Assert.Null(q.TodasLosParrafos())
        Assert.False(q.IsResultOK)
        Assert.False(String.IsNullOrEmpty(q.MensajeError))
        Assert.Equal(Rectangle.Empty, q.FindFirstWordRectangle("B12345678", True))
    End Sub
End Class
