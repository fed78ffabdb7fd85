' Shows a multi-page TIFF copy of a quality manual embedded in the assembly, lets the user page
' through it, open an embedded PDF copy in an outside viewer, and either sign by filling in client
' details or skip signing. The constructor builds one decoder, and the previous and next buttons
' move a shared 1-based page counter that showTifPage clamps and renders. The outcome is left in
' public properties when the window closes: FirmarManual with a filled DatosCliente, or
' SkipFirmaManual.
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Media.Imaging

Public Class ManualDeCalidadWindow
    ''' <summary>
    ''' Kept for the window's lifetime because showTifPage pulls frames from it on each page change.
    ''' </summary>
    Private _imageDecoder As TiffBitmapDecoder
    ''' <summary>
    ''' _numPaginaActual is 1-based and is shared by the button handlers and showTifPage;
    ''' _manualTotalPages is the decoder's frame count.
    ''' </summary>
    Private _numPaginaActual, _manualTotalPages As Integer
    Public Property FirmarManual As Boolean = False
    Public Property DatosCliente As New Datoscliente
    Public Property SkipFirmaManual As Boolean = False

    Sub New()

        ' Esta llamada es exigida por el diseñador.
        InitializeComponent()

        firmaIamge.Source = convertBitmapToBitmapsource(My.Resources.firmaIco)

        ' If the TIFF has no frames, the count becomes 0 and FirstOrDefault leaves the image
        ' empty.
        _imageDecoder = ExtractImageSource(ExtraerManualDeCalidad_tif)
        _manualTotalPages = _imageDecoder.Frames.Count
        _numPaginaActual = 1
        paginaActual.Content = "1"
        paginasTotales.Content = _manualTotalPages
        ManualImage.Source = _imageDecoder.Frames.FirstOrDefault
    End Sub

    Private Function ExtractImageSource(p As IO.Stream) As TiffBitmapDecoder
        Dim imageSource As New TiffBitmapDecoder(p, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.Default)
        Return imageSource
    End Function

    Private Sub showTifPage(pageNum As Integer)
        ' Works from the shared counter, not pageNum. At page 1, BotonAnterior makes it 0, and
        ' this resets it to 1. Past the end, it is pulled back to the last page, so the frame
        ' index stays in range.
        If _numPaginaActual < 1 Then
            _numPaginaActual = 1
        ElseIf _numPaginaActual > _manualTotalPages Then
            _numPaginaActual = _manualTotalPages
        End If

        paginaActual.Content = _numPaginaActual.ToString
        ' Frames are 0-based, so page 3 shows Frames(2).
        ManualImage.Source = _imageDecoder.Frames(_numPaginaActual - 1)
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ' A fresh object on each click drops any earlier entry. If a field is empty, the object
        ' keeps only the fields read before it.
        DatosCliente = New Datoscliente

        ' Fields are checked in a fixed order. The first empty one shows its message and returns,
        ' so only that field is reported, and FirmarManual stays False.
        If String.IsNullOrEmpty(empresaTextbox.Text) Then
            System.Windows.Forms.MessageBox.Show("Debe rellenar el campo Empresa", "DigiFactin - Firma manual de calidad")
            Return
        Else
            DatosCliente.Empresa = empresaTextbox.Text
        End If

        If String.IsNullOrEmpty(cifnifTextbox.Text) Then
            System.Windows.Forms.MessageBox.Show("Debe rellenar el campo CIF/NIF", "DigiFactin - Firma manual de calidad")
            Return
        Else
            DatosCliente.CIFNIF = cifnifTextbox.Text
        End If

        If String.IsNullOrEmpty(responsableTextbox.Text) Then
            System.Windows.Forms.MessageBox.Show("Debe rellenar el campo Responsable", "DigiFactin - Firma manual de calidad")
            Return
        Else
            DatosCliente.Responsable = responsableTextbox.Text
        End If

        If String.IsNullOrEmpty(emailTextbox.Text) Then
            System.Windows.Forms.MessageBox.Show("Debe rellenar el campo Correo Electrónico", "DigiFactin - Firma manual de calidad")
            Return
        Else
            DatosCliente.CorreoElectronico = emailTextbox.Text
        End If

        If String.IsNullOrEmpty(direccionTextbox.Text) Then
            System.Windows.Forms.MessageBox.Show("Debe rellenar el campo Dirección", "DigiFactin - Firma manual de calidad")
            Return
        Else
            DatosCliente.Direccion = direccionTextbox.Text
        End If

        If String.IsNullOrEmpty(codigoPostalTextbox.Text) Then
            System.Windows.Forms.MessageBox.Show("Debe rellenar el campo Código postal", "DigiFactin - Firma manual de calidad")
            Return
        Else
            DatosCliente.CodigoPostal = codigoPostalTextbox.Text
        End If

        If String.IsNullOrEmpty(ciudadTextbox.Text) Then
            System.Windows.Forms.MessageBox.Show("Debe rellenar el campo Ciudad", "DigiFactin - Firma manual de calidad")
            Return
        Else
            DatosCliente.Ciudad = ciudadTextbox.Text
        End If

        If String.IsNullOrEmpty(provinciaTextbox.Text) Then
            System.Windows.Forms.MessageBox.Show("Debe rellenar el campo Provincia", "DigiFactin - Firma manual de calidad")
            Return
        Else
            DatosCliente.Provincia = provinciaTextbox.Text
        End If

        ' Set only once all eight fields have passed, just before closing, so a True value means
        ' DatosCliente is fully filled.
        FirmarManual = True
        Me.Close()
    End Sub

    Private Sub Window_Closed(sender As Object, e As EventArgs)

    End Sub

    Private Function convertBitmapToBitmapsource(bmp As System.Drawing.Bitmap) As System.Windows.Media.Imaging.BitmapSource
        ' Locks the pixels read-only so Scan0 and Stride can be read directly. The buffer length
        ' is Stride times Height, for example 128 × 32 = 4096 bytes for a 32×32 image at 4 bytes
        ' per pixel.
        Dim bmpData = bmp.LockBits(New System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height), System.Drawing.Imaging.ImageLockMode.[ReadOnly], bmp.PixelFormat)
        Dim bmpSrc As BitmapSource = BitmapSource.Create(bmpData.Width, bmpData.Height,
                                                         bmp.HorizontalResolution, bmp.VerticalResolution,
                                                         System.Windows.Media.PixelFormats.Bgra32, Nothing,
                                                         bmpData.Scan0, bmpData.Stride * bmpData.Height, bmpData.Stride)
        ' BitmapSource.Create copies the pixel buffer, so unlocking afterwards leaves the returned
        ' image valid.
        bmp.UnlockBits(bmpData)

        Return bmpSrc
    End Function

    Private Function ExtraerManualDeCalidad_tif() As IO.Stream
        Return Assembly.GetExecutingAssembly().GetManifestResourceStream("PriviTix.mdc_tif.tif")
    End Function

    Private Function ExtraerManualDeCalidad() As IO.Stream
        Return Assembly.GetExecutingAssembly().GetManifestResourceStream("PriviTix.MdC.pdf")
    End Function

    Private Sub BotonAnterior_Click(sender As Object, e As RoutedEventArgs)
        _numPaginaActual -= 1
        showTifPage(_numPaginaActual)
    End Sub

    Private Sub BotonSiguiente_Click(sender As Object, e As RoutedEventArgs)
        _numPaginaActual += 1
        showTifPage(_numPaginaActual)
    End Sub

    Private Function guardarStreamEnDirectorioTemporal(pdfStream As Stream) As String
        ' "hh" is the 12-hour clock, so the name carries no AM/PM. A unique suffix keeps each name
        ' new, since CreateNew throws if the file already exists.
        Dim pdfFilePath As String = IO.Path.Combine(IO.Path.GetTempPath(), Date.Now.ToString("ddMMyy_hhmmss") + "_" + Guid.NewGuid().ToString("N") + ".pdf")
        Using fs As New FileStream(pdfFilePath, FileMode.CreateNew)
            Dim pdf As Byte() = StreamToByteArray(pdfStream)

            ' Write the Document to disk.
            fs.Write(pdf, 0, pdf.Length)
        End Using
        Return pdfFilePath
    End Function
    Private Function StreamToByteArray(stream As System.IO.Stream) As Byte()
        Using memStream As New System.IO.MemoryStream()
            ' Rewinding first means the whole resource is copied even if the stream was read
            ' before; this needs a seekable stream.
            stream.Position = 0
            stream.CopyTo(memStream)
            Return memStream.ToArray
        End Using
    End Function


    Private Sub AbrirPdf_Click(sender As Object, e As RoutedEventArgs)
        ' Turned off so the external viewer opened next can come in front of this window.
        Me.Topmost = False
        Dim pdfStream As Stream = ExtraerManualDeCalidad()
        Dim defaultPDFFilepath As String = guardarStreamEnDirectorioTemporal(pdfStream)
        ' Passes the temp file path to the shell, which opens it with the program associated with
        ' .pdf files.
        System.Diagnostics.Process.Start(defaultPDFFilepath)
    End Sub

    ''' <summary>
    ''' Closes without changing FirmarManual or DatosCliente, so the skip flag alone records the
    ''' choice.
    ''' </summary>
    Private Sub ButtonOmitirFirma(sender As Object, e As RoutedEventArgs)
        SkipFirmaManual = True
        Me.Close()
    End Sub
End Class

''' <summary>
''' Holds the eight client fields. In this code, Button_Click fills them only from non-empty text
''' boxes.
''' </summary>
Public Class Datoscliente
    Public Property Empresa As String
    Public Property CIFNIF As String
    Public Property Responsable As String
    Public Property CorreoElectronico As String
    Public Property Direccion As String
    Public Property CodigoPostal As String
    Public Property Ciudad As String
    Public Property Provincia As String
End Class
