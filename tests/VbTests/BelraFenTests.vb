' Tests for the invoice reader clsDatosFacturas. OCR text is fed in either from a file through
' ProcesarTxtDatosOCR or as a string through ProcesarResultadoDatosOCR. The tests then check the
' tax IDs, phones, postcodes and emails it collects. After that, ProcesarMonedas must succeed and
' split the amounts into base, VAT rate, VAT amount, retention and total. Reading follows the
' thread culture, which the constructor sets.
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports BelraFen
Imports Xunit

Public Class BelraFenTests
    Public Sub New()
        ' xUnit builds a new instance for each test, so every test starts on a thread set to
        ' Spanish, where "1.000,00" is one thousand.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("es-ES")
    End Sub

    ''' <summary>
    ''' One invoice with one item per line, using Spanish decimals. The test that reads it from a
    ''' file turns the line breaks into CRLF.
    ''' </summary>
    Private Const Factura As String = "TALLERES GARCIA SL" & vbLf & "CIF B12345674" & vbLf & "Tel 912345678" & vbLf & "28013 MADRID" & vbLf &
        "Factura 2024-153" & vbLf & "Fecha 15/03/2024" & vbLf & "Base imponible 1.000,00" & vbLf & "IVA 21% 210,00" & vbLf & "TOTAL 1.210,00"

    <Fact>
    Public Sub ProcesarTxtDatosOCR_ReadsSupplierDataAndVat()
        Dim archivo = Path.GetTempFileName()
        File.WriteAllText(archivo, Factura.Replace(vbLf, vbCrLf))
        ' Retention is 0 here, where the text has no retention line. It is 15 in the test whose
        ' text holds "Retencion 15%".
        Dim datos As New clsDatosFacturas With {.cteTipoRetencion = 0}
        datos.ProcesarTxtDatosOCR(archivo)
        File.Delete(archivo)
        Assert.Equal("B12345674", String.Join(",", datos.colCIF))
        Assert.Equal("912345678", String.Join(",", datos.colTelefonos))
        Assert.Equal("28013", String.Join(",", datos.colCodigosPostales))
        ' 1210 is the largest amount in the text, above the base of 1000 and the VAT of 210.
        Assert.Equal(1210.0R, datos._DatosInter.TotalMasAlto)

        Assert.True(datos.ProcesarMonedas())
        ' The trace is base 1000 at 21%, giving VAT 210, so 1000 + 210 = 1210. All of it lands in
        ' the general-rate fields.
        Assert.Equal({1000.0R, 21.0R, 210.0R, 1210.0R}, {datos.resdbBaseGeneral, datos.resdbTipoIVAGeneral, datos.resdbImpIVAGeneral, datos.resdbTotalGeneral})
        Assert.Equal(1210.0R, datos.resdbTotalFactura)
    End Sub

    <Fact>
    Public Sub ProcesarTxtDatosOCR_MissingFile_AnswersMinusOneWithMessage()
        Dim mensaje As String = ""
        ' A path that does not exist gives -1, and the reason comes back through the ByRef
        ' message, not as an exception.
        Assert.Equal(-1, New clsDatosFacturas().ProcesarTxtDatosOCR("/no/existe.txt", mensaje))
        Assert.StartsWith("No se ha encontrado el archivo del Documento resultado del OCR", mensaje)
    End Sub

    <Fact>
    Public Sub ProcesarResultadoDatosOCR_ReadsALeading8AsB_OnlyWithAValidControl()
        Dim datos As New clsDatosFacturas
        ' The two numbers differ only in the last digit. The first is kept as read and again with
        ' its leading 8 as B. The second appears in neither form.
        datos.ProcesarResultadoDatosOCR("CIF 812345674" & vbLf & "CIF 812345675")
        Assert.Equal("812345674,B12345674", String.Join(",", datos.colTelefonosCIF))
    End Sub

    <Fact>
    Public Sub ProcesarMonedas_ReducedRateWithRetention()
        Dim datos As New clsDatosFacturas With {.cteTipoRetencion = 15}
        ' Trace: 500 at 10% gives 50 VAT, and a 15% retention on 500 is 75, so 500 + 50 − 75 =
        ' 475. The values go to the reduced-rate fields.
        datos.ProcesarResultadoDatosOCR("Base 500,00" & vbLf & "IVA 10% 50,00" & vbLf & "Retencion 15% 75,00" & vbLf & "Total 475,00")
        Assert.True(datos.ProcesarMonedas())
        Assert.Equal({500.0R, 10.0R, 50.0R}, {datos.resdbBaseReducido, datos.resdbTipoIVAReducido, datos.resdbImpIVAReducido})
        Assert.Equal(75.0R, datos.resdbImporteRetencion)
        Assert.Equal(475.0R, datos.resdbTotalFactura)
    End Sub

    <Fact>
    Public Sub ProcesarResultadoDatosOCR_KeepsTheEmailsOfEveryLine()
        Dim datos As New clsDatosFacturas
        datos.ProcesarResultadoDatosOCR("Email administracion@talleresgarcia.es" & vbLf & "Pedidos pedidos@talleresgarcia.es")
        Assert.Equal("administracion@talleresgarcia.es,pedidos@talleresgarcia.es", String.Join(",", datos.colEmail))
    End Sub

    <Fact>
    Public Sub ProcesarMonedas_ReadsCommaThousandsWithDotDecimals()
        Dim datos As New clsDatosFacturas With {.cteTipoRetencion = 0}
        ' The thousands use commas and the decimals use a dot, even under the Spanish culture.
        ' 1020304 × 21% = 214263.84, and the sum is 1234567.84.
        datos.ProcesarResultadoDatosOCR("Base 1,020,304.00" & vbLf & "IVA 21% 214,263.84" & vbLf & "Total 1,234,567.84")
        Assert.True(datos.ProcesarMonedas())
        Assert.Equal({1020304.0R, 214263.84R, 1234567.84R}, {datos.resdbBaseGeneral, datos.resdbImpIVAGeneral, datos.resdbTotalFactura})
    End Sub
End Class
