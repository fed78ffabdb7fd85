// Stand-in for PdfExtract (not to be had): the text layer of a PDF, read with PdfPig.
using System.IO;
using System.Linq;
using System.Text;
using UglyToad.PdfPig;

namespace PdfExtract
{
    public class Extractor
    {
        /// <summary>Text of every page, one page a line group, in page order.</summary>
        public string ExtractToString(Stream pdf, Encoding encoding)
        {
            using (var document = PdfDocument.Open(pdf))
                return string.Join("\r\n", document.GetPages().Select(page => page.Text));
        }
    }
}
