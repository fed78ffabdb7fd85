/*
 * Reads image details out of PDFs through iTextSharp. Both GetDataFromPDF overloads only forward
 * to the extraction methods: one takes a path, the other takes bytes plus a password. The results
 * come back in PdfData. FindImageInPDFDictionary walks a page's XObject resources, descending into
 * forms and groups, until it reaches an image. GetEncoderInfo picks a GDI+ image encoder by MIME
 * type.
 */
using iTextSharp.text.pdf;
using System;
using System.Drawing.Imaging;

namespace ObdeMex
{
    public partial class Helpers
    {
        public PdfData GetDataFromPDF(string filepath)
        {
            return ExtractImagesFromPDF(filepath);
        }
        public PdfData GetDataFromPDF(byte[] fileByte, string Pwd)
        {
            return ExtractImagesFromPDFByte(fileByte, Pwd);
        }
        /// <summary>
        /// Plain result holder whose settable properties carry no validation.
        /// </summary>
        public class PdfData
        {
            public float DPI { get; set; }
            public string Compression { get; set; }
            public string MsgError { get; set; }
        }
        /// <summary>
        /// Returns the first indirect image XObject found on the page. The search follows forms and
        /// groups; one that holds no image lets the search go on with the later entries.
        /// </summary>
        private PdfObject FindImageInPDFDictionary(PdfDictionary pg)
        {
            // Resources and XObject entries can be indirect references, so GetPdfObject resolves
            // each one before the cast to a dictionary.
            PdfDictionary res = (PdfDictionary)PdfReader.GetPdfObject(pg.Get(PdfName.Resources));
            PdfDictionary xobj = (PdfDictionary)PdfReader.GetPdfObject(res.Get(PdfName.Xobject));
            PdfObject hallado;
            if (xobj != null)
            {
                foreach (PdfName name in xobj.Keys)
                {
                    PdfObject obj = xobj.Get(name);
                    // Only indirect entries are examined; a direct XObject entry is passed over.
                    if (obj.IsIndirect())
                    {
                        PdfDictionary tg = (PdfDictionary)PdfReader.GetPdfObject(obj);

                        // The Subtype decides the branch: an image returns at once, while a form
                        // or group is searched recursively and only ends the loop if it yields an
                        // image.
                        PdfName type = (PdfName)PdfReader.GetPdfObject(tg.Get(PdfName.Subtype));
                        if (PdfName.Image.Equals(type))
                        {
                            return obj;
                        }
                        else if (PdfName.Form.Equals(type) && (hallado = FindImageInPDFDictionary(tg)) != null)
                            return hallado;
                        else if (PdfName.Group.Equals(type) && (hallado = FindImageInPDFDictionary(tg)) != null)
                            return hallado;
                    }
                }
            }
            // Reached when the page has no XObject dictionary or no entry, at any depth, is an
            // image.
            return null;
        }
        private ImageCodecInfo GetEncoderInfo(string mimeType)
        {
            int i;
            ImageCodecInfo[] encoders;
            encoders = ImageCodecInfo.GetImageEncoders();
            // Linear scan returning the first encoder whose MimeType equals the argument exactly,
            // so "image/tiff" and "IMAGE/TIFF" differ. Returns null when nothing matches.
            for (i = 0; i < encoders.Length; ++i)
            {
                if (encoders[i].MimeType == mimeType)
                    return encoders[i];
            }
            return null;
        }
    }
}
