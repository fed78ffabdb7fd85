/*
 * Checks the ObdeMex PDF helpers on PDFs built in memory with iTextSharp. ConvertPdfToTif renders
 * each page to a Bitmap at the requested resolution, and MakeGrayscale3 turns one into an 8-bit
 * indexed image. Helpers.GetDataFromPDF reports the dpi and compression filter of the first image
 * it finds. If there is no image or no file, it sets MsgError instead.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using iTextSharp.text.pdf;
using ObdeMex;
using Xunit;

public class ObdeMexTests
{
    // One page 144 pt (2 in) wide holding a 300 px wide JPEG across it: 150 dpi. With marcoAntes, a form XObject with a
    // line only is placed on the page before the image.
    private static byte[] PdfConImagen(bool marcoAntes = false)
    {
        var jpeg = new MemoryStream();
        using (var bmp = new Bitmap(300, 150))
        {
            using (var g = Graphics.FromImage(bmp)) g.Clear(Color.White);
            bmp.Save(jpeg, ImageFormat.Jpeg);
        }
        var ms = new MemoryStream();
        // Zero margins let the image fill the page. A 300 px image spread over 144 pt (2 in) works
        // out to 150 dpi.
        var doc = new iTextSharp.text.Document(new iTextSharp.text.Rectangle(144, 72), 0, 0, 0, 0);
        var writer = PdfWriter.GetInstance(doc, ms);
        doc.Open();
        if (marcoAntes)
        {
            // The template holds only a diagonal line. It is placed before the image, so the
            // helper meets a form with no image first.
            var marco = writer.DirectContent.CreateTemplate(144, 72);
            marco.MoveTo(0, 0);
            marco.LineTo(144, 72);
            marco.Stroke();
            writer.DirectContent.AddTemplate(marco, 0, 0);
        }
        var imagen = iTextSharp.text.Image.GetInstance(jpeg.ToArray());
        imagen.ScaleAbsolute(144, 72);
        doc.Add(imagen);
        doc.Close();
        return ms.ToArray();
    }

    [Fact]
    public void Convert_OneBitmapPerPageAtTheResolution()
    {
        // Rendering at 144 dpi across a 2 in page gives 288 px.
        var paginas = new ConvertPdfToTif().Convert(PdfConImagen(), 144, 144);

        Assert.Single(paginas);
        Assert.Equal(288, paginas[0].Width);
        Assert.Equal(144, (int)paginas[0].HorizontalResolution);
        Assert.Equal(PixelFormat.Format8bppIndexed, ConvertPdfToTif.MakeGrayscale3(paginas[0]).PixelFormat);
    }

    [Fact]
    public void GetDataFromPDF_DpiAndCompressionOfTheFirstImage()
    {
        var datos = new Helpers().GetDataFromPDF(PdfConImagen(), "");

        Assert.Null(datos.MsgError);
        Assert.Equal(150, datos.DPI);
        // "/DCTDecode" is the PDF filter name for JPEG data.
        Assert.Equal("/DCTDecode", datos.Compression);
    }

    [Fact]
    public void GetDataFromPDF_ImageAfterAFormWithoutImage()
    {
        var datos = new Helpers().GetDataFromPDF(PdfConImagen(true), "");

        Assert.Null(datos.MsgError);
        Assert.Equal(150, datos.DPI);
    }

    [Fact]
    public void GetDataFromPDF_ErrorWhenThereIsNoImageOrFile()
    {
        var ms = new MemoryStream();
        var doc = new iTextSharp.text.Document();
        // GetInstance binds a writer to the document, so Close writes the PDF into the stream.
        // Without it the stream stays empty.
        PdfWriter.GetInstance(doc, ms);
        doc.Open();
        doc.Add(new iTextSharp.text.Paragraph("Sin imagen"));
        doc.Close();

        Assert.NotNull(new Helpers().GetDataFromPDF(ms.ToArray(), "").MsgError);
        // The second call uses the path overload, on a file that does not exist.
        Assert.NotNull(new Helpers().GetDataFromPDF(Path.Combine(Path.GetTempPath(), "no_existe.pdf")).MsgError);
    }
}
