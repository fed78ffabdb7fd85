' A WPF user control that shows a scanned document one page at a time under an InkCanvas, whose
' strokes serve as rectangular zones the user draws, selects, moves, zooms to and crops. Loading
' first opens the whole file with GDI+ and steps pages with SelectActiveFrame; when that fails it
' switches to a mode where each page is extracted to a temporary file and opened alone. Zones live
' in canvas coordinates and are scaled with the canvas on every zoom or fit, then mapped back to
' bitmap pixels on demand for the rectangle and crop lists. The mouse mode, cycled with the right
' button, decides what a left press and release do, and cursors set by the wheel also mark that
' the next click only restores the mode. Zones are saved in Ink Serialized Format with a side file
' of canvas size and scroll offsets, which LoadZonas applies before it replaces the strokes.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Bitmap = System.Drawing.Bitmap
Imports Rectangle = System.Drawing.Rectangle

Public Class UserControlEditImage

    ''' <summary>
    ''' Turns two corner points into a zone stroke through CrearZona; drawn zones and zones built
    ''' from image rectangles both go through it.
    ''' </summary>
    Dim MyHelper As New UserControlEditImageHelper
    Public Event HeTerminadoDibujar(value As Integer)
    Public Event BitmapRecSeleccionado(CropBitmap As Bitmap)
    Public Event ZonaRecSeleccionado(ZonaRect As Rectangle)
    Public Event HeCreadoZona()
    Public Event ZonasMovidas()
    Public Event ZonasCambiadastamanno()
    Public Event HePulsadoTecla(tecla As Key, Index As Integer)

    ''' <summary>
    ''' ptenter holds the canvas point of the last left press: the first corner of a drawn zone and
    ''' the anchor for drag panning.
    ''' </summary>
    Dim pt, ptenter As Point

    ''' <summary>
    ''' Both lists are rebuilt from scratch by ObtenerCrop whenever ListaZonas, ListaZonasBitmap or
    ''' an ObtenerListaZonas method is read.
    ''' </summary>
    Dim _ListaZonas As List(Of System.Drawing.Rectangle)
    Dim _ListaZonasBitmap As List(Of System.Drawing.Bitmap)

#Region "Propiedades"
    Dim _ZonasVisibilidad As EnumZonasVisibilidad = EnumZonasVisibilidad.Visible
    Dim _MouseCursorAction As EnumControlEditImage = EnumControlEditImage.Scroll
    Dim _MouseWheelAction As EnumMouseWheelAction = EnumMouseWheelAction.Scrooll
    Dim _CurrentImagenPath As String
    Dim _CurrentBitmap As Bitmap
    Dim _TotalPaginas As Integer
    Dim _PaginaActual As Integer
    Dim _PathPlantilla As String
    Dim _AjusteImagenZoom As EnumAjusteImagen
    Dim _AjusteImagenAlCargar As EnumAjusteImagen = EnumAjusteImagen.Horizontal

    Dim __IcrementoZoomMasMenos As Double = 0.15
    Dim _MininmoZoomSelecZona As Double = 0.5
    ''' <summary>
    ''' Net count of plus/minus zoom steps since the last fit or load, so AjusteZoomInicial knows
    ''' how many opposite steps to take.
    ''' </summary>
    Dim _ValorIncrementoZoom As Double = 0
    ''' <summary>
    ''' Running sum of the fractional scale changes passed to EscalarZonas, not their product;
    ''' ZoomZonaSeleccionada compares it with _MininmoZoomSelecZona.
    ''' </summary>
    Dim _Zoom As Double = 0

    ''' <summary>
    ''' Set on a left press that hit an existing zone, so the matching release does not also build a
    ''' zoom rectangle; cleared at the end of the release handler.
    ''' </summary>
    Dim _SelectZoneHitTest As Boolean = False
    ''' <summary>
    ''' Set when a left press only restores the mode cursor after a wheel action, so the matching
    ''' release is ignored once.
    ''' </summary>
    Dim _ZoomVolverClick As Boolean = False
    Public cteNombreArchivoCoordenas As String = "Coord"
    Public cteExtensionArchivosZonas As String = ".ntn"
    Public DeshabilitarCrearZonas As Boolean = False
#End Region

    ''' <summary>
    ''' True when pages come from temporary per-page files rather than frames of one multi-page
    ''' bitmap; it decides how CargarPagina and GetBitmapRectangulo reach a page.
    ''' </summary>
    Dim _DocumentoGrande As Boolean = False
    ''' <summary>
    ''' Builds the temporary file path for each page and deletes all such files in DescargarImagen.
    ''' </summary>
    Dim GestArchTemp As New ArchivosTemporalesUtilidades

#Region "Eventos y Propiedades"

    ''' <summary>
    ''' The getter recomputes the list from the current strokes, so a value given to the setter is
    ''' replaced on the next read.
    ''' </summary>
    Public Property ListaZonas As List(Of System.Drawing.Rectangle)
        Get
            ObtenerCrop(EnumGetZonasMode.ListaRectangulos)
            Return _ListaZonas
        End Get
        Set(value As List(Of System.Drawing.Rectangle))
            _ListaZonas = value
        End Set
    End Property

    Public ReadOnly Property ListaZonasBitmap As List(Of System.Drawing.Bitmap)
        Get
            ObtenerCrop(EnumGetZonasMode.ListaBitmap)
            Return _ListaZonasBitmap
        End Get
    End Property

    ''' <summary>
    ''' Each zone is one stroke, so this also counts strokes that were pasted or loaded from a file.
    ''' </summary>
    Public ReadOnly Property NumeroZonas() As Integer
        Get
            Return inkCanvas.Strokes.Count
        End Get
    End Property


    Public ReadOnly Property NumeroZonasSeleccionadas() As Integer
        Get
            Return inkCanvas.GetSelectedStrokes.Count
        End Get
    End Property

    ''' <summary>
    ''' The setter recolours the strokes present now; Visible makes them blue and every other value
    ''' makes them transparent.
    ''' </summary>
    Public Property ZonasVisibilidad() As EnumZonasVisibilidad
        Get
            Return _ZonasVisibilidad
        End Get
        Set(value As EnumZonasVisibilidad)
            _ZonasVisibilidad = value
            AlternarVisibilidadZonas(_ZonasVisibilidad)
        End Set
    End Property

    Public ReadOnly Property MouseCursorAction() As EnumControlEditImage
        Get
            Return _MouseCursorAction
        End Get
    End Property

    Public Property MouseWheelAction() As EnumMouseWheelAction
        Get
            Return _MouseWheelAction
        End Get
        Set(value As EnumMouseWheelAction)
            _MouseWheelAction = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning an empty string unloads the image and deletes temporary pages; any other value
    ''' loads that file at once.
    ''' </summary>
    Public Property CurrentImagenPath() As String
        Get
            Return _CurrentImagenPath
        End Get
        Set(value As String)
            If value = "" Then
                DescargarImagen()
            Else
                _CurrentImagenPath = value
                LoadImagenFile(_CurrentImagenPath)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The page count is re-read from the bitmap only when _DocumentoGrande is False, a flag this
    ''' setter leaves as the last file load set it.
    ''' </summary>
    Public Property CurrentBitmap() As Bitmap
        Get
            Return _CurrentBitmap
        End Get
        Set(value As Bitmap)
            _CurrentBitmap = value
            LoadImagenBitmap()
        End Set
    End Property


    Public Property TotalPaginas() As Integer
        Get
            Return _TotalPaginas
        End Get
        Set(value As Integer)
            _TotalPaginas = value
        End Set
    End Property

    ''' <summary>
    ''' The setter delegates to CargarPagina, so an out-of-range page shows a message and leaves the
    ''' current page unchanged.
    ''' </summary>
    Public Property PaginaActual() As Integer
        Get
            Return _PaginaActual
        End Get
        Set(value As Integer)
            CargarPagina(value)
        End Set
    End Property

    Public Property PathPalntilla() As String
        Get
            Return _PathPlantilla
        End Get
        Set(value As String)
            _PathPlantilla = value
        End Set
    End Property


    ''' <summary>
    ''' Each fit routine also stores its own value in _AjusteImagenZoom; ZoomInicial undoes the net
    ''' step count and keeps the value given here.
    ''' </summary>
    Public Property AjusteImagenZoom() As EnumAjusteImagen
        Get
            Return _AjusteImagenZoom
        End Get
        Set(value As EnumAjusteImagen)
            _AjusteImagenZoom = value
            Select Case value
                Case EnumAjusteImagen.Horizontal
                    AjusteHorizontal()
                Case EnumAjusteImagen.Vertical
                    AjusteVertical()
                Case EnumAjusteImagen.Tamanno
                    AjusteTamanno()
                Case EnumAjusteImagen.ZoomInicial
                    AjusteZoomInicial()

            End Select
        End Set
    End Property

    Public Property AjusteImagenAlCargar() As EnumAjusteImagen
        Get
            Return _AjusteImagenAlCargar
        End Get
        Set(value As EnumAjusteImagen)
            _AjusteImagenAlCargar = value
        End Set
    End Property

    Public Property IcrementoZoomMasMenos() As Double
        Get
            Return __IcrementoZoomMasMenos
        End Get
        Set(value As Double)
            __IcrementoZoomMasMenos = value
        End Set
    End Property


    Public Property MininmoZoomSelecZona() As Double
        Get
            Return _MininmoZoomSelecZona
        End Get
        Set(value As Double)
            _MininmoZoomSelecZona = value
        End Set
    End Property

    Public Property Zoom() As Double
        Get
            Return _Zoom
        End Get
        Set(value As Double)
            _Zoom = value
            AplicarZoom(value)
        End Set
    End Property

#End Region

#Region "Cargar Documeno Imagen"

    ''' <summary>
    ''' Loads a file and shows its first page, with a fallback for files GDI+ cannot open whole;
    ''' errors are reported in a message box rather than thrown.
    ''' </summary>
    Public Sub LoadImagenFile(ByVal strimage As String)
        _DocumentoGrande = False
        Try
            Try

                _CurrentImagenPath = strimage
                ' First attempt: open the whole file as one GDI+ bitmap, whose frames are the
                ' pages; on success the method ends here.
                _CurrentBitmap = New System.Drawing.Bitmap(strimage)
                LoadImagenBitmap()
                Exit Sub
            Catch ex As Exception
                ' Frees whatever bitmap is held before falling back to per-page extraction.
                If Not _CurrentBitmap Is Nothing Then
                    _CurrentBitmap.Dispose()
                    GC.Collect()
                End If
            End Try

            ' From here on, pages come one per file from temporary extraction. SelectActiveFrame
            ' is no longer used, and LoadImagenBitmap keeps the existing _TotalPaginas instead of
            ' counting frames.
            _DocumentoGrande = True
            Dim KitImgn As New ObneRel.CKitImagen
            ' Page 1 is extracted to its own temporary file, and that file is opened only if the
            ' extraction reports success.
            strimage = GestArchTemp.ObtenerRutaArchivoPagina(_CurrentImagenPath, 1)
            If KitImgn.ExtraerNumeroPagina2(_CurrentImagenPath, 1, strimage, _TotalPaginas) Then
                _CurrentBitmap = New System.Drawing.Bitmap(strimage)
                LoadImagenBitmap()
            End If
            If IsNothing(_CurrentBitmap) Then
                MessageBox.Show("No se ha podido extraer la página 1", vbInformation, MessageBoxButton.OK)
            End If
        Catch ex As Exception
            ' Any failure in the fallback path clears the path and the large-document flag, so the
            ' control is left with no image loaded.
            MessageBox.Show(ex.Message & vbCr & "El formato de la imágen es incompatible, o el tamaño del archivo es más grande del permitido.", "DigiFactIn - Error al cargar la imágen", MessageBoxButton.OK, MessageBoxImage.Information)
            _CurrentImagenPath = ""
            _DocumentoGrande = False
            If Not _CurrentBitmap Is Nothing Then
                _CurrentBitmap.Dispose()
                GC.Collect()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shows _CurrentBitmap, sizes the canvas to the image so stroke and pixel coordinates start in
    ''' step, resets _Zoom, then applies the load-time fit through the AjusteImagenZoom setter.
    ''' </summary>
    Private Sub LoadImagenBitmap()

        Try
            If Not _DocumentoGrande Then
                _TotalPaginas = _CurrentBitmap.GetFrameCount(FrameDimension.Page)
            End If
            _PaginaActual = 1
            ImagenMia.ImageSource = Convert(_CurrentBitmap)

            inkCanvas.Height = ImagenMia.ImageSource.Height
            inkCanvas.Width = ImagenMia.ImageSource.Width
            inkCanvas.UpdateLayout()
            _Zoom = 0

            ' The fit runs after the canvas has taken the native image size, because each fit
            ' measures its factor against the canvas size it finds.
            AjusteImagenZoom = _AjusteImagenAlCargar

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Copies a GDI+ bitmap into a WPF BitmapImage by encoding it as BMP into a memory stream; the
    ''' stream is not closed here and stays referenced by the BitmapImage.
    ''' </summary>
    Private Function Convert(src As Bitmap) As BitmapImage

        Dim ms As New MemoryStream()

        ' ImageFormat can vary depending on image format.
        src.Save(ms, ImageFormat.Bmp)

        Dim bmp As New BitmapImage()
        bmp.BeginInit()
        ' Save leaves the stream positioned at its end, so it is rewound before the BitmapImage
        ' reads from it.
        ms.Seek(0, SeekOrigin.Begin)
        bmp.StreamSource = ms
        bmp.EndInit()

        Return bmp
    End Function
    ''' <summary>
    ''' Shows page NumPag (1-based) and returns True on success; every failure returns False, some
    ''' of them after showing a message.
    ''' </summary>
    Public Function CargarPagina(ByVal NumPag As Integer) As Boolean

        Try
            ' Valid pages run from 1 to _TotalPaginas; page 0 or any value above the count is
            ' rejected before anything changes.
            If NumPag > _TotalPaginas OrElse NumPag < 1 Then
                MessageBox.Show("Número Páginas incorrecto")
                Return False
            End If
            _PaginaActual = NumPag
            ' Crops from the previous page are disposed, since they belong to a page no longer
            ' shown.
            If Not _ListaZonasBitmap Is Nothing Then
                For Each ZonasBmp As Bitmap In _ListaZonasBitmap
                    If Not ZonasBmp Is Nothing Then ZonasBmp.Dispose()
                Next
            End If
            If Not _DocumentoGrande Then
                Try
                    ' Frames are zero-based, so page 3 selects frame 2; the canvas is resized but
                    ' existing strokes are not rescaled.
                    _CurrentBitmap.SelectActiveFrame(FrameDimension.Page, _PaginaActual - 1)
                    ImagenMia.ImageSource = Convert(_CurrentBitmap)

                    inkCanvas.Height = ImagenMia.ImageSource.Height
                    inkCanvas.Width = ImagenMia.ImageSource.Width
                    inkCanvas.UpdateLayout()
                    Return True
                Catch ex As Exception
                    ' If the frame cannot be selected, the control switches for good to per-page
                    ' temporary files and continues with the extraction below.
                    _DocumentoGrande = True
                    If Not _CurrentBitmap Is Nothing Then
                        _CurrentBitmap.Dispose()
                        GC.Collect()
                    End If
                End Try
            End If

            Dim KitImgn As New ObneRel.CKitImagen
            Dim RutaTemp As String = GestArchTemp.ObtenerRutaArchivoPagina(_CurrentImagenPath, NumPag)
            ' An existing temporary file for the page is reused as is; extraction runs only when
            ' the file is absent, and failure is reported when it still does not exist.
            If Not File.Exists(RutaTemp) AndAlso Not KitImgn.ExtraerNumeroPagina2(_CurrentImagenPath, NumPag, RutaTemp, _TotalPaginas) Then
                If Not File.Exists(RutaTemp) Then MessageBox.Show(KitImgn.Error.ToString & vbCr & "NO se ha podido extraer la página " & NumPag.ToString.Trim, vbInformation, MessageBoxButton.OK)
                Return False
            End If

            _CurrentBitmap = New System.Drawing.Bitmap(RutaTemp)
            ImagenMia.ImageSource = Convert(_CurrentBitmap)

            inkCanvas.Height = ImagenMia.ImageSource.Height
            inkCanvas.Width = ImagenMia.ImageSource.Width
            inkCanvas.UpdateLayout()
            _PaginaActual = NumPag
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Unloads the image: clears the display and every zone, disposes the crops and the bitmap, and
    ''' deletes all temporary page files.
    ''' </summary>
    Public Sub DescargarImagen()
        ImagenMia.ImageSource = Nothing
        inkCanvas.Strokes.Clear()
        inkCanvas.UpdateLayout()
        If Not _ListaZonasBitmap Is Nothing Then
            For Each ZonaBm As Bitmap In _ListaZonasBitmap
                If Not ZonaBm Is Nothing Then ZonaBm.Dispose()
            Next
        End If
        If Not _CurrentBitmap Is Nothing Then
            _CurrentBitmap.Dispose()
        End If
        GC.Collect()
        GestArchTemp.BorrarTodoslosTemporales()
        _CurrentImagenPath = ""
    End Sub

#End Region

#Region "Cargar Zonas"

    ''' <summary>
    ''' Saves the zones to destination, or to _PathPlantilla when it is empty, overwriting both the
    ''' stroke file and its coordinates side file.
    ''' </summary>
    Public Sub GuardarZonas(Optional ByVal destination As String = "")

        Try
            If destination = "" Then
                destination = _PathPlantilla
            End If
            If System.IO.File.Exists(destination) Then
                System.IO.File.Delete(destination)
            End If
            ' GetNombreArchivoCoordenas already returns a path that includes the directory; for an
            ' absolute destination Path.Combine returns that rooted second path unchanged.
            Dim NombreArchivoCoord As String = Path.Combine(Path.GetDirectoryName(destination), GetNombreArchivoCoordenas(destination))
            If System.IO.File.Exists(NombreArchivoCoord) Then
                System.IO.File.Delete(NombreArchivoCoord)
            End If

            Dim file As New StreamWriter(New FileStream(NombreArchivoCoord, FileMode.Create))
            ' Four lines in this order: canvas height, canvas width, horizontal offset, vertical
            ' offset; both LoadZonas overloads read them back by position.
            Dim Datos(3) As String
            Datos(0) = inkCanvas.ActualHeight.ToString
            Datos(1) = inkCanvas.ActualWidth.ToString
            Datos(2) = scrollPicture.HorizontalOffset.ToString
            Datos(3) = scrollPicture.VerticalOffset.ToString

            For i = 0 To 3
                file.WriteLine(Datos(i))
            Next
            file.Close()


            ' The strokes are written with StrokeCollection.Save, which uses Ink Serialized Format
            ' and keeps positions in the canvas coordinates current at save time.
            Dim str As New FileStream(destination, FileMode.Create, FileAccess.Write)
            inkCanvas.Strokes.Save(str)
            str.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads zones from streams; the optional coordinates stream first restores the canvas size and
    ''' scroll offsets, so the saved strokes land over the same part of the image.
    ''' </summary>
    Public Sub LoadZonas(ByVal StreamZonas As Stream, Optional ByVal StreamZonasCoord As Stream = Nothing)

        Try
            If Not StreamZonasCoord Is Nothing Then
                Dim file As Stream = StreamZonasCoord
                ' A Visual Basic array bound is its last index, so the buffer is one byte longer
                ' than the stream; that zero byte ends up after the last separator and is never
                ' parsed.
                Dim result(file.Length) As Byte
                Dim Linea As String = ""
                Try
                    file.Read(result, 0, result.Length)
                    If result.Length > 0 Then
                        Linea = System.Text.Encoding.UTF8.GetString(result)
                    End If

                Finally
                    file.Close()
                End Try

                ' WriteLine ends lines with CR LF, so splitting on CR leaves a leading LF on later
                ' pieces, which Double.TryParse accepts as leading white space.
                Dim Datos() As String = Linea.Split(vbCr)
                Dim NuevoAlto As Double
                Dim NuevoAncho As Double
                Dim NuevoScrollHorizontal As Double
                Dim NuevoScrollVertical As Double

                ' A value that fails to parse leaves that dimension as it is; fewer than four
                ' pieces throws on indexing and ends in the message box.
                If Double.TryParse(Datos(0), NuevoAlto) Then inkCanvas.Height = NuevoAlto
                If Double.TryParse(Datos(1), NuevoAncho) Then inkCanvas.Width = NuevoAncho

                If Double.TryParse(Datos(2), NuevoScrollHorizontal) Then scrollPicture.ScrollToHorizontalOffset(NuevoScrollHorizontal)
                If Double.TryParse(Datos(3), NuevoScrollVertical) Then scrollPicture.ScrollToVerticalOffset(NuevoScrollVertical)

                inkCanvas.UpdateLayout()
                Me.UpdateLayout()
            End If

            ' The loaded strokes replace the whole collection, and the step counter is reset
            ' because they already match the restored canvas size.
            inkCanvas.Strokes = New StrokeCollection(StreamZonas)
            _ValorIncrementoZoom = 0

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' File-based variant: source also becomes _PathPlantilla, so the coordinates file opened below
    ''' is always the one derived from the zone file being read.
    ''' </summary>
    Public Sub LoadZonas(Optional ByVal source As String = "", Optional ConCoord As Boolean = True)

        Try
            If source = "" Then
                source = _PathPlantilla
            Else
                _PathPlantilla = source
            End If
            If ConCoord Then
                ' Passing an empty string makes GetNombreArchivoCoordenas use _PathPlantilla, just
                ' set from source or kept from before.
                Dim file As Stream = New FileStream(GetNombreArchivoCoordenas(""), FileMode.Open)
                Dim result(file.Length) As Byte
                Dim Linea As String = ""
                Try
                    file.Read(result, 0, result.Length)
                    If result.Length > 0 Then
                        Linea = System.Text.Encoding.UTF8.GetString(result)
                    End If

                Finally
                    file.Close()
                End Try

                Dim Datos() As String = Linea.Split(vbCr)
                Dim NuevoAlto As Double
                Dim NuevoAncho As Double
                Dim NuevoScrollHorizontal As Double
                Dim NuevoScrollVertical As Double

                If Double.TryParse(Datos(0), NuevoAlto) Then inkCanvas.Height = NuevoAlto
                If Double.TryParse(Datos(1), NuevoAncho) Then inkCanvas.Width = NuevoAncho
                If Double.TryParse(Datos(2), NuevoScrollHorizontal) Then scrollPicture.ScrollToHorizontalOffset(NuevoScrollHorizontal)
                If Double.TryParse(Datos(3), NuevoScrollVertical) Then scrollPicture.ScrollToVerticalOffset(NuevoScrollVertical)
                inkCanvas.UpdateLayout()
                Me.UpdateLayout()
            End If
            Dim str As New FileStream(source, FileMode.Open, FileAccess.Read)
            inkCanvas.Strokes = New StrokeCollection(str)
            str.Close()
            _ValorIncrementoZoom = 0

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the coordinates file path beside the template: for a template at C:\plant\fact.isf
    ''' with the default fields it returns C:\plant\factCoord.ntn.
    ''' </summary>
    Public Function GetNombreArchivoCoordenas(Optional ByVal rutaPla As String = "") As String
        If rutaPla = "" Then
            rutaPla = _PathPlantilla
        End If
        Return Path.Combine(Path.GetDirectoryName(rutaPla), Path.GetFileNameWithoutExtension(rutaPla) & cteNombreArchivoCoordenas & cteExtensionArchivosZonas)
    End Function

    Public Sub BorrarTodasZonas()
        ' The count is converted to Boolean, so any non-zero count clears the strokes.
        If inkCanvas.Strokes.Count Then
            inkCanvas.Strokes.Clear()
        End If
    End Sub

    ''' <summary>
    ''' One DrawingAttributes object is assigned to every stroke, so all zones share the same colour
    ''' settings afterwards.
    ''' </summary>
    Private Sub AlternarVisibilidadZonas(ByVal Mostrar As EnumZonasVisibilidad)

        Dim att As New DrawingAttributes()
        If Mostrar = EnumZonasVisibilidad.Visible Then
            att.Color = Colors.Blue
        ElseIf Mostrar = EnumZonasVisibilidad.VisibleVerde Then
            att.Color = Colors.Transparent
        Else
            att.Color = Colors.Transparent
        End If
        For Each Stroke As Stroke In inkCanvas.Strokes
            Stroke.DrawingAttributes = att
        Next
        inkCanvas.UpdateLayout()
    End Sub

    ''' <summary>
    ''' Removes only the selected zones; with nothing selected it shows a message and changes
    ''' nothing.
    ''' </summary>
    Public Sub BorrarZonasSeleccionadas()
        If inkCanvas.GetSelectedStrokes.Count = 0 Then
            MessageBox.Show("No tiene zonas Seleccionadas para borrar")
            Exit Sub
        Else
            inkCanvas.Strokes.Remove(inkCanvas.GetSelectedStrokes)

        End If
    End Sub

#End Region

#Region "Funciones Zonas"
    ''' <summary>
    ''' Deletes the zone at a zero-based index by selecting it and removing the selection; a
    ''' negative index passes both checks and throws in SeleccionarZonaIndex.
    ''' </summary>
    Public Sub BorrarZonaIndex(ByVal Index As Integer)

        If inkCanvas.Strokes.Count = 0 Then

            MessageBox.Show("No tiene zonas Seleccionadas para borrar")

            Exit Sub

        End If

        If Index >= inkCanvas.Strokes.Count Then

            MessageBox.Show("Indice demasiado grande")

            Exit Sub

        End If

        SeleccionarZonaIndex(Index)

        inkCanvas.Strokes.Remove(inkCanvas.GetSelectedStrokes)

        inkCanvas.UpdateLayout()

    End Sub

    ''' <summary>
    ''' InkCanvas.Select replaces the current selection, so afterwards exactly the stroke at Index
    ''' is selected.
    ''' </summary>
    Public Sub SeleccionarZonaIndex(ByVal Index As Integer)

        inkCanvas.GetSelectedStrokes.Clear()

        Dim stroke As New StrokeCollection()

        stroke.Add(inkCanvas.Strokes(Index))

        inkCanvas.Select(stroke)

    End Sub

    ''' <summary>
    ''' Selects the zone and scrolls its bounds into view without changing the zoom.
    ''' </summary>
    Public Sub MostrarSinZoonZonaIndex(ByVal Index As Integer)
        SeleccionarZonaIndex(Index)
        inkCanvas.BringIntoView(inkCanvas.GetSelectedStrokes.Item(0).GetBounds)
    End Sub

    Public Sub SeleccionarTodasZonas()
        inkCanvas.Select(inkCanvas.Strokes)
    End Sub

    ''' <summary>
    ''' Replaces every zone with one per image-pixel rectangle, converting each to canvas
    ''' coordinates at the current zoom.
    ''' </summary>
    Public Sub CrearListaZonasSobreImagen(ByVal lRect As List(Of Rectangle))

        BorrarTodasZonas()
        Dim NewStroke As New StrokeCollection
        Dim NewPointTopLeft As New Point
        Dim NewPointBottonRight As New Point

        For Each rect As Rectangle In lRect
            Dim rectStroke As Rect = GetRectStrokeRelativoRectImagen(rect)

            NewPointTopLeft.X = rectStroke.Left
            NewPointTopLeft.Y = rectStroke.Top
            NewPointBottonRight.X = rectStroke.Right
            NewPointBottonRight.Y = rectStroke.Bottom

            NewStroke.Add(MyHelper.CrearZona(NewPointTopLeft, NewPointBottonRight, False, EnumTipoZonaAutomatica.Encontrada))

        Next

        inkCanvas.Strokes.Add(NewStroke)

    End Sub

    ''' <summary>
    ''' Adds one zone around an image-pixel rectangle with padding; a rectangle that maps to an
    ''' all-zero Rect adds nothing.
    ''' </summary>
    Public Sub CrearZonaSobreImagen(ByVal r As Rectangle, Optional ByVal TipoZona As EnumTipoZonaAutomatica = EnumTipoZonaAutomatica.Encontrada)

        Dim NewStroke As New StrokeCollection
        Dim NewPointTopLeft As New Point
        Dim NewPointBottonRight As New Point
        Dim AltoZona As Integer = 4
        Dim AnchoZona As Integer = 20
        Dim rectStroke As Rect = GetRectStrokeRelativoRectImagen(r)
        If rectStroke = New System.Windows.Rect(0, 0, 0, 0) Then Exit Sub
        ' Padding example: canvas rect Left 50, Top 2, Right 150, Bottom 30 gives corners (30, 2)
        ' and (162, 33), because the top keeps 2 when 2 - 4 is not positive, right grows by 20 - 8
        ' and bottom by 4 - 1.
        NewPointTopLeft.X = IIf(rectStroke.Left - AnchoZona > 0, rectStroke.Left - AnchoZona, rectStroke.Left)
        NewPointTopLeft.Y = IIf(rectStroke.Top - AltoZona > 0, rectStroke.Top - AltoZona, rectStroke.Top)
        NewPointBottonRight.X = rectStroke.Right + AnchoZona - 8
        NewPointBottonRight.Y = rectStroke.Bottom + AltoZona - 1
        ' For any type other than Encontrada both corners are the padded top-left point, so the
        ' zone is built from a single point.
        If TipoZona <> EnumTipoZonaAutomatica.Encontrada Then
            NewStroke.Add(MyHelper.CrearZona(NewPointTopLeft, NewPointTopLeft, True, TipoZona))
        Else
            NewStroke.Add(MyHelper.CrearZona(NewPointTopLeft, NewPointBottonRight, True, TipoZona))
        End If

        inkCanvas.Strokes.Add(NewStroke)
    End Sub

    ''' <summary>
    ''' Shifts every zone by the same canvas-unit offset; the stylus tip shape is transformed too.
    ''' </summary>
    Public Sub MoverTodasZonas(ByVal DesplX As Double, ByVal DesplY As Double)

        If inkCanvas.Strokes.Count > 0 Then
            Dim matrix As New Matrix
            matrix.Translate(DesplX, DesplY)
            inkCanvas.Strokes.Transform(matrix, True)
            inkCanvas.UpdateLayout()
        End If
    End Sub

#End Region

#Region "Portapapeless"

    Public Sub PegarZonas()
        If inkCanvas.CanPaste Then
            ' Pasted zones are placed at the fixed canvas point (100, 100), whatever the scroll
            ' position.
            inkCanvas.Paste(New Point(100, 100))
        End If
    End Sub

    Public Sub CopiarZonas()
        inkCanvas.CopySelection()

    End Sub

    ''' <summary>
    ''' Copies and then removes the selection; with nothing selected the removal step shows its
    ''' message.
    ''' </summary>
    Public Sub CortarZonas()
        CopiarZonas()
        BorrarZonasSeleccionadas()
    End Sub

#End Region


#Region "Cambiar Preferencias"

    ''' <summary>
    ''' Sets the left-button mode, matching editing mode and cursor; GestureOnly lets a press and
    ''' release reach the handlers below without the InkCanvas drawing ink.
    ''' </summary>
    Public Sub SelectModeCursorAction(ByVal pCursor As EnumControlEditImage)
        _MouseCursorAction = pCursor
        inkCanvas.UseCustomCursor = True
        Select Case _MouseCursorAction
            Case EnumControlEditImage.CrearZona
                inkCanvas.EditingMode = InkCanvasEditingMode.GestureOnly
                inkCanvas.Cursor = Cursors.ScrollAll

            Case EnumControlEditImage.Seleccion
                inkCanvas.UseCustomCursor = False
                inkCanvas.EditingMode = InkCanvasEditingMode.Select
            Case EnumControlEditImage.ZoomRectangulo
                inkCanvas.EditingMode = InkCanvasEditingMode.GestureOnly
                inkCanvas.Cursor = Cursors.SizeWE
            Case EnumControlEditImage.CopiarRectangulo
                inkCanvas.Cursor = Cursors.Pen
                inkCanvas.EditingMode = InkCanvasEditingMode.GestureOnly
            Case EnumControlEditImage.Scroll
                inkCanvas.Cursor = Cursors.Arrow
                inkCanvas.EditingMode = InkCanvasEditingMode.None
            Case Else
                MessageBox.Show("Not Implementado")
        End Select
    End Sub

    ''' <summary>
    ''' Zoom mode marks itself with the SizeWE cursor; scroll mode restores the cursor of the
    ''' current left-button mode.
    ''' </summary>
    Public Sub SelectMouseWheelAction(ByVal pMouseWheelAction As EnumMouseWheelAction)
        inkCanvas.UseCustomCursor = True
        _MouseWheelAction = pMouseWheelAction
        If _MouseWheelAction = EnumMouseWheelAction.Zoom Then
            inkCanvas.Cursor = Cursors.SizeWE
        Else
            SelectModeCursorAction(_MouseCursorAction)
        End If
    End Sub

#End Region

#Region "Eventos Contorles"

    ''' <summary>
    ''' Right-click cycles Scroll, Seleccion, CrearZona, CopiarRectangulo, ZoomRectangulo and back
    ''' to Scroll; with DeshabilitarCrearZonas set, Seleccion skips straight to CopiarRectangulo.
    ''' </summary>
    Private Sub inkCanvas_PreviewMouseRightButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Select Case _MouseCursorAction
            Case EnumControlEditImage.Seleccion

                If DeshabilitarCrearZonas Then
                    SelectModeCursorAction(EnumControlEditImage.CopiarRectangulo)
                Else
                    SelectModeCursorAction(EnumControlEditImage.CrearZona)
                End If

            Case EnumControlEditImage.CrearZona
                SelectModeCursorAction(EnumControlEditImage.CopiarRectangulo)
            Case EnumControlEditImage.ZoomRectangulo
                SelectModeCursorAction(EnumControlEditImage.Scroll)
            Case EnumControlEditImage.Scroll
                SelectModeCursorAction(EnumControlEditImage.Seleccion)
            Case EnumControlEditImage.CopiarRectangulo
                SelectModeCursorAction(EnumControlEditImage.ZoomRectangulo)
            Case Else
                MessageBox.Show("No Implementado")
        End Select
    End Sub

    ''' <summary>
    ''' Records the press point for the release and move handlers, then handles the press-time part
    ''' of zoom and selection modes.
    ''' </summary>
    Private Sub inkCanvas_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ptenter = e.GetPosition(inkCanvas)

        If Not inkCanvas.Cursor Is Nothing Then
            ' These three cursors are only set by the wheel handler, so a press while one is shown
            ' just restores the mode cursor and flags the release to be skipped.
            If inkCanvas.Cursor.Equals(Cursors.SizeNWSE) OrElse
                inkCanvas.Cursor.Equals(Cursors.SizeNESW) OrElse
                inkCanvas.Cursor.Equals(Cursors.SizeNS) Then
                _ZoomVolverClick = True
                SelectModeCursorAction(_MouseCursorAction)
                Exit Sub
            End If
        End If

        If _MouseCursorAction = EnumControlEditImage.ZoomRectangulo Then

            Dim HitStrokes As New StrokeCollection()
            ' A 100-unit hit diameter selects every zone near the press; ZoomZonaSeleccionada then
            ' zooms to the first selected one.
            HitStrokes = inkCanvas.Strokes.HitTest(e.GetPosition(inkCanvas), 100)
            If HitStrokes.Count > 0 Then
                _SelectZoneHitTest = True
                inkCanvas.Select(HitStrokes)
                ZoomZonaSeleccionada()
            End If
        ElseIf _MouseCursorAction = EnumControlEditImage.Seleccion Then
            Dim HitStrokes As New StrokeCollection()
            HitStrokes = inkCanvas.Strokes.HitTest(e.GetPosition(inkCanvas), 25)
            ' Selection by click happens only when the 25-unit hit test finds exactly one zone;
            ' overlapping zones fall back to the InkCanvas's own selection.
            If HitStrokes.Count = 1 Then
                _SelectZoneHitTest = True
                Dim Hitstroke2 As New StrokeCollection
                Hitstroke2.Add(HitStrokes.Item(0))
                inkCanvas.Select(Hitstroke2)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Completes the action begun at the press, using ptenter as the first corner and the release
    ''' point as the second.
    ''' </summary>
    Private Sub inkCanvas_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Try

            If _ZoomVolverClick Then
                _ZoomVolverClick = False
                Exit Sub
            End If

            ' A drawn zone is kept, the mode returns to Seleccion so the new zone can be adjusted,
            ' and listeners are told a zone was created.
            If _MouseCursorAction = EnumControlEditImage.CrearZona Then
                Dim ptu As Point = e.GetPosition(inkCanvas)
                Dim NewStroke As Stroke = MyHelper.CrearZona(ptenter, ptu, False, EnumTipoZonaAutomatica.Encontrada)
                inkCanvas.Strokes.Add(NewStroke)

                SelectModeCursorAction(EnumControlEditImage.Seleccion)

                RaiseEvent HeCreadoZona()
                RaiseEvent HeTerminadoDibujar(1)

            ElseIf _MouseCursorAction = EnumControlEditImage.Scroll Then

                SelectModeCursorAction(_MouseCursorAction)

            ElseIf _MouseCursorAction = EnumControlEditImage.CopiarRectangulo Then
                ' The copy rectangle is never added to the canvas; only its image-pixel rectangle
                ' and the matching crop are raised to listeners.
                Dim ptu As Point = e.GetPosition(inkCanvas)
                Dim NewStroke As Stroke = MyHelper.CrearZona(ptenter, ptu, True, EnumTipoZonaAutomatica.Encontrada)
                Dim ImgBmp As Bitmap = GetBitmapStroke(NewStroke)
                RaiseEvent ZonaRecSeleccionado(GetZonaStroke(NewStroke))
                RaiseEvent BitmapRecSeleccionado(ImgBmp)

            ElseIf _MouseCursorAction = EnumControlEditImage.ZoomRectangulo Then

                Dim ptu As Point = e.GetPosition(inkCanvas)
                ' ZoomZonaIndex works on canvas strokes, so a temporary stroke is added, zoomed to
                ' and then removed as the last stroke.
                If Not _SelectZoneHitTest Then
                    Dim NewStroke As Stroke = MyHelper.CrearZona(ptenter, ptu, True, EnumTipoZonaAutomatica.Encontrada)
                    GetBitmapStroke(NewStroke)

                    inkCanvas.Strokes.Add(NewStroke)
                    ZoomZonaIndex(inkCanvas.Strokes.Count - 1)
                    inkCanvas.UpdateLayout()
                    inkCanvas.Strokes.RemoveAt(inkCanvas.Strokes.Count - 1)
                End If
            End If

            _SelectZoneHitTest = False

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a green outline as a child element of the canvas; children are not strokes, so it is
    ''' neither counted, saved nor cropped as a zone.
    ''' </summary>
    Private Sub DibujarRectangulo(ByVal rectSelecc As Rect)
        Dim rect As New Shapes.Rectangle()
        rect.Stroke = New System.Windows.Media.SolidColorBrush(Colors.Green)
        rect.Fill = New System.Windows.Media.SolidColorBrush(Colors.Transparent)
        rect.Width = rectSelecc.Width
        rect.Height = rectSelecc.Height
        InkCanvas.SetLeft(rect, rectSelecc.Left)
        InkCanvas.SetTop(rect, rectSelecc.Top)
        inkCanvas.Children.Add(rect)

    End Sub


    ''' <summary>
    ''' Drag panning: offsets grow by the press point minus the current point, e.g. pressing at X
    ''' 200 and moving to 180 scrolls 20 units right.
    ''' </summary>
    Private Sub inkCanvas_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        If _MouseCursorAction = EnumControlEditImage.Scroll AndAlso e.LeftButton = MouseButtonState.Pressed Then
            inkCanvas.Cursor = Cursors.Hand
            scrollPicture.ScrollToHorizontalOffset(scrollPicture.HorizontalOffset + ptenter.X - e.GetPosition(inkCanvas).X)
            scrollPicture.ScrollToVerticalOffset(scrollPicture.VerticalOffset + ptenter.Y - e.GetPosition(inkCanvas).Y)
        End If
    End Sub

    ''' <summary>
    ''' The middle button toggles the wheel between zoom and scroll.
    ''' </summary>
    Private Sub inkCanvas_PreviewMouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        If e.ChangedButton = MouseButton.Middle Then
            If _MouseWheelAction = EnumMouseWheelAction.Zoom Then
                SelectMouseWheelAction(EnumMouseWheelAction.Scrooll)
            Else
                SelectMouseWheelAction(EnumMouseWheelAction.Zoom)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The wheel zooms when zoom mode is on or left Ctrl is held, one step per event whatever the
    ''' delta size; otherwise it only sets the marker cursor.
    ''' </summary>
    Private Sub inkCanvas_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs)
        inkCanvas.UseCustomCursor = True
        If _MouseWheelAction = EnumMouseWheelAction.Zoom OrElse
            Keyboard.IsKeyDown(Key.LeftCtrl) Then

            If e.Delta > 0 Then
                MasMenosZoom(1)
                inkCanvas.Cursor = System.Windows.Input.Cursors.SizeNWSE
            Else
                MasMenosZoom(-1)
                inkCanvas.Cursor = System.Windows.Input.Cursors.SizeNESW
            End If
        Else
            inkCanvas.Cursor = System.Windows.Input.Cursors.SizeNS
        End If
    End Sub

    Private Sub inkCanvas_SelectionMoved(ByVal sender As Object, ByVal e As EventArgs) Handles inkCanvas.SelectionMoved
        RaiseEvent ZonasMovidas()
    End Sub

    Private Sub inkCanvas_SelectionResized(sender As Object, e As EventArgs) Handles inkCanvas.SelectionResized
        RaiseEvent ZonasCambiadastamanno()
    End Sub

#End Region

#Region "Zoom"

    ''' <summary>
    ''' One zoom step of __IcrementoZoomMasMenos times Signo: with 0.15, width 1000 becomes 1150,
    ''' and one step down then gives 977.5, so steps do not exactly cancel.
    ''' </summary>
    Public Sub MasMenosZoom(ByVal Signo As Integer)
        Dim NuevoValorPorcentaje As Double = __IcrementoZoomMasMenos * Signo
        _ValorIncrementoZoom += Signo
        inkCanvas.Width = Math.Round(inkCanvas.ActualWidth + (inkCanvas.ActualWidth * NuevoValorPorcentaje), 2)
        inkCanvas.Height = Math.Round(inkCanvas.ActualHeight + (inkCanvas.ActualHeight * NuevoValorPorcentaje), 2)
        EscalarZonas(NuevoValorPorcentaje,
                     NuevoValorPorcentaje)
    End Sub

    ''' <summary>
    ''' Matrix.Scale scales about the canvas origin, so stroke positions and sizes grow by the same
    ''' factor as the canvas and zones stay over the same pixels.
    ''' </summary>
    Private Sub EscalarZonas(ByVal IncrementoSignoX As Double, ByVal IncrementoSignoY As Double)

        If inkCanvas.Strokes.Count > 0 Then
            Dim matrix As New Matrix
            matrix.Scale(1 + IncrementoSignoX, 1 + IncrementoSignoY)
            inkCanvas.Strokes.Transform(matrix, True)
            inkCanvas.UpdateLayout()
        End If

        _Zoom += IncrementoSignoX
    End Sub

    ''' <summary>
    ''' Takes as many opposite steps as _ValorIncrementoZoom counts; per the rounding in
    ''' MasMenosZoom, the size ends close to, not always at, its earlier value.
    ''' </summary>
    Private Sub AjusteZoomInicial()

        Dim Valor As Integer = _ValorIncrementoZoom
        If _ValorIncrementoZoom > 0 Then
            For i = 1 To Valor
                MasMenosZoom(-1)
            Next
        ElseIf _ValorIncrementoZoom < 0 Then
            Valor *= -1
            For i = 1 To Valor
                MasMenosZoom(1)
            Next
        End If

        _ValorIncrementoZoom = 0
    End Sub

    ''' <summary>
    ''' Resets to native size, then enlarges by the given fraction, e.g. 0.5 makes the canvas and
    ''' zones 1.5 times native.
    ''' </summary>
    Private Sub AplicarZoom(ByVal PorcentajeZoom As Double)

        AjusteTamanno()

        Dim NuevoValorPorcentaje As Double = PorcentajeZoom
        _ValorIncrementoZoom = 0

        inkCanvas.Width = Math.Round(inkCanvas.ActualWidth + (inkCanvas.ActualWidth * NuevoValorPorcentaje), 2)
        inkCanvas.Height = Math.Round(inkCanvas.ActualHeight + (inkCanvas.ActualHeight * NuevoValorPorcentaje), 2)
        EscalarZonas(NuevoValorPorcentaje, NuevoValorPorcentaje)
    End Sub

    ''' <summary>
    ''' Fits the width to the viewer: old width 2000 and viewer 800 give a factor of -0.6, so height
    ''' 2800 becomes 1120 and zones scale by 0.4.
    ''' </summary>
    Private Sub AjusteHorizontal()
        Dim AltoActual = inkCanvas.ActualWidth
        inkCanvas.Width = scrollPicture.ActualWidth
        inkCanvas.UpdateLayout()
        Dim NuevoValorPorcentaje As Double = ((inkCanvas.ActualWidth * 100 / AltoActual) - 100) / 100
        inkCanvas.Height = Math.Round(inkCanvas.ActualHeight + (inkCanvas.ActualHeight * NuevoValorPorcentaje), 2)
        EscalarZonas(NuevoValorPorcentaje, NuevoValorPorcentaje)
        _ValorIncrementoZoom = 0
        _AjusteImagenZoom = EnumAjusteImagen.Horizontal
    End Sub

    ''' <summary>
    ''' Same as the horizontal fit with the axes swapped; the new width is not rounded.
    ''' </summary>
    Private Sub AjusteVertical()
        Dim AltoActual = inkCanvas.ActualHeight
        inkCanvas.Height = scrollPicture.ActualHeight
        inkCanvas.UpdateLayout()
        Dim NuevoValorPorcentaje As Double = ((inkCanvas.ActualHeight * 100 / AltoActual) - 100) / 100
        inkCanvas.Width = inkCanvas.ActualWidth + (inkCanvas.ActualWidth * NuevoValorPorcentaje)
        EscalarZonas(NuevoValorPorcentaje, NuevoValorPorcentaje)
        _ValorIncrementoZoom = 0
        _AjusteImagenZoom = EnumAjusteImagen.Vertical
    End Sub

    ''' <summary>
    ''' Returns the canvas to the image source's own size; the factor comes from the height ratio
    ''' alone and is applied to zones on both axes.
    ''' </summary>
    Private Sub AjusteTamanno()
        Dim AltoActual = inkCanvas.ActualHeight
        Dim AnchoActual = inkCanvas.ActualWidth
        inkCanvas.Height = ImagenMia.ImageSource.Height
        inkCanvas.Width = ImagenMia.ImageSource.Width
        inkCanvas.UpdateLayout()
        Dim NuevoValorPorcentaje As Double = ((inkCanvas.ActualHeight * 100 / AltoActual) - 100) / 100
        EscalarZonas(NuevoValorPorcentaje, NuevoValorPorcentaje)
        _ValorIncrementoZoom = 0
        _AjusteImagenZoom = EnumAjusteImagen.Tamanno

    End Sub

    ''' <summary>
    ''' Zooms to at least _MininmoZoomSelecZona plus one step and brings the first selected zone
    ''' into view; it throws when no zone is selected.
    ''' </summary>
    Public Sub ZoomZonaSeleccionada()

        If _Zoom < _MininmoZoomSelecZona Then
            _ValorIncrementoZoom = 0
            Zoom = _MininmoZoomSelecZona
        End If
        MasMenosZoom(1)

        Dim BoundSelected As New Rect


        BoundSelected = inkCanvas.GetSelectedStrokes.Item(0).GetBounds()
        ' Both offsets are divided by 1.3 before BringIntoView adjusts them to show the selected
        ' zone's bounds.
        scrollPicture.ScrollToHorizontalOffset(scrollPicture.HorizontalOffset / 1.3)
        scrollPicture.ScrollToVerticalOffset(scrollPicture.VerticalOffset / 1.3)
        inkCanvas.BringIntoView(BoundSelected)
        scrollPicture.UpdateLayout()

    End Sub

    Public Sub ZoomZonaIndex(ByVal Index As Integer)
        SeleccionarZonaIndex(Index)
        ZoomZonaSeleccionada()
    End Sub

    Public Sub ScrollMitadImagen()
        Try
            scrollPicture.ScrollToEnd()
        Catch ex As Exception

        End Try
    End Sub
    Public Sub ScrollInicioImagen()
        Try
            scrollPicture.ScrollToHome()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub ScrollFinalImagen()
        Try
            scrollPicture.ScrollToEnd()
        Catch ex As Exception

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' These three wrappers only refresh the lists, which the ListaZonas and ListaZonasBitmap
    ''' properties then return.
    ''' </summary>
    Public Sub ObtenerListaZonas()
        ObtenerCrop(EnumGetZonasMode.ListaRectangulos)
    End Sub
    Public Sub ObtenerListaZonasBMP()
        ObtenerCrop(EnumGetZonasMode.ListaBitmap)
    End Sub
    Public Sub ObtenerListaZonasyListaBMP()
        ObtenerCrop(EnumGetZonasMode.Ambas)
    End Sub

    ''' <summary>
    ''' Rebuilds both lists in stroke order; only the requested list is filled and the other is left
    ''' empty.
    ''' </summary>
    Private Sub ObtenerCrop(ByVal RectangulosoBitmap As EnumGetZonasMode)

        _ListaZonas = New List(Of System.Drawing.Rectangle)
        _ListaZonasBitmap = New List(Of Bitmap)

        Dim bmp As Bitmap
        For Each Zona As Stroke In inkCanvas.Strokes
            Dim rectSelecc As Rectangle = GetRectRelativoImagen((Zona))
            If RectangulosoBitmap = EnumGetZonasMode.ListaRectangulos Then
                _ListaZonas.Add(rectSelecc)
            ElseIf RectangulosoBitmap = EnumGetZonasMode.ListaBitmap Then
                bmp = GetBitmapRectangulo(rectSelecc)
                _ListaZonasBitmap.Add(bmp)
            Else
                _ListaZonas.Add(rectSelecc)
                bmp = GetBitmapRectangulo(rectSelecc)
                _ListaZonasBitmap.Add(bmp)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Maps a stroke's bounds from canvas units to bitmap pixels: bitmap width 2480, canvas width
    ''' 1240 and stroke X 100 give X 200; results are rounded to the nearest integer, halves to
    ''' even.
    ''' </summary>
    Private Function GetRectRelativoImagen(ByVal Stroke As Stroke) As Rectangle

        Dim rectSelecc As Rect = Stroke.GetBounds

        Return New Rectangle With {.X = _CurrentBitmap.Width * rectSelecc.X / inkCanvas.ActualWidth,
                                   .Y = _CurrentBitmap.Height * rectSelecc.Y / inkCanvas.ActualHeight,
                                   .Height = _CurrentBitmap.Height * rectSelecc.Height / inkCanvas.ActualHeight,
                                   .Width = _CurrentBitmap.Width * rectSelecc.Width / inkCanvas.ActualWidth}

    End Function

    ''' <summary>
    ''' Inverse mapping, from bitmap pixels to the current canvas units.
    ''' </summary>
    Private Function GetRectStrokeRelativoRectImagen(ByVal RectImagen As Rectangle) As Rect
        Return New Rect With {.X = RectImagen.X * inkCanvas.ActualWidth / _CurrentBitmap.Width,
                                    .Y = RectImagen.Y * inkCanvas.ActualHeight / _CurrentBitmap.Height,
                                    .Height = RectImagen.Height * inkCanvas.ActualHeight / _CurrentBitmap.Height,
                                    .Width = RectImagen.Width * inkCanvas.ActualWidth / _CurrentBitmap.Width}
    End Function

    ''' <summary>
    ''' Crops a pixel rectangle from the current page; on any failure the catch is empty and the
    ''' function returns Nothing.
    ''' </summary>
    Private Function GetBitmapRectangulo(ByVal rectangleImage1 As Rectangle) As Bitmap

        Try
            Try
                If Not _DocumentoGrande Then
                    ' The active frame is reselected each time so the crop comes from the page on
                    ' display; if that fails, the control reloads the page in temporary-file mode.
                    _CurrentBitmap.SelectActiveFrame(FrameDimension.Page, _PaginaActual - 1)
                End If
            Catch ex As Exception
                _DocumentoGrande = True
                If Not _CurrentBitmap Is Nothing Then
                    _CurrentBitmap.Dispose()
                    GC.Collect()
                End If

                CargarPagina(PaginaActual)
            End Try
            ' A zero or negative X or Y is moved to 1, so a zone at the very edge is cropped
            ' starting one pixel in.
            If rectangleImage1.X <= 0 Then
                rectangleImage1.X = 1
            End If
            If rectangleImage1.Y <= 0 Then
                rectangleImage1.Y = 1
            End If
            ' Clone throws when the rectangle reaches outside the bitmap, which lands in the empty
            ' catch and yields Nothing.
            Return _CurrentBitmap.Clone(New System.Drawing.Rectangle(rectangleImage1.X, rectangleImage1.Y, rectangleImage1.Width, rectangleImage1.Height), _CurrentBitmap.PixelFormat)

        Catch ex As Exception

        End Try
    End Function

    Private Function GetZonaStroke(ByVal pStroke As Stroke) As System.Drawing.Rectangle
        Return GetRectRelativoImagen(pStroke)
    End Function

    Private Function GetBitmapStroke(ByVal pStroke As Stroke) As System.Drawing.Bitmap

        Dim rectangleImage As Rectangle = GetRectRelativoImagen(pStroke)
        Return GetBitmapRectangulo(rectangleImage)

    End Function


    Public Function GetBitmapZonaIndex(ByVal Index As Integer) As Bitmap
        Return GetBitmapStroke(inkCanvas.Strokes(Index))
    End Function

    ''' <summary>
    ''' With any zone selected, Index counts within the selection; with none selected it counts
    ''' within all zones.
    ''' </summary>
    Public Function GetBitmapZonaSelectedIndex(ByVal Index As Integer) As Bitmap

        If inkCanvas.GetSelectedStrokes.Count > 0 Then
            Return GetBitmapStroke(inkCanvas.GetSelectedStrokes.Item(Index))
        Else
            Return GetBitmapStroke(inkCanvas.Strokes(Index))
        End If
    End Function
    Public Function GetZonaSelectedIndex(ByVal Index As Integer) As System.Drawing.Rectangle

        If inkCanvas.GetSelectedStrokes.Count > 0 Then
            Return GetZonaStroke(inkCanvas.GetSelectedStrokes.Item(Index))
        Else
            Return GetZonaStroke(inkCanvas.Strokes(Index))
        End If
    End Function

    ''' <summary>
    ''' Marking Delete as handled stops the InkCanvas from deleting selected strokes on its own.
    ''' </summary>
    Private Sub inkCanvas_PreviewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles inkCanvas.PreviewKeyDown
        If e.Key = Key.Delete Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Rotates or flips the bitmap in place, writes it back to the current path and redisplays it;
    ''' zones are not transformed, and any failure is ignored.
    ''' </summary>
    Public Sub Rotar(ByVal rotateflip As System.Drawing.RotateFlipType)
        Try
            ImagenMia.ImageSource = Nothing
            inkCanvas.UpdateLayout()
            _CurrentBitmap.RotateFlip(rotateflip)
            _CurrentBitmap.Save(_CurrentImagenPath)

            ImagenMia.ImageSource = Convert(_CurrentBitmap)

            inkCanvas.Height = ImagenMia.ImageSource.Height
            inkCanvas.Width = ImagenMia.ImageSource.Width
            inkCanvas.UpdateLayout()
            inkCanvas.UpdateLayout()
        Catch ex As Exception

        End Try
    End Sub

End Class
