' Splits on barcodes. Each page's barcode, made filename-safe, names the document it opens. A
' barcode found after the first page returns CerrarImagen, and a first page without one is named
' by timestamp.
Imports FreeImageAPI
Imports System.IO
Class SepararPorCodigoBarras
    Inherits SeparadorBase
    Public paginabmp As Bitmap
    Private nombreleido As String
    Public Sub New(ByRef meProxHander As ProxyWnd)
        _meProxy = meProxHander
    End Sub

    Private Function LeerCodigoBarras() As String
        Dim lectorcodigos As New ValneRo.CodigosDeBarras
        Dim Codigo As String = lectorcodigos.LeerCodigoDeBarras(paginabmp, _meProxy.LocalizacionCodigoDeBarras, 0)
        lectorcodigos = Nothing
        Return Codigo
    End Function

    Public Overrides Function ProcesarLotePaginas() As EnumResultadoSeparador
        Dim resultadoAccion As EnumResultadoSeparador = EnumResultadoSeparador.ErrorImagen
        nombreleido = LeerCodigoBarras()
        ' Slashes and every invalid filename character become hyphens, so a code like A/B gives
        ' A-B.
        nombreleido = nombreleido.Replace("/", "-")
        For Each caracterNoValido As Char In Path.GetInvalidFileNameChars()
            nombreleido = nombreleido.Replace(caracterNoValido, "-"c)
        Next

        If String.IsNullOrEmpty(nombreleido) AndAlso _meProxy.itPgCertAdd = 0 Then
            nombreleido = Date.Now.ToString("yyyy-MM-ddTHH_mm_ss_fff")
        End If

        ' Runs after nombreleido is set, because InciarNuevoDocumento calls NombrarDocumento,
        ' which copies it into nombreArchivoPorLote.
        If _meProxy.itPgCertAdd = 0 Then
            InciarNuevoDocumento()
        End If

        If Not String.IsNullOrEmpty(nombreleido) AndAlso _meProxy.itPgCertAdd > 0 Then
            resultadoAccion = EnumResultadoSeparador.CerrarImagen
        Else
            resultadoAccion = EnumResultadoSeparador.Continuar
        End If
        Return resultadoAccion
    End Function

    Public Overrides Sub NombrarDocumento()
        _meProxy.nombreArchivoPorLote = nombreleido
    End Sub


End Class
