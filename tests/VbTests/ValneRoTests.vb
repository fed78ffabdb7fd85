' Checks that a page image holding one Code 128 barcode is read with no configuration and with one
' matching its zone, format and pattern. It also checks that a mismatch in any single one of these
' alone yields an empty string, and how format display names map to enumeration names. Each test
' builds its page through Pagina.
Imports ValneRo
Imports Xunit

Public Class ValneRoTests

    ' A white page with a Code 128 barcode in its lower right quadrant.
    Private Shared Function Pagina(texto As String) As Bitmap
        Dim escritor As New ZXing.BarcodeWriter With {.Format = ZXing.BarcodeFormat.CODE_128,
            .Options = New ZXing.Common.EncodingOptions With {.Width = 300, .Height = 100, .Margin = 10}}
        Dim hoja As New Bitmap(800, 1000)
        Using g = Graphics.FromImage(hoja), codigo = escritor.Write(texto)
            g.Clear(Color.White)
            ' The 300 by 100 code spans x 450 to 750 and y 800 to 900 on the 800 by 1000 page, so
            ' it lies wholly right of x 400 and below y 500.
            g.DrawImage(codigo, 450, 800)
        End Using
        Return hoja
    End Function

    <Fact>
    Public Sub Barcode_IsReadFromThePage()
        Dim lector As New CodigosDeBarras
        Assert.Equal("FAC-2026-0042", lector.LeerCodigoDeBarras(Pagina("FAC-2026-0042"), Nothing, 0))
        Dim conf As New ConfiguracionSeparacionPorCodigoDeBarras With {
            .LocalizacionBusqueda = LocalizacionCodigoDeBarras.abajo_derecha,
            .TipoCodigoEsperado = CType([Enum].Parse(GetType(FormatosCodigoBarras), CodigosDeBarras.ObtenerValorenumeradoTipoCodigoBarras("Code 128")), FormatosCodigoBarras),
            .ExpresionRegular = "^FAC-\d{4}"}
        Assert.Equal("FAC-2026-0042", lector.LeerCodigoDeBarras(Pagina("FAC-2026-0042"), conf))
    End Sub

    <Fact>
    Public Sub Barcode_OutsideTheZoneOrMaskOrFormat_IsNotRead()
        Dim lector As New CodigosDeBarras
        Dim hoja As Bitmap = Pagina("FAC-2026-0042")
        ' Each configuration sets one restriction: the upper left zone misses the code at y 800,
        ' ALB does not prefix FAC, and QR is not Code 128.
        Assert.Equal("", lector.LeerCodigoDeBarras(hoja, New ConfiguracionSeparacionPorCodigoDeBarras With {.LocalizacionBusqueda = LocalizacionCodigoDeBarras.arriba_izquierda}))
        Assert.Equal("", lector.LeerCodigoDeBarras(hoja, New ConfiguracionSeparacionPorCodigoDeBarras With {.ExpresionRegular = "^ALB"}))
        Assert.Equal("", lector.LeerCodigoDeBarras(hoja, New ConfiguracionSeparacionPorCodigoDeBarras With {.TipoCodigoEsperado = FormatosCodigoBarras.QR_CODE}))
    End Sub

    <Fact>
    Public Sub FormatNames_MapToTheEnumeration()
        Assert.Equal("UPC_A", CodigosDeBarras.ObtenerValorenumeradoTipoCodigoBarras("UPC-A"))
        Assert.Equal("QR_CODE", CodigosDeBarras.ObtenerValorenumeradoTipoCodigoBarras("QR Code"))
        Assert.Equal("CODE_128", CodigosDeBarras.ObtenerValorenumeradoTipoCodigoBarras("Desconocido"))
    End Sub
End Class
