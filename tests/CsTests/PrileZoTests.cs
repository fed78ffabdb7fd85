/*
 * Builds small in-memory PDFs with iTextSharp and checks SecureDoc against them. SecurePDF must
 * keep the page count and return bytes that IsSetSecureToken accepts, both as an array and from a
 * file path. An untouched PDF, or one carrying a SecureToken entry that SecurePDF never wrote,
 * must be rejected.
 */
using System.IO;
using iTextSharp.text.pdf;
using PrileZo;
using Xunit;

public class PrileZoTests
{
    private static byte[] Pdf(int paginas)
    {
        var ms = new MemoryStream();
        var doc = new iTextSharp.text.Document();
        PdfWriter.GetInstance(doc, ms);
        doc.Open();
        // Each pass opens a new page before adding its paragraph, so paginas = 2 yields two pages
        // with one line each.
        for (int i = 1; i <= paginas; i++)
        {
            doc.NewPage();
            doc.Add(new iTextSharp.text.Paragraph("Pagina " + i));
        }
        doc.Close();
        return ms.ToArray();
    }

    [Fact]
    public void SecurePDF_KeepsThePagesAndItsTokenChecks()
    {
        var secure = new SecureDoc();
        byte[] asegurado = secure.SecurePDF(Pdf(2));

        Assert.Equal(2, new PdfReader(asegurado).NumberOfPages);
        Assert.True(secure.IsSetSecureToken(asegurado));
        string ruta = Path.GetTempFileName();
        File.WriteAllBytes(ruta, asegurado);
        Assert.True(secure.IsSetSecureToken(ruta));
    }

    [Fact]
    public void IsSetSecureToken_FalseWithoutTokenOrWithAForgedOne()
    {
        var secure = new SecureDoc();
        Assert.False(secure.IsSetSecureToken(Pdf(1)));

        var reader = new PdfReader(Pdf(1));
        var ms = new MemoryStream();
        var stamper = new PdfStamper(reader, ms);
        // Writes a SecureToken info entry that SecurePDF did not produce, so the check must test
        // the entry's content and not only that it is present.
        stamper.MoreInfo = new System.util.NullValueDictionary<string, string> { ["SecureToken"] = System.Convert.ToBase64String(new byte[32]) };
        stamper.Close();
        Assert.False(secure.IsSetSecureToken(ms.ToArray()));
    }
}
