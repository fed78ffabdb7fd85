/*
 * Contract for rendering a PDF, given as a path or as bytes with a password, into one Bitmap per
 * page.
 */
using System.Collections.Generic;
using System.Drawing;

namespace ObdeMex
{
    public interface IConvertPdfToTif
    {
        List<Bitmap> Convert(string pdfPath);
        List<Bitmap> Convert(string pdfPath, float horizontalResolution, float verticalResolution);
        List<Bitmap> Convert(byte[] pdfByte, float horizontalResolution, float verticalResolution, string password);
    }
}
