// Stand-in for PdfiumViewer's PdfDocument (not served; Windows-only): loads a PDF from a path or stream and renders
// its pages to bitmaps through Docnet.Core (PDFium).
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using Docnet.Core;
using Docnet.Core.Converters;
using Docnet.Core.Models;

namespace PdfiumViewer
{
    public enum PdfRenderFlags
    {
        None = 0,
        CorrectFromDpi = 0x1000
    }

    public class PdfDocument : IDisposable
    {
        private readonly byte[] _bytes;
        private readonly string _password;

        private PdfDocument(byte[] bytes, string password)
        {
            _bytes = bytes;
            _password = password;
            using (var reader = DocLib.Instance.GetDocReader(_bytes, _password, new PageDimensions(1)))
                PageCount = reader.GetPageCount();
        }

        public static PdfDocument Load(string path) => Load(path, null);
        public static PdfDocument Load(string path, string password) => new PdfDocument(File.ReadAllBytes(path), password);
        public static PdfDocument Load(Stream stream) => Load(stream, null);

        public static PdfDocument Load(Stream stream, string password)
        {
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            return new PdfDocument(ms.ToArray(), password);
        }

        public int PageCount { get; }

        /// <summary>Renders a page at the given resolution (points scaled by dpi/72) on a white background.</summary>
        public Image Render(int page, float dpiX, float dpiY, PdfRenderFlags flags)
        {
            // flags is ignored and dpiX alone sets the scale, dpiY only the bitmap's resolution;
            // PdfiumViewer scales each axis by its own dpi and applies the flags.
            using (var reader = DocLib.Instance.GetDocReader(_bytes, _password, new PageDimensions(dpiX / 72.0)))
            using (var pageReader = reader.GetPageReader(page))
            {
                int width = pageReader.GetPageWidth(), height = pageReader.GetPageHeight();
                byte[] bgra = pageReader.GetImage(new NaiveTransparencyRemover(255, 255, 255), RenderFlags.RenderAnnotations);
                var bmp = new Bitmap(width, height, PixelFormat.Format32bppArgb);
                var data = bmp.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, bmp.PixelFormat);
                for (int row = 0; row < height; row++)
                    Marshal.Copy(bgra, row * width * 4, data.Scan0 + row * data.Stride, width * 4);
                bmp.UnlockBits(data);
                bmp.SetResolution(dpiX, dpiY);
                return bmp;
            }
        }

        /// <summary>
        /// Does nothing, as only a byte array is held; PdfiumViewer's Dispose frees the native
        /// document.
        /// </summary>
        public void Dispose()
        {
        }
    }
}
