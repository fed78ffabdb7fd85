''' <summary>
''' Reads the resolution and compression of the PDF's scanned image into DatosImagen and rejects images that a
''' certified digitization does not accept: under 200 DPI, or compressed with loss (JPEG).
''' </summary>
Public Class ValidarImagenesPDF
    Private ReadOnly _Doc As DocumentoPDF

    Public Sub New(Doc As DocumentoPDF)
        _Doc = Doc
    End Sub

    Public Sub ValidarCalidadImagen()
        _Doc.DatosImagen = PDFToTif.UsePdfToTif.GetImageData(_Doc.PDFByte, _Doc.PassWord)
        If Not String.IsNullOrEmpty(_Doc.DatosImagen.MsgError) Then
            Throw New ExcepcionArchivo(_Doc.DatosImagen.MsgError, _Doc.RutaFile)
        End If
        If _Doc.DatosImagen.DPI < 200 Then
            Throw New ExcepcionArchivo("La resolución de las imágenes es inferior a 200 DPI.", _Doc.RutaFile)
        End If
        If _Doc.DatosImagen.Compression.Contains("DCT") Then
            Throw New ExcepcionArchivo("Se ha aplicado compresión JPEG, con perdidas.", _Doc.RutaFile)
        End If
    End Sub
End Class
