/*
 * Runs the OCR wrapper OCRMultiple against a rendered invoice bitmap. A class fixture builds the
 * engine pool once and disposes it after the last test. Each test draws a fresh image and runs one
 * filter set, all of them, or a custom sequence. It then checks the recognized text, the set
 * reported back, the confidence, the word boxes, or the pixel effect of a single filter.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using AForge.Imaging;
using TorneTra;
using TorneTra.FilterItems;
using TorneTra.ObmezaFilters;
using Xunit;
using Conjunto = TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar;

namespace CsTests
{
    /// <summary>One engine pool for all the tests: it loads Debian's Spanish tessdata ten times.</summary>
    public class TorneTraFixture : IDisposable
    {
        /// <summary>
        /// The engine's language data folder. OCRMultiple loads from it when the fixture is built,
        /// so every test in the class depends on it.
        /// </summary>
        public const string TessData = "/usr/share/tesseract-ocr/5/tessdata";
        public OCRMultiple Ocr { get; } = new OCRMultiple(TessData);
        public void Dispose() { Ocr.Dispose(); }

        /// <summary>A scanned-looking invoice: black text on white, a few lines, optionally tilted.</summary>
        public static Bitmap Factura(float angulo = 0)
        {
            // A 24-bit 900x510 image at 200 dpi. The rotation turns around (450, 210), near the
            // text block, so tilted lines stay on the page.
            var bmp = new Bitmap(900, 510, PixelFormat.Format24bppRgb);
            bmp.SetResolution(200, 200);
            using (var g = Graphics.FromImage(bmp))
            using (var font = new Font("DejaVu Sans", 26))
            {
                g.Clear(Color.White);
                g.TranslateTransform(450, 210);
                g.RotateTransform(angulo);
                g.TranslateTransform(-450, -210);
                string[] lineas = { "FACTURA 2024/0153", "NIF B12345678", "FECHA 15/03/2024", "TOTAL 1.210,00", "Cliente Juan Fernandez" };
                // Five lines, 85 pixels apart from y = 40, so the last line starts at y = 380.
                for (int i = 0; i < lineas.Length; i++) g.DrawString(lineas[i], font, Brushes.Black, 60, 40 + i * 85);
            }
            return bmp;
        }
    }

    public class TorneTraTests : IClassFixture<TorneTraFixture>
    {
        private readonly OCRMultiple ocr;
        /// <summary>
        /// Every test uses the fixture's single OCRMultiple instead of building engines of its own.
        /// </summary>
        public TorneTraTests(TorneTraFixture fixture) { ocr = fixture.Ocr; }

        [Fact]
        public void FiltroSeleccionado_ReadsTheInvoiceText()
        {
            using (var bmp = TorneTraFixture.Factura())
            {
                ResultadoOcr r = ocr.RealizarOcrEstandarFiltroSeleccionado(bmp, Conjunto.SinFiltro);
                Assert.Contains("FACTURA", r.Texto);
                Assert.Contains("B12345678", r.Texto);
                Assert.Contains("Cliente Juan Fernandez", r.Texto);
                // The result reports the set it actually ran with.
                Assert.Equal(Conjunto.SinFiltro, r.ConjuntoDeFiltrosUsado);
                // Score = mean confidence plus the count of space-separated words (line breaks do not split).
                Assert.InRange(r.Confianza, 7, 8);
            }
        }

        [Fact]
        public void DiccionarioEstandar_RunsEverySetInParallel_AndDescartarLeavesOneOut()
        {
            using (var bmp = TorneTraFixture.Factura())
            {
                // Runs every standard set on the same image. Both key lists are sorted before
                // comparing because results may come back in any order.
                var todos = ocr.RealizarOcrDiccionarioFiltrosEstandarAsync(bmp);
                Assert.Equal(ocr.DiccionarioConjuntosDeFiltrosEstandar.Keys.OrderBy(k => k), todos.Select(r => r.ConjuntoDeFiltrosUsado).OrderBy(k => k));
                // The result with the highest Confianza must contain TOTAL.
                Assert.Contains("TOTAL", todos.OrderByDescending(r => r.Confianza).First().Texto);

                var resto = ocr.RealizarOcrEstandarDescartarFiltroAsync(bmp, Conjunto.Uno);
                // Expecting 7 results after discarding one means the standard dictionary holds
                // eight sets.
                Assert.Equal(7, resto.Count);
                Assert.DoesNotContain(resto, r => r.ConjuntoDeFiltrosUsado == Conjunto.Uno);
            }
        }

        [Fact]
        public void Enderezamiento_DeskewsATiltedPage()
        {
            // Tilted 8 degrees, the page is misread unless it is straightened first.
            using (var bmp = TorneTraFixture.Factura(-8))
            {
                ResultadoOcr r = ocr.RealizarOcrEstandarFiltroSeleccionado(bmp, Conjunto.Enderezamiento);
                Assert.Contains("NIF B12345678", r.Texto);
                Assert.Contains("FECHA 15/03/2024", r.Texto);
            }
        }

        [Fact]
        public void DiccionarioPersonalizado_RunsTheSequenceGiven()
        {
            using (var bmp = TorneTraFixture.Factura())
            {
                // An empty set reads the grayscale image itself, which the sets after it read too.
                var sets = new Dictionary<Conjunto, List<IFilterItem>>
                {
                    { Conjunto.SinFiltro, new List<IFilterItem>() },
                    { Conjunto.Tres, new List<IFilterItem> { new AddBorderFilterItem(), new ThresholdFilterItem(), new SharpenFilterItem() } }
                };
                // Results come back in the dictionary's order: SinFiltro, then Tres.
                var resultados = ocr.RealizarOcrDiccionarioFiltrosPersonalizados(bmp, sets);
                Assert.Equal(new List<Conjunto> { Conjunto.SinFiltro, Conjunto.Tres }, resultados.Select(r => r.ConjuntoDeFiltrosUsado));
                Assert.All(resultados, r => Assert.Contains("FECHA", r.Texto));
            }
        }

        [Fact]
        public void PositionalData_GivesEachWordWithItsBox()
        {
            using (var bmp = TorneTraFixture.Factura())
            {
                var palabras = ocr.DoOcrGetPositionalData(bmp);
                // The bounding box comes as a string beginning "[Rect X=".
                var nif = palabras.First(p => p.text == "B12345678");
                Assert.StartsWith("[Rect X=", nif.boundingBox);
                // Words are listed in reading order, so the NIF word comes after FACTURA on the
                // first line.
                Assert.True(palabras.IndexOf(nif) > palabras.FindIndex(p => p.text == "FACTURA"));
            }
        }

        [Fact]
        public void CleanBlackPoints_RemovesSpecks_KeepsLargerInk()
        {
            // A white 40x40 8-bit image stored row by row, where pixel (x, y) is at index y * 40 +
            // x.
            var px = Enumerable.Repeat((byte)255, 40 * 40).ToArray();
            for (int y = 5; y < 25; y++) px[y * 40 + 10] = 0;   // a 1x20 stroke: kept (one side >= 10)
            px[30 * 40 + 30] = px[30 * 40 + 31] = 0;            // a 2x1 speck: removed
            using (var img = UnmanagedImage.Create(40, 40, PixelFormat.Format8bppIndexed))
            {
                // Copies one row at a time because the image's Stride can be wider than 40 bytes.
                for (int y = 0; y < 40; y++) System.Runtime.InteropServices.Marshal.Copy(px, y * 40, img.ImageData + y * img.Stride, 40);
                using (var res = new CleanBlackPointsFilterItem().CreateFilter().Apply(img))
                using (Bitmap bmp = res.ToManagedImage())
                {
                    // (10, 15) lies on the stroke and stays black, and the speck at (30, 30)
                    // becomes white.
                    Assert.Equal(0, bmp.GetPixel(10, 15).R);
                    Assert.Equal(255, bmp.GetPixel(30, 30).R);
                }
            }
        }

        [Fact]
        public void AddBorder_GrowsTheImageByTheBorders()
        {
            using (var bmp = new Bitmap(20, 10, PixelFormat.Format24bppRgb))
            {
                bmp.SetResolution(200, 200);
                // The borders add 1 + 3 across and 2 + 4 down, so 20x10 grows to 24x16.
                using (Bitmap res = new AddBorderFilterItem(1, 2, 3, 4, Color.White).CreateFilter().Apply(bmp))
            {
                Assert.Equal(new Size(24, 16), res.Size);
                Assert.Equal(255, res.GetPixel(0, 0).R);
                // (0, 0) lies in the white border. (5, 5) falls inside the original image, which a
                // new Bitmap leaves zero-filled, so it is black.
                Assert.Equal(0, res.GetPixel(5, 5).R);
                }
            }
        }
    }
}
