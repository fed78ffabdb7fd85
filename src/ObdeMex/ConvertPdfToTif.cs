using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using PdfiumViewer;
using System;

namespace ObdeMex
{
    /// <summary>
    /// Every returned Bitmap is owned by the caller, who must dispose each one.
    /// </summary>
    public class ConvertPdfToTif : IConvertPdfToTif
    {
        /// <summary>
        /// Convert a PDF of any number of pages into a list of TIFF contained in memory
        /// </summary>
        /// <param name="pdfPath">Path to the PDF file</param>
        /// <returns>A list of Bitmap which is the TIFF equivalent of each page of the original PDF</returns>
        public List<Bitmap> Convert(string pdfPath)
        {
            // The default of 72 DPI means one pixel per PDF point, so a 612 by 792 point page
            // renders at 612 by 792 pixels.
            return Convert(pdfPath, 72, 72);
        }

        /// <summary>
        /// Convert a PDF of any number of pages into a list of TIFF contained in memory
        /// </summary>
        /// <param name="pdfPath">Path to the PDF file</param>
        /// <returns>A list of Bitmap which is the TIFF equivalent of each page of the original PDF</returns>
        public List<Bitmap> Convert(string pdfPath, float horizontalResolution, float verticalResolution)
        {
            List<Bitmap> lstPdfTif = new List<Bitmap>();

            var doc = OpenPdf(pdfPath);

            for (int i = 0; i < doc.PageCount; i++)
            {
                // CorrectFromDpi scales the page by the requested DPI, so rendering at 200 DPI
                // gives about 2.78 times the pixel size of 72 DPI.
                lstPdfTif.Add((Bitmap)doc.Render(i, horizontalResolution, verticalResolution, PdfRenderFlags.CorrectFromDpi));
            }

            // If Render throws, this line is never reached, so the document stays open and any
            // pages already rendered are not disposed.
            doc.Dispose();

            return lstPdfTif;
        }

        /// <summary>
        /// Convert a PDF of any number of pages into a list of TIFF contained in memory
        /// </summary>
        /// <param name="pdfPath">Path to the PDF file</param>
        /// <returns>A list of Bitmap which is the TIFF equivalent of each page of the original PDF</returns>
        public List<Bitmap> Convert(string pdfPath, float horizontalResolution, float verticalResolution, string password)
        {
            List<Bitmap> lstPdfTif = new List<Bitmap>();

            var doc = OpenPdf(pdfPath, password);

            for (int i = 0; i < doc.PageCount; i++)
            {
                lstPdfTif.Add((Bitmap)doc.Render(i, horizontalResolution, verticalResolution, PdfRenderFlags.CorrectFromDpi));
            }

            doc.Dispose();

            return lstPdfTif;
        }

        /// <summary>
        /// Convert a PDF of any number of pages into a list of TIFF contained in memory
        /// </summary>
        /// <param name="pdfByte">Content of the PDF file</param>
        /// <returns>A list of Bitmap which is the TIFF equivalent of each page of the original PDF</returns>
        public List<Bitmap> Convert(byte[] pdfByte, float horizontalResolution, float verticalResolution)
        {
            List<Bitmap> lstPdfTif = new List<Bitmap>();

            // The stream is not disposed here. It wraps the caller's array and is read by the
            // loaded document until that document is disposed.
            MemoryStream pdfStream = new MemoryStream(pdfByte);

            var doc = OpenPdf(pdfStream);

            for (int i = 0; i < doc.PageCount; i++)
            {
                lstPdfTif.Add((Bitmap)doc.Render(i, horizontalResolution, verticalResolution, PdfRenderFlags.CorrectFromDpi));
            }

            doc.Dispose();

            return lstPdfTif;
        }

        private PdfDocument OpenPdf(string pdfPath)
        {
            try
            {
                return PdfDocument.Load(pdfPath);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        private PdfDocument OpenPdf(string pdfPath, string Password)
        {
            try
            {
                return PdfDocument.Load(pdfPath, Password);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        private PdfDocument OpenPdf(MemoryStream pdf)
        {
            try
            {
                // The position is reset so that loading starts at the first byte even if the
                // stream was read before.
                pdf.Position = 0;
                return PdfDocument.Load(pdf);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        private PdfDocument OpenPdf(MemoryStream pdf, string password)
        {
            try
            {
                pdf.Position = 0;
                return PdfDocument.Load(pdf, password);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Returns a new 8-bit indexed image at the source resolution. The source bitmap is left
        /// unchanged, and the caller owns and must dispose the result.
        /// </summary>
        public static Bitmap MakeGrayscale3(Bitmap bmp)
        {
            Bitmap grayBmp = new Bitmap(bmp.Width, bmp.Height, PixelFormat.Format8bppIndexed);
            grayBmp.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);

            ColorPalette palette = grayBmp.Palette;
            // Entry i is set to the gray level i, so a stored byte value maps directly to its
            // brightness.
            for (int i = 0; i < palette.Entries.Length; i++)
                palette.Entries[i] = System.Drawing.Color.FromArgb(i, i, i);
            grayBmp.Palette = palette;

            BitmapData bmpData = grayBmp.LockBits(
                new Rectangle(0, 0, grayBmp.Width, grayBmp.Height),
                ImageLockMode.WriteOnly, grayBmp.PixelFormat);

            byte[] grayValues = new byte[bmpData.Height * bmpData.Stride];
            // The locked buffer is copied out first so that the stride padding bytes are written
            // back unchanged.
            System.Runtime.InteropServices.Marshal.Copy(bmpData.Scan0, grayValues, 0, grayValues.Length);

            for (int row = 0; row < bmp.Height; row++)
            {
                for (int col = 0; col < bmp.Width; col++)
                {
                    System.Drawing.Color color = bmp.GetPixel(col, row);

                    // This is an unweighted average, for example (255 + 0 + 0) / 3 = 85 for pure
                    // red.
                    byte gray = (byte)((color.R + color.G + color.B) / 3);
                    // Rows are indexed by Stride rather than Width because each row may be padded
                    // to a 4-byte boundary.
                    grayValues[row * bmpData.Stride + col] = gray;

                }
            }

            System.Runtime.InteropServices.Marshal.Copy(grayValues, 0, bmpData.Scan0, grayValues.Length);
            grayBmp.UnlockBits(bmpData);

            return grayBmp;
        }

        public List<Bitmap> Convert(byte[] pdfByte, float horizontalResolution, float verticalResolution, string password)
        {
            List<Bitmap> lstPdfTif = new List<Bitmap>();

            MemoryStream pdfStream = new MemoryStream(pdfByte);

            var doc = OpenPdf(pdfStream, password);
            for (int i = 0; i < doc.PageCount; i++)
            {
                lstPdfTif.Add((Bitmap)doc.Render(i, horizontalResolution, verticalResolution, PdfRenderFlags.CorrectFromDpi));
            }

            doc.Dispose();

            return lstPdfTif;
        }
    }
}
