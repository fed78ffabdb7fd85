// Part of the OCR stand-ins (stubs/ComputerVisionOcr, stubs/FormRecognizer, stubs/DocDigitizer): reads the words of
// an image (through Tesseract, Debian's Spanish tessdata) or of a PDF (its text through PdfPig, or its page images
// through Tesseract), with their boxes, lines and blocks.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Tesseract;
using UglyToad.PdfPig;

namespace ComputerVisionOcr
{
    public class PalabraLeida
    {
        public string Texto;
        public RectangleF Caja;
        public int Bloque;
        public int Linea;
        public float Confianza;
    }

    public class PaginaLeida
    {
        public int Numero;
        public double Ancho;
        public double Alto;
        /// <summary>"pixel" for images, "inch" for PDF pages.</summary>
        public string Unidad;
        public List<PalabraLeida> Palabras = new List<PalabraLeida>();

        /// <summary>The words grouped in lines, in reading order.</summary>
        public IEnumerable<List<PalabraLeida>> Lineas => Palabras.GroupBy(p => p.Linea).Select(g => g.ToList());

        public string Texto => string.Join("\n", Lineas.Select(l => string.Join(" ", l.Select(p => p.Texto))));
    }

    public static class LectorOcr
    {
        public static string TessData = "/usr/share/tesseract-ocr/5/tessdata";

        public static bool EsPdf(byte[] datos) => datos.Length > 4 && datos[0] == '%' && datos[1] == 'P' && datos[2] == 'D' && datos[3] == 'F';

        public static List<PaginaLeida> Leer(byte[] datos)
        {
            if (!EsPdf(datos))
            {
                var pagina = LeerImagen(datos, 1.0, 1.0);
                pagina.Numero = 1;
                return new List<PaginaLeida> { pagina };
            }
            var paginas = new List<PaginaLeida>();
            using (PdfDocument pdf = PdfDocument.Open(datos))
            {
                foreach (var page in pdf.GetPages())
                {
                    var leida = new PaginaLeida { Numero = page.Number, Ancho = page.Width / 72, Alto = page.Height / 72, Unidad = "inch" };
                    var palabras = page.GetWords().ToList();
                    if (palabras.Count > 0)
                    {
                        // PDF points from the bottom left become inches from the top left; a line is a run of words
                        // on the same baseline.
                        double baseAnterior = double.NaN;
                        int linea = -1;
                        foreach (var w in palabras)
                        {
                            if (Math.Abs(w.BoundingBox.Bottom - baseAnterior) > 2) linea++;
                            baseAnterior = w.BoundingBox.Bottom;
                            leida.Palabras.Add(new PalabraLeida
                            {
                                Texto = w.Text, Linea = linea, Confianza = 1,
                                Caja = new RectangleF((float)(w.BoundingBox.Left / 72), (float)((page.Height - w.BoundingBox.Top) / 72), (float)(w.BoundingBox.Width / 72), (float)(w.BoundingBox.Height / 72))
                            });
                        }
                    }
                    else
                    {
                        // A scanned page: its first image is read and its boxes scaled to the page.
                        var imagen = page.GetImages().FirstOrDefault();
                        if (imagen != null)
                        {
                            byte[] bytes = imagen.TryGetPng(out byte[] png) ? png : imagen.RawBytes.ToArray();
                            var deImagen = LeerImagen(bytes, leida.Ancho / imagen.WidthInSamples, leida.Alto / imagen.HeightInSamples);
                            leida.Palabras = deImagen.Palabras;
                        }
                    }
                    paginas.Add(leida);
                }
            }
            return paginas;
        }

        private static PaginaLeida LeerImagen(byte[] datos, double escalaX, double escalaY)
        {
            using (var engine = new TesseractEngine(TessData, "spa", EngineMode.Default))
            using (Pix pix = Pix.LoadFromMemory(datos))
            using (Page page = engine.Process(pix))
            using (ResultIterator iter = page.GetIterator())
            {
                var leida = new PaginaLeida { Ancho = pix.Width, Alto = pix.Height, Unidad = "pixel" };
                int bloque = -1, linea = -1;
                iter.Begin();
                do
                {
                    if (iter.IsAtBeginningOf(PageIteratorLevel.Block)) bloque++;
                    if (iter.IsAtBeginningOf(PageIteratorLevel.TextLine)) linea++;
                    string texto = iter.GetText(PageIteratorLevel.Word)?.Trim();
                    if (!string.IsNullOrEmpty(texto) && iter.TryGetBoundingBox(PageIteratorLevel.Word, out Rect r))
                        leida.Palabras.Add(new PalabraLeida
                        {
                            Texto = texto, Bloque = bloque, Linea = linea, Confianza = iter.GetConfidence(PageIteratorLevel.Word) / 100,
                            Caja = new RectangleF((float)(r.X1 * escalaX), (float)(r.Y1 * escalaY), (float)(r.Width * escalaX), (float)(r.Height * escalaY))
                        });
                } while (iter.Next(PageIteratorLevel.Word));
                return leida;
            }
        }
    }
}
