/*
 * Reads the first image on a PDF's first page and reports its resolution and compression. Two
 * entry points open a PdfReader, one from a path and one from bytes with an optional password.
 * Both pass the reader to a shared overload, which closes it, and turn any exception into a
 * PdfData that carries only MsgError.
 */
using System;
using iTextSharp.text.pdf;

namespace ObdeMex
{
    public partial class Helpers
    {
        /// <summary>
        /// Image data of a PDF from its first page's first image: DPI = image width in pixels / (page width / 72),
        /// Compression = the image's /Filter. MsgError tells why no data was found.
        /// </summary>
        private PdfData ExtractImagesFromPDF(string filepath)
        {
            try
            {
                return ExtractImagesFromPDF(new PdfReader(filepath));
            }
            catch (Exception ex)
            {
                return new PdfData { MsgError = ex.Message };
            }
        }

        private PdfData ExtractImagesFromPDFByte(byte[] fileByte, string Pwd)
        {
            try
            {
                // A null or empty password is passed as null, meaning no password, and any other
                // password is ASCII-encoded.
                return ExtractImagesFromPDF(new PdfReader(fileByte, string.IsNullOrEmpty(Pwd) ? null : System.Text.Encoding.ASCII.GetBytes(Pwd)));
            }
            catch (Exception ex)
            {
                return new PdfData { MsgError = ex.Message };
            }
        }

        private PdfData ExtractImagesFromPDF(PdfReader reader)
        {
            try
            {
                PdfObject obj = FindImageInPDFDictionary(reader.GetPageN(1));
                if (obj == null)
                    return new PdfData { MsgError = "No se ha encontrado ninguna imagen en el PDF" };
                var image = (PdfDictionary)PdfReader.GetPdfObject(obj);
                float width = ((PdfNumber)PdfReader.GetPdfObject(image.Get(PdfName.Width))).FloatValue;
                PdfObject filter = PdfReader.GetPdfObject(image.Get(PdfName.Filter));
                // When /Filter is an array of filters, only its first entry is reported.
                if (filter is PdfArray array && array.Size > 0)
                    filter = PdfReader.GetPdfObject(array[0]);
                return new PdfData
                {
                    DPI = (float)Math.Round(width / (reader.GetPageSize(1).Width / 72f)),
                    Compression = filter?.ToString() ?? string.Empty
                };
            }
            finally
            {
                // The finally block closes the reader even when no image is found or a cast fails.
                // Exceptions still propagate to the caller's catch.
                reader.Close();
            }
        }
    }
}
