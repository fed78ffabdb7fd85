' Groups scanned pages into documents and builds each one, either as a multi-page TIFF appended
' page by page through FreeImage or as a list of page streams kept for certified or secure-PDF
' output. All batch state lives on the shared ProxyWnd: the page counter itPgCertAdd, the output
' path arrays and the open TIFF. Subclasses decide when a document starts and closes. At counter
' zero they call InciarNuevoDocumento, and ConstruirDocumento then adds the page and advances the
' counter.
Imports System.IO
Imports FreeImageAPI
Friend MustInherit Class SeparadorBase
    Public PaginaStream As Stream
    Public resultado As EnumResultadoSeparador
    Friend PaginaFImg As FIBITMAP
    Friend _meProxy As ProxyWnd
    Public MustOverride Function ProcesarLotePaginas() As EnumResultadoSeparador
    Public MustOverride Sub NombrarDocumento()
    Public Sub New()

    End Sub
    Public Sub New(ByRef meProxHander As ProxyWnd)
        _meProxy = meProxHander
    End Sub

    ''' <summary>
    ''' Starts a document by adding one slot to PDFCertificados and ImagenesTiff. The old length
    ''' becomes the new index: with two earlier documents FICertSize is 2, and ReDim Preserve (2)
    ''' yields three entries. Always returns True.
    ''' </summary>
    Public Function InciarNuevoDocumento() As Boolean
        Dim ret As Boolean = False
        Dim nomAr As String
        NombrarDocumento()
        FreeImageHelper.Instance()
        _meProxy.ListFimgStream = New Generic.List(Of Stream)
        Dim FICertSize As Integer = 0
        If _meProxy.PDFCertificados IsNot Nothing Then FICertSize = _meProxy.PDFCertificados.Length
        ReDim Preserve _meProxy.PDFCertificados(FICertSize)
        ReDim Preserve _meProxy.ImagenesTiff(FICertSize)

        If _meProxy.loteConDirectorio Then
            nomAr = Path.Combine(_meProxy.directorioLote, _meProxy.nombreArchivoPorLote & ".tif")
            _meProxy.PDFCertificados(FICertSize) = Path.ChangeExtension(nomAr, "pdf")
            _meProxy.ImagenesTiff(FICertSize) = nomAr
        Else
            ' Without a batch directory, the PDF gets a random temp name and the TIFF shares it
            ' with a .tif extension.
            _meProxy.PDFCertificados(FICertSize) = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
            _meProxy.ImagenesTiff(FICertSize) = Path.ChangeExtension(_meProxy.PDFCertificados(FICertSize), "tif")
        End If
        ' Only the plain TIFF route needs an open multi-page bitmap. It is created new and
        ' writable at the slot's TIFF path, and later pages are appended to it.
        If _meProxy.Certificar = False AndAlso Not _meProxy.CrearPDFMetadatoSecure Then
            _meProxy.FMPaginaCert = FreeImage.OpenMultiBitmap(FREE_IMAGE_FORMAT.FIF_TIFF, _meProxy.ImagenesTiff(FICertSize), True, False, True, FREE_IMAGE_LOAD_FLAGS.DEFAULT)
        End If
        ret = True
        Return ret
    End Function

    Public Overridable Function ConstruirDocumento() As EnumResultadoSeparador
        Dim resultadoAccion As EnumResultadoSeparador = EnumResultadoSeparador.Continuar
        If _meProxy.Certificar = False Then
            resultadoAccion = ConstruirDocumentoSinCertificar()
        Else
            resultadoAccion = ConstruirDocumentoCertificado()
        End If
        ' Counts pages added to the current document, including a page whose certified insertion
        ' failed and was logged.
        _meProxy.itPgCertAdd += 1
        Return resultadoAccion
    End Function

    Private Function ConstruirDocumentoCertificado() As EnumResultadoSeparador
        Dim resultadoinsercionpagina As EnumResultadoSeparador = EnumResultadoSeparador.Continuar
        Try

            ' When ArchivosGrandes is true, the collected streams are discarded and this page is
            ' not listed. It is still sent if the channel is open.
            If _meProxy.ArchivosGrandes() = True Then
                _meProxy.ListFimgStream = New Generic.List(Of Stream)
            Else
                _meProxy.ListFimgStream.Add(PaginaStream)
            End If

            If _meProxy.canalAbierto Then
                _meProxy.EnviarImagenEjecutable64(PaginaStream)
            End If

        Catch ex As Exception
            ScanDoc.Log("Error al digitalizar: " & ex.Message)
            resultadoinsercionpagina = EnumResultadoSeparador.ErrorImagen
        End Try
        GC.Collect()
        Return resultadoinsercionpagina
    End Function

    Private Function ConstruirDocumentoSinCertificar() As EnumResultadoSeparador
        Dim resultado As EnumResultadoSeparador = EnumResultadoSeparador.ErrorImagen
        If _meProxy.CrearPDFMetadatoSecure = True Then
            _meProxy.ListFimgStream.Add(PaginaStream)
        Else
            ' Decodes from the start of the stream unless a bitmap was already supplied. The
            ' bitmap is released after appending, so the next page starts null.
            If IsNothing(PaginaFImg) OrElse PaginaFImg.IsNull Then
                PaginaStream.Position = 0
                PaginaFImg = FreeImage.LoadFromStream(PaginaStream, FREE_IMAGE_LOAD_FLAGS.DEFAULT)
            End If

            Call FreeImage.AppendPage(_meProxy.FMPaginaCert, PaginaFImg)
            Call FreeImage.Unload(PaginaFImg)
            PaginaFImg = Nothing
            Dim versionCJ As String = FreeImage.GetVersion
        End If
        resultado = EnumResultadoSeparador.Continuar
        Return resultado
    End Function


End Class

#Region "clases paginas"
Friend Class SepararPorpaginas
    Inherits SeparadorBase

    Public Sub New(ByRef meProxHander As ProxyWnd)
        _meProxy = meProxHander
    End Sub

    Public Overrides Function ProcesarLotePaginas() As EnumResultadoSeparador
        Dim resultadoAccion As EnumResultadoSeparador = EnumResultadoSeparador.ErrorImagen
        ' Fixed-size split: with nSeparacionDocumentos = 3, counter values 0 and 1 give Continuar
        ' and 2 gives CerrarImagen.
        If _meProxy.itPgCertAdd = 0 Then
            InciarNuevoDocumento()
        End If

        If _meProxy.itPgCertAdd = _meProxy.nSeparacionDocumentos - 1 Then
            resultadoAccion = EnumResultadoSeparador.CerrarImagen
        Else
            resultadoAccion = EnumResultadoSeparador.Continuar
        End If
        Return resultadoAccion
    End Function

    Public Overrides Sub NombrarDocumento()
        _meProxy.nombreArchivoPorLote = Format(Now, "yyyy-MM-ddThh_m_ss_fff")
    End Sub



End Class
#End Region
