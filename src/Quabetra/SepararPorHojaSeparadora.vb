' Splits a stream of scanned pages into documents at separator sheets, which are detected as dense
' ink inside a configured rectangle of the page. For each page, ProcesarLotePaginas loads the
' bitmap from PaginaStream, tests it with EsPatronSeparador, and returns whether to continue,
' close the document or report an error. ConstruirDocumento must come after it, because it unloads
' the bitmap that ProcesarLotePaginas loaded. All state lives on the shared ProxyWnd. Its
' itPgCertAdd counts the images taken into the current document, including the separator's single
' side (simplex) or two sides (duplex, EstadoDuplex > 0), which are skipped when pages are stored.
Imports System.IO
Imports System.Runtime.InteropServices
Imports FreeImageAPI
Imports GartaRia

Class SepararPorHojaSeparadora
    Inherits SeparadorBase

    ''' <summary>
    ''' Every counter and flag these methods read or update lives on this proxy, so state carries
    ''' over from page to page through it.
    ''' </summary>
    Public Sub New(ByRef meProxHander As ProxyWnd)
        _meProxy = meProxHander

    End Sub

    Public Overrides Function ProcesarLotePaginas() As EnumResultadoSeparador
        Dim resultado As EnumResultadoSeparador = EnumResultadoSeparador.ErrorImagen

        ' The page is always loaded as BMP, and ConstruirDocumento later unloads this bitmap.
        PaginaFImg = FreeImage.LoadFromStream(PaginaStream, FREE_IMAGE_FORMAT.FIF_BMP)

        Dim patronEncontrado As Boolean = EsPatronSeparador(PaginaFImg, _meProxy.PuntosPorMetroHorizontal)

        ' The first scanned page must be a separator. If it is not, the flag stays True, so the
        ' next page is also judged as a first page.
        If _meProxy.EsprimeraPaginaDigitalizada Then

            If Not patronEncontrado Then
                resultado = EnumResultadoSeparador.ErrorSeparadorPrimeraPagina

                Return resultado
            End If

        End If

        _meProxy.EsprimeraPaginaDigitalizada = False

        ' A zero counter means nothing of the current document has been taken yet, so a new
        ' document is started before the page is counted.
        If _meProxy.itPgCertAdd = 0 Then
            'inicio una original
            InciarNuevoDocumento()
        End If

        ' A separator closes the document only if something comes before it: in plain mode
        ' FMPaginaCert already holds a page, and in certified mode at least one image was counted.
        ' When ArchivosGrandes() is true, any separator closes the document.
        If (((Not _meProxy.Certificar AndAlso (Not _meProxy.FMPaginaCert.IsNull AndAlso FreeImage.GetPageCount(_meProxy.FMPaginaCert) >= 1)) OrElse (_meProxy.Certificar AndAlso _meProxy.itPgCertAdd > 0)) AndAlso patronEncontrado) Or (patronEncontrado AndAlso _meProxy.ArchivosGrandes()) Then

            'soporta duplex
            If _meProxy.itPgCertAdd = 2 AndAlso _meProxy.EstadoDuplex > 0 Then
                ' In duplex mode, a count of 2 means only the two sides of the previous separator
                ' were taken, so this separator follows it directly. Both counters are reset to
                ' zero.
                ScanDoc.Log("Se han detectado dos Separadores Juntos")
                resultado = EnumResultadoSeparador.ErrorSeparadorJuntos
                _meProxy.itPgCertAdd = 0
                _meProxy.imagenesEnviadas = 0
                ScanDoc.Log("Se han detectado dos Separadores Juntos, pero le falta una cara")

            ElseIf _meProxy.itPgCertAdd = 1 AndAlso _meProxy.EstadoDuplex = 0 Then
                ' This is the simplex case: a count of 1 means only the previous separator's
                ' single side was taken.
                ScanDoc.Log("Se han detectado dos Separadores Juntos")
                resultado = EnumResultadoSeparador.ErrorSeparadorJuntos
                _meProxy.itPgCertAdd = 0
                _meProxy.imagenesEnviadas = 0

            Else

                'termina una original
                resultado = EnumResultadoSeparador.CerrarImagen
            End If
        Else

            'continua la original
            resultado = EnumResultadoSeparador.Continuar

        End If

        Return resultado
    End Function

    Public Overrides Sub NombrarDocumento()
        ' A positive counter names documents in sequence, e.g. 5 gives the name "5" and leaves 6
        ' for the next one. Zero or less falls back to a timestamp ending in milliseconds.
        If _meProxy.ArchivoContadorSeparador > 0 Then
            _meProxy.nombreArchivoPorLote = _meProxy.ArchivoContadorSeparador.ToString.Trim
            _meProxy.ArchivoContadorSeparador += 1
        Else
            _meProxy.nombreArchivoPorLote = Format(Now, "yyyy-MM-ddThh_m_ss_fff")
        End If
    End Sub

    Public Overrides Function ConstruirDocumento() As EnumResultadoSeparador
        Dim resultado As EnumResultadoSeparador = EnumResultadoSeparador.Continuar
        If (Not _meProxy.Certificar) Then
            resultado = ConstruirDocumentoSinCertificar()
        Else
            resultado = ConstruirDocumentoCertificado()
        End If

        ' The counter is increased after either branch and whatever the result, so a page that
        ' failed still moves forward the count that decides which images are skipped.
        _meProxy.itPgCertAdd += 1

        Return resultado
    End Function

    Private Function ConstruirDocumentoCertificado() As EnumResultadoSeparador
        Dim resultado As EnumResultadoSeparador = EnumResultadoSeparador.Continuar
        ' Certified documents keep pages only as streams, so the bitmap is released first. Any
        ' failure is logged and reported as ErrorImagen.
        Try

            'se libera el origen
            FreeImage.Unload(PaginaFImg)

            'se agregan a la lista
            If _meProxy.ArchivosGrandes() Then
                ' With ArchivosGrandes() the list is replaced by an empty one on every page, so no
                ' pages build up in it.
                _meProxy.ListFimgStream = New List(Of Stream) 'recreo la lista
            Else
                ' Simplex skips the image at count 0 (the separator). Duplex skips counts 0 and 1,
                ' its front and back.
                If _meProxy.EstadoDuplex > 0 Then 'dio el scanner duplex
                    If _meProxy.itPgCertAdd > 1 Then
                        _meProxy.ListFimgStream.Add(PaginaStream)
                    End If
                Else
                    If _meProxy.itPgCertAdd > 0 Then

                        _meProxy.ListFimgStream.Add(PaginaStream)
                    End If

                End If
            End If

            ' With the channel open, content pages are sent at once, while skipped separator
            ' images only increase imagenesEnviadas.
            If _meProxy.canalAbierto Then
                If _meProxy.EstadoDuplex > 0 Then 'dio el scanner duplex
                    If _meProxy.itPgCertAdd > 1 Then
                        _meProxy.EnviarImagenEjecutable64(PaginaStream)
                    Else
                        _meProxy.imagenesEnviadas += 1
                    End If
                Else
                    If _meProxy.itPgCertAdd > 0 Then
                        _meProxy.EnviarImagenEjecutable64(PaginaStream)
                    Else
                        _meProxy.imagenesEnviadas += 1
                    End If
                End If
            End If
        Catch ex As Exception
            ScanDoc.Log("Error al digitalizar: " & ex.Message)
            Return EnumResultadoSeparador.ErrorImagen
        End Try

        Return resultado
    End Function

    Private Function ConstruirDocumentoSinCertificar() As EnumResultadoSeparador
        Dim resultado As EnumResultadoSeparador = EnumResultadoSeparador.ErrorImagen

        ' Separator images are skipped the same way as in the certified branch. A content page is
        ' kept as its stream when CrearPDFMetadatoSecure is set, or otherwise appended to the
        ' multipage bitmap FMPaginaCert.
        If _meProxy.EstadoDuplex > 0 Then 'dio el scanner duplex

            If _meProxy.itPgCertAdd > 1 Then

                If _meProxy.CrearPDFMetadatoSecure Then
                    _meProxy.ListFimgStream.Add(PaginaStream)
                Else
                    ' The bitmap is released at the end of this function and must not be used after
                    ' that point.
                    FreeImage.AppendPage(_meProxy.FMPaginaCert, PaginaFImg)   'se inicio la original
                End If
            End If

        Else
            If _meProxy.itPgCertAdd > 0 Then

                If _meProxy.CrearPDFMetadatoSecure Then
                    _meProxy.ListFimgStream.Add(PaginaStream)
                Else
                    FreeImage.AppendPage(_meProxy.FMPaginaCert, PaginaFImg)   'se inicio la original

                End If


            End If
        End If

        ' This runs for every page, including separator images that were never appended.
        FreeImage.Unload(PaginaFImg)

        ' The function always reports Continuar, so the initial ErrorImagen is never returned.
        resultado = EnumResultadoSeparador.Continuar

        Return resultado
    End Function

    ''' <summary>
    ''' Looks for a solid dark stripe in the first 0.03 × dpm scan lines returned by GetScanLine,
    ''' starting at index 1. It reads its cutoff and ink ratio from the same ini file as
    ''' EsPatronSeparador.
    ''' </summary>
    Private Function buscarPatron(ByVal FImg As FIBITMAP, ByVal dpm As Double) As Boolean

        Dim BaP As Byte = 122 'byte blanco o negro
        Dim porcTinta As Double
        Const ParaseparNegros As Boolean = False
        Dim continuar As Boolean = ParaseparNegros
        Dim pixel As Byte
        Dim P As UInteger
        Dim Fin1Pagina As Long
        Dim nroArrayValor As Long
        Dim FimgFin1Pagina As FIBITMAP
        Dim cont As UInteger
        Dim pix() As Byte
        Dim pBuffer As IntPtr

        Try
            'veo desde donde hasta donde escanear:
            Try
                Dim carpeta = System.IO.Path.Combine(Environment.GetFolderPath((Environment.SpecialFolder.ApplicationData)), "Lorvivex/QuabeTra")
                Dim archivoINI As String = System.IO.Path.Combine(carpeta, "conftwain.ini")
                ' When the ini file is absent, it is created from the embedded conftwain resource,
                ' so the reads and write below have a file to use.
                If Not System.IO.File.Exists(archivoINI) Then
                    Dim file As FileStream
                    file = System.IO.File.Open(archivoINI, FileMode.Create)
                    file.Write(My.Resources.conftwain, 0, My.Resources.conftwain.Length)
                    file.Close()
                End If
                'leo el archivo ini

                Try
                    ' Each key is read in its own Try. A bad value keeps the variable's earlier
                    ' value (122 for BaP, 0 for porcTinta) and is only logged.
                    BaP = CIniArray.ObtenerValor(archivoINI, "PATRON", "PUNTOCORTE", "122")
                Catch ex As Exception
                    ScanDoc.Log(ex.ToString)
                End Try

                Try
                    porcTinta = CIniArray.ObtenerValor(archivoINI, "PATRON", "PORCENTAJE", "0,67")
                Catch ex As Exception
                    ScanDoc.Log(ex.ToString)
                Finally
                    ' The ratio in use is written back in every case, even after a failed read.
                    CIniArray.EscribirValor(archivoINI, "PATRON", "PORCENTAJE", porcTinta)
                End Try

            Catch ex As Exception
                ScanDoc.Log(ex.ToString)
            End Try


            ' Threshold turns deeper pages into 1 bpp using BaP as the cutoff. Pages that are
            ' already 1 bit are used as they are.
            If FreeImage.GetBPP(FImg) > 1 Then
                FimgFin1Pagina = FreeImage.Threshold(FImg, BaP)
            Else
                FimgFin1Pagina = FImg
            End If

            ' Inverted pages count non-zero bytes as ink, and other pages count bytes below 255.
            ' On a 1-bit image each byte packs eight pixels, so these are byte counts.
            Dim PaperInvertido As Boolean = PaginaInvertida.EstaInvertida(FimgFin1Pagina)

            Fin1Pagina = FreeImage.GetPitch(FimgFin1Pagina)

            ' The bounds scale with resolution. At 300 dpi, dpm is about 11811, so about 354 lines
            ' are scanned.
            For cont = 1 To 0.03 * dpm 'las primeras 30 filas de pixeles
                nroArrayValor = 0
                pix = Nothing


                pBuffer = FreeImage.GetScanLine(FimgFin1Pagina, cont)
                ReDim pix(Fin1Pagina)
                Marshal.Copy(pBuffer, pix, 0, Fin1Pagina)

                For Each pixel In pix

                    If PaperInvertido Then
                        If pixel > 0 Then
                            nroArrayValor += 1
                        End If

                    Else
                        If pixel < 255 Then
                            nroArrayValor += 1
                        End If
                    End If

                Next
                If nroArrayValor > Fin1Pagina * porcTinta Then
                    '300 dpi
                    If P > 0.003 * dpm AndAlso cont <= 0.0035 * dpm Then 'es el primer punto
                        continuar = ParaseparNegros
                        Exit For
                    Else
                        P = P + 1
                    End If
                Else
                    '300 dpi
                    If P > 0.005 * dpm AndAlso P < 0.02 * dpm Then 'es el primer punto
                        continuar = Not ParaseparNegros
                        Exit For
                    Else
                        P = 0
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any failure in the ini or bitmap calls yields False.
            ScanDoc.Log(ex.ToString)
            Return False
        End Try

        Return continuar
    End Function


    ''' <summary>
    ''' Decides whether a page is a separator. It crops a rectangle, set in the ini file in
    ''' thousandths of a metre, and checks whether the share of ink bytes in it exceeds porcTinta.
    ''' </summary>
    Private Function EsPatronSeparador(ByVal FImg As FIBITMAP, ByVal dpm As Double) As Boolean
        Dim Arriba As Integer = 0
        Dim Izquierda As Integer = 0
        ' These starting values apply only when the ini reads fail before assigning them.
        Dim Derecha As Integer = 1
        Dim Abajo As Integer = 1
        Dim BaP As Byte = 122 'byte blanco o negro
        Dim porcTinta As Double = 0.65
        Const ParaseparNegros As Boolean = False
        Dim continuar As Boolean
        Dim Cantidad As Long
        Dim P As Long
        Dim valor As Byte
        Dim arrayValor() As Byte
        Dim pBuffer As IntPtr
        Dim FimgSugerencia As FIBITMAP
        Dim Fimg2 As FIBITMAP

        Try
            'veo desde donde hasta donde escanear:
            Try
                Dim carpeta = System.IO.Path.Combine(Environment.GetFolderPath((Environment.SpecialFolder.ApplicationData)), "Lorvivex/QuabeTra")
                Dim archivoINI As String = System.IO.Path.Combine(carpeta, "conftwain.ini")
                If Not System.IO.File.Exists(archivoINI) Then
                    Dim file As FileStream
                    file = System.IO.File.Open(archivoINI, FileMode.Create)
                    file.Write(My.Resources.conftwain, 0, My.Resources.conftwain.Length)
                    file.Close()
                End If
                'leo el archivo ini
                Try
                    BaP = CIniArray.ObtenerValor(archivoINI, "PATRON", "PUNTOCORTE", "122")
                Catch ex As Exception
                    ScanDoc.Log(ex.ToString)
                End Try
                Try
                    porcTinta = CIniArray.ObtenerValor(archivoINI, "PATRON", "PORCENTAJE", "0,65")
                Catch ex As Exception
                    ScanDoc.Log(ex.ToString)
                End Try
                ' The position keys have no Try of their own, so one bad key skips the remaining
                ' reads and leaves them at their starting values.
                Arriba = CIniArray.ObtenerValor(archivoINI, "PATRON", "ARRIBA", "270")
                Izquierda = CIniArray.ObtenerValor(archivoINI, "PATRON", "IZQUIERDA", "10")
                Derecha = CIniArray.ObtenerValor(archivoINI, "PATRON", "DERECHA", "200")
                Abajo = CIniArray.ObtenerValor(archivoINI, "PATRON", "ABAJO", "290")
            Catch ex As Exception
                ScanDoc.Log(ex.ToString)
            End Try


            If FreeImage.GetBPP(FImg) > 1 Then
                FimgSugerencia = FreeImage.Threshold(FImg, BaP)
            Else
                FimgSugerencia = FImg
            End If

            Dim PaperInvertido As Boolean = PaginaInvertida.EstaInvertida(FimgSugerencia)

            ' Values become pixels through dpm and are rounded to Integer, e.g. ARRIBA 270 at dpm
            ' 11811 gives 3189 and ABAJO 290 gives 3425. Out-of-range values are pulled inside the
            ' image, and negative right and bottom edges become 10.
            Arriba = Arriba / 1000 * dpm
            If Arriba < 0 Then
                Arriba = 0
            ElseIf Arriba > FreeImage.GetHeight(FimgSugerencia) Then
                Arriba = FreeImage.GetHeight(FimgSugerencia) - 10
            End If
            Izquierda = Izquierda / 1000 * dpm
            If Izquierda < 0 Then
                Izquierda = 0
            ElseIf Izquierda > FreeImage.GetWidth(FimgSugerencia) Then
                Izquierda = FreeImage.GetWidth(FimgSugerencia) - 10
            End If

            Derecha = Derecha / 1000 * dpm
            If Derecha < 0 Then
                Derecha = 10
            ElseIf Derecha > FreeImage.GetWidth(FimgSugerencia) Then
                Derecha = FreeImage.GetWidth(FimgSugerencia) - 1
            End If
            Abajo = Abajo / 1000 * dpm
            If Abajo < 0 Then
                Abajo = 10
            ElseIf Abajo > FreeImage.GetHeight(FimgSugerencia) Then
                Abajo = FreeImage.GetHeight(FimgSugerencia) - 1
            End If

            ' When FreeImage.Copy cannot crop the rectangle, it returns a null bitmap, and the
            ' page then counts as not a separator.
            Fimg2 = FreeImage.Copy(FimgSugerencia, Izquierda, Arriba, Derecha, Abajo)
            If Not Fimg2.IsNull Then
                ' Cantidad covers whole rows, including pitch padding. The ratio is checked after
                ' every byte, so the loop stops once P passes Cantidad × porcTinta, e.g. 1000
                ' bytes at 0.65 need 651 ink bytes.
                Cantidad = FreeImage.GetHeight(Fimg2) * FreeImage.GetPitch(Fimg2)
                P = 0
                pBuffer = FreeImage.GetBits(Fimg2)
                ReDim arrayValor(Cantidad - 1)
                Marshal.Copy(pBuffer, arrayValor, 0, Cantidad)

                For Each valor In arrayValor

                    If PaperInvertido Then
                        If valor > 0 Then
                            P += 1
                        End If

                    Else
                        If valor < 255 Then
                            P += 1
                        End If
                    End If

                    If P > Cantidad * porcTinta Then
                        continuar = True
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            Return False
        Finally
            ' This also runs on the early Return False. It frees the crop and the thresholded
            ' copy, but not the caller's FImg, which FimgSugerencia equals when the page was
            ' already 1 bit.
            If Not Fimg2.IsNull Then FreeImage.Unload(Fimg2)
            If Not FimgSugerencia.IsNull AndAlso Not FimgSugerencia.Equals(FImg) Then FreeImage.Unload(FimgSugerencia)
        End Try

        Return continuar
    End Function


End Class
