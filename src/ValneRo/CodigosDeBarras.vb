Imports System.Drawing.Imaging
Imports System.Text.RegularExpressions
Imports ZXing

''' <summary>
''' What to look for when a page is split by barcode: the kind of code, where on the page and the
''' mask the text must match (empty = any text).
''' </summary>
Public Class ConfiguracionSeparacionPorCodigoDeBarras
    Public Property ExpresionRegular As String = ""
    Public Property LocalizacionBusqueda As LocalizacionCodigoDeBarras = LocalizacionCodigoDeBarras.EnTodaLaPagina
    Public Property TipoCodigoEsperado As FormatosCodigoBarras = FormatosCodigoBarras.None
End Class

''' <summary>
''' Reads barcodes from page images with ZXing.
''' </summary>
Public Class CodigosDeBarras

    ''' <summary>
    ''' Text of the first code found in the configured part of the page that matches the mask, or ""
    ''' when there is none. Without a configuration the whole page is searched for any kind of code.
    ''' </summary>
    Public Function LeerCodigoDeBarras(imagen As Bitmap, configuracion As ConfiguracionSeparacionPorCodigoDeBarras, Optional pagina As Integer = 0) As String
        If imagen Is Nothing Then Return ""
        If configuracion Is Nothing Then configuracion = New ConfiguracionSeparacionPorCodigoDeBarras
        If pagina > 0 Then imagen.SelectActiveFrame(FrameDimension.Page, pagina)

        Dim lector As New BarcodeReader
        lector.Options.TryHarder = True
        If configuracion.TipoCodigoEsperado <> FormatosCodigoBarras.None Then
            ' Both enumerations give each format the same bit.
            lector.Options.PossibleFormats = [Enum].GetValues(GetType(BarcodeFormat)).Cast(Of BarcodeFormat)().
                Where(Function(f) f <> 0 AndAlso (CInt(f) And configuracion.TipoCodigoEsperado) = CInt(f) AndAlso (CInt(f) And (CInt(f) - 1)) = 0).ToList()
        End If

        Using recorte As Bitmap = imagen.Clone(Zona(imagen.Size, configuracion.LocalizacionBusqueda), PixelFormat.Format24bppRgb)
            For Each resultado In If(lector.DecodeMultiple(recorte), New Result() {})
                If String.IsNullOrEmpty(configuracion.ExpresionRegular) OrElse Regex.IsMatch(resultado.Text, configuracion.ExpresionRegular) Then
                    Return resultado.Text
                End If
            Next
        End Using
        Return ""
    End Function

    Private Shared Function Zona(tamano As Size, localizacion As LocalizacionCodigoDeBarras) As Rectangle
        Dim medioAncho As Integer = tamano.Width \ 2
        Dim medioAlto As Integer = tamano.Height \ 2
        Select Case localizacion
            Case LocalizacionCodigoDeBarras.MitadSuperior
                Return New Rectangle(0, 0, tamano.Width, medioAlto)
            Case LocalizacionCodigoDeBarras.MitadInferior
                Return New Rectangle(0, medioAlto, tamano.Width, tamano.Height - medioAlto)
            Case LocalizacionCodigoDeBarras.CuadranteArribaIzquierda
                Return New Rectangle(0, 0, medioAncho, medioAlto)
            Case LocalizacionCodigoDeBarras.CuadranteArribaDerecha
                Return New Rectangle(medioAncho, 0, tamano.Width - medioAncho, medioAlto)
            Case LocalizacionCodigoDeBarras.CuadranteAbajoIzquierda
                Return New Rectangle(0, medioAlto, medioAncho, tamano.Height - medioAlto)
            Case LocalizacionCodigoDeBarras.CuadranteAbajoDerecha
                Return New Rectangle(medioAncho, medioAlto, tamano.Width - medioAncho, tamano.Height - medioAlto)
            Case Else
                Return New Rectangle(Point.Empty, tamano)
        End Select
    End Function

    ''' <summary>
    ''' Name of the FormatosCodigoBarras member for a format as the options show it ("Code 128",
    ''' "UPC-A", "QR Code"); Code 128 when the name is not known.
    ''' </summary>
    Public Shared Function ObtenerValorenumeradoTipoCodigoBarras(tipo As String) As String
        Dim nombre As String = If(tipo, "").Trim().ToUpper().Replace(" ", "_").Replace("-", "_")
        Return If([Enum].IsDefined(GetType(FormatosCodigoBarras), nombre), nombre, FormatosCodigoBarras.CODE_128.ToString())
    End Function
End Class
