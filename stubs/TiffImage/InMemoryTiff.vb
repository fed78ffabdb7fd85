' Stand-in for the TiffImage library: InMemoryTiff holds an image and writes it, followed by other
' pages, as one multipage TIFF. libgdiplus cannot add pages to a TIFF, so the pages are written with
' BitMiracle.LibTiff.NET (RGB, 8 bits a sample, LZW). Only the members 044 calls are here.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports BitMiracle.LibTiff.Classic

Namespace TiffImage

    Public Class InMemoryTiff
        Implements IDisposable

        Public ReadOnly Property Image As Image

        Public Sub New(imagen As Image)
            Image = imagen
        End Sub

        ''' <summary>
        ''' Writes this image as the first page of a TIFF at path, then each of the other images.
        ''' </summary>
        Public Sub MergeToFile(path As String, otras As Image())
            Using tif As Tiff = Tiff.Open(path, "w")
                Dim paginas As New List(Of Image) From {Image}
                paginas.AddRange(otras)
                For i As Integer = 0 To paginas.Count - 1
                    EscribirPagina(tif, paginas(i), i, paginas.Count)
                Next
            End Using
        End Sub

        Private Shared Sub EscribirPagina(tif As Tiff, imagen As Image, pagina As Integer, total As Integer)
            Using bmp As New Bitmap(imagen.Width, imagen.Height, PixelFormat.Format24bppRgb)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    g.DrawImage(imagen, 0, 0, imagen.Width, imagen.Height)
                End Using
                tif.SetField(TiffTag.IMAGEWIDTH, bmp.Width)
                tif.SetField(TiffTag.IMAGELENGTH, bmp.Height)
                tif.SetField(TiffTag.SAMPLESPERPIXEL, 3)
                tif.SetField(TiffTag.BITSPERSAMPLE, 8)
                tif.SetField(TiffTag.PHOTOMETRIC, Photometric.RGB)
                tif.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG)
                tif.SetField(TiffTag.COMPRESSION, Compression.LZW)
                tif.SetField(TiffTag.ROWSPERSTRIP, bmp.Height)
                tif.SetField(TiffTag.XRESOLUTION, CSng(If(imagen.HorizontalResolution > 0, imagen.HorizontalResolution, 200)))
                tif.SetField(TiffTag.YRESOLUTION, CSng(If(imagen.VerticalResolution > 0, imagen.VerticalResolution, 200)))
                tif.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH)
                tif.SetField(TiffTag.SUBFILETYPE, FileType.PAGE)
                tif.SetField(TiffTag.PAGENUMBER, pagina, total)
                Dim datos As BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
                Dim fila(bmp.Width * 3 - 1) As Byte
                For y As Integer = 0 To bmp.Height - 1
                    Runtime.InteropServices.Marshal.Copy(datos.Scan0 + y * datos.Stride, fila, 0, fila.Length)
                    ' GDI+ keeps BGR; TIFF wants RGB.
                    For x As Integer = 0 To fila.Length - 3 Step 3
                        Dim b As Byte = fila(x) : fila(x) = fila(x + 2) : fila(x + 2) = b
                    Next
                    tif.WriteScanline(fila, y)
                Next
                bmp.UnlockBits(datos)
                tif.WriteDirectory()
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Image.Dispose()
        End Sub
    End Class
End Namespace
