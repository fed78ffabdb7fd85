' Wraps a fixed OCR answer of four lines in obmezaConsultas and checks its word list, its
' rectangle queries and its word lookups. It also checks that IsResultOK and MensajeError report
' the outcome of the most recent query. The boxes are "left,top,width,height" strings, as the
' expected Rectangle for B12345678 shows.
Imports System.Drawing
Imports melleTia
Imports Newtonsoft.Json
Imports Xunit
Imports zalvaLin.obmezaProcessOCR

Public Class melleTiaTests
    ''' <summary>A Computer Vision OCR answer for a few invoice lines, read the way 038 reads it.</summary>
    Private Shared Function Resultado() As OCRcognitive
        Return JsonConvert.DeserializeObject(Of OCRcognitive)(
            "{""language"":""es"",""textAngle"":0.0,""orientation"":""Up"",""regions"":[{""boundingBox"":""60,40,360,200"",""lines"":[" &
            "{""boundingBox"":""64,48,350,30"",""words"":[{""boundingBox"":""64,48,153,27"",""text"":""FACTURA""},{""boundingBox"":""231,48,183,30"",""text"":""2024/0153""}]}," &
            "{""boundingBox"":""64,133,262,27"",""words"":[{""boundingBox"":""64,133,51,26"",""text"":""NIF""},{""boundingBox"":""131,133,195,27"",""text"":""B12345678""}]}," &
            "{""boundingBox"":""400,135,120,27"",""words"":[{""boundingBox"":""400,135,120,27"",""text"":""Madrid""}]}," &
            "{""boundingBox"":""61,303,272,30"",""words"":[{""boundingBox"":""61,303,100,30"",""text"":""TOTAL""},{""boundingBox"":""175,303,158,30"",""text"":""1.210,00""}]}]}]}")
    End Function

    <Fact>
    Public Sub Queries_WordsLinesAndRectangles()
        Dim q As New obmezaConsultas(Resultado())
        Assert.Equal({"FACTURA", "2024/0153", "NIF", "B12345678", "Madrid", "TOTAL", "1.210,00"}, q.TodasLasPalabaras())
        ' The rectangle covers y 120 to 170, taking NIF at top 133 and Madrid at 135 and leaving
        ' out FACTURA at 48 and TOTAL at 303.
        Assert.Equal({"NIF", "B12345678", "Madrid"}, q.GetTextIncludedInRectangle(New Rectangle(0, 120, 900, 50)).ToArray())
        ' Lines whose tops differ by less than 4 pixels are one row; only words starting inside the rectangle count.
        Assert.Equal("NIF B12345678 Madrid" & vbNewLine & "TOTAL 1.210,00", q.GetLineTextIncludedInRectangle(New Rectangle(0, 120, 900, 300)))
        Assert.Equal(New Rectangle(131, 133, 195, 27), q.FindFirstWordRectangle("B12345678", False))
        ' A text split over words is found in its line.
        Assert.Equal({New Rectangle(61, 303, 272, 30)}, q.FindListWordRectangle("TOTAL1.210,00").ToArray())
        Assert.True(q.IsResultOK)
    End Sub

    <Fact>
    Public Sub Queries_NothingFoundOrNoResult()
        Dim q As New obmezaConsultas(Resultado())
        Assert.Empty(q.GetTextIncludedInRectangle(New Rectangle(0, 500, 10, 10)))
        ' The empty result of the query above counts as a failure.
        Assert.False(q.IsResultOK)
        Dim vacio As New obmezaConsultas(New OCRcognitive())
        ' An answer with no regions yields Nothing rather than an empty array, and sets an error
        ' message.
        Assert.Null(vacio.TodasLasPalabaras())
        Assert.False(vacio.IsResultOK)
        Assert.False(String.IsNullOrEmpty(vacio.MensajeError))
    End Sub
End Class
