/*
 * Exercises CKitImagen jobs on TIFF and PNG files built with FreeImage in a private temp folder.
 * The jobs cover removing the first page, keeping the first and last pages, extracting one page,
 * converting to 1 bpp, raising the resolution and reporting bits per pixel. The tests also check
 * the text left in Error when a job refuses. Pages are told apart by width: Tiff writes one 8 px
 * high gray page per width, and Paginas reads back width, bpp and dots per metre in page order.
 * xUnit builds a new instance for each test, so each test gets its own folder, deleted with its
 * contents in Dispose.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using FreeImageAPI;
using ObneRel;
using Xunit;

namespace CsTests
{
    public class ObneRelTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "ObneRelTests_" + Guid.NewGuid().ToString("N"));

        public ObneRelTests() { Directory.CreateDirectory(dir); }
        public void Dispose() { Directory.Delete(dir, true); }

        /// <summary>A 24-bit page whose width tells it apart, at 3937 dots per metre (100 dpi).</summary>
        private static FIBITMAP Pagina(int ancho)
        {
            using (var bmp = new Bitmap(ancho, 8))
            {
                using (var g = Graphics.FromImage(bmp)) g.Clear(Color.Gray);
                FIBITMAP dib = FreeImage.CreateFromBitmap(bmp);
                // 3937 dots per metre times 0.0254 m per inch is about 100 dpi.
                FreeImage.SetDotsPerMeterX(dib, 3937);
                FreeImage.SetDotsPerMeterY(dib, 3937);
                return dib;
            }
        }

        private string Tiff(string nombre, params int[] anchos)
        {
            string ruta = Path.Combine(dir, nombre);
            // The file is created new and opened for writing. Pages appended to it are written
            // when it is closed.
            FIMULTIBITMAP tif = FreeImage.OpenMultiBitmap(FREE_IMAGE_FORMAT.FIF_TIFF, ruta, true, false, true, FREE_IMAGE_LOAD_FLAGS.DEFAULT);
            foreach (int ancho in anchos)
            {
                FIBITMAP pagina = Pagina(ancho);
                FreeImage.AppendPage(tif, pagina);
                FreeImage.UnloadEx(ref pagina);
            }
            FreeImage.CloseMultiBitmapEx(ref tif);
            return ruta;
        }

        /// <summary>Width, bits per pixel and dots per metre of each page of a TIFF.</summary>
        private static (uint ancho, uint bpp, uint dpm)[] Paginas(string ruta)
        {
            FIMULTIBITMAP tif = FreeImage.OpenMultiBitmapEx(ruta, false, true);
            var paginas = Enumerable.Range(0, FreeImage.GetPageCount(tif)).Select(i =>
            {
                FIBITMAP p = FreeImage.LockPage(tif, i);
                var datos = (FreeImage.GetWidth(p), FreeImage.GetBPP(p), FreeImage.GetDotsPerMeterX(p));
                // Passing false means the page is released without writing anything back to the
                // file.
                FreeImage.UnlockPage(tif, p, false);
                return datos;
            }).ToArray();
            FreeImage.CloseMultiBitmapEx(ref tif);
            return paginas;
        }

        [Fact]
        public void QuitarPrimeraPagina_RebuildsTheTiffWithoutPageOne()
        {
            string ruta = Tiff("doc.tif", 10, 20, 30);
            var kit = new CKitImagen();
            // A three-page file with widths 10, 20 and 30 becomes 20, 30 in the same path.
            Assert.True(kit.QuitarPrimeraPagina(ruta));
            Assert.Equal(new uint[] { 20, 30 }, Paginas(ruta).Select(p => p.ancho));
            // The job leaves no "doc.tif0.tif" working file next to the original.
            Assert.False(File.Exists(ruta + "0.tif"));
        }

        [Fact]
        public void QuedarsePrimeraUltimaPagina_KeepsFirstAndLast()
        {
            string ruta = Tiff("doc.tif", 10, 20, 30, 40);
            Assert.True(new CKitImagen().QuedarsePrimeraUltimaPagina(ruta));
            Assert.Equal(new uint[] { 10, 40 }, Paginas(ruta).Select(p => p.ancho));
            string una = Tiff("una.tif", 10);
            // A single-page file keeps that page once; it is not repeated as the last page.
            Assert.True(new CKitImagen().QuedarsePrimeraUltimaPagina(una));
            Assert.Equal(new uint[] { 10 }, Paginas(una).Select(p => p.ancho));
        }

        [Fact]
        public void ExtraerNumeroPagina_CopiesOnePageAndCountsThem()
        {
            string ruta = Tiff("doc.tif", 10, 20, 30);
            string salida = Path.Combine(dir, "p2.tif");
            var kit = new CKitImagen();
            int total = 0;
            // Page numbers count from 1, so page 2 is the width-20 page. The page total of 3 is
            // set through the ref argument.
            Assert.True(kit.ExtraerNumeroPagina(ruta, 2, salida, ref total));
            Assert.Equal(3, total);
            Assert.Equal(new uint[] { 20 }, Paginas(salida).Select(p => p.ancho));
            // Asking for page 4 of a three-page file fails.
            Assert.False(kit.ExtraerNumeroPagina(ruta, 4, Path.Combine(dir, "p4.tif"), ref total));
        }

        [Fact]
        public void ConvertirABlancoNegro_GivesOneBitPagesAtTheSameResolution()
        {
            string ruta = Tiff("doc.tif", 10, 20);
            string salida = Path.Combine(dir, "bn.tif");
            var kit = new CKitImagen();
            Assert.True(kit.ConvertirABlancoNegro(ruta, ref salida));
            // Every page becomes 1 bpp and keeps its 3937 dots per metre.
            Assert.Equal(new[] { (10u, 1u, 3937u), (20u, 1u, 3937u) }, Paginas(salida));
            int bpp = 0;
            Assert.True(kit.BitsPorPixel(salida, ref bpp));
            Assert.Equal(1, bpp);

            string png = Path.Combine(dir, "a.png");
            FIBITMAP dib = Pagina(12);
            FreeImage.SaveEx(dib, png);
            FreeImage.UnloadEx(ref dib);
            string pngBN = Path.Combine(dir, "bn.png");
            Assert.True(kit.ConvertirABlancoNegro(png, ref pngBN));
            // The source PNG is left at 24 bpp; only the output file is converted.
            Assert.True(kit.BitsPorPixel(png, ref bpp));
            Assert.Equal(24, bpp);
            Assert.True(kit.BitsPorPixel(pngBN, ref bpp));
            Assert.Equal(1, bpp);
        }

        [Fact]
        public void PonerloAResolucion_MultipliesDotsPerMetreInPlace()
        {
            string ruta = Tiff("doc.tif", 10, 20);
            var kit = new CKitImagen();
            // The job multiplies the dots per metre by 100: 3937 becomes 393700.
            Assert.True(kit.PonerloAResolucion(ruta));
            // TIFF keeps dots per inch: 393700 dots per metre come back as 393701.
            Assert.All(Paginas(ruta), p => Assert.InRange(p.dpm, 393690u, 393710u));

            string png = Path.Combine(dir, "a.png");
            FIBITMAP dib = Pagina(12);
            FreeImage.SaveEx(dib, png);
            FreeImage.UnloadEx(ref dib);
            Assert.True(kit.PonerloAResolucion(png));
            dib = FreeImage.LoadEx(png);
            // PNG stores dots per metre directly, so the value comes back exactly.
            Assert.Equal(393700u, FreeImage.GetDotsPerMeterX(dib));
            FreeImage.UnloadEx(ref dib);
        }

        [Fact]
        public void Jobs_RefuseUnknownMissingAndNonTiffFiles()
        {
            var kit = new CKitImagen();
            int bpp = 0;
            // An unknown extension is refused before the job tries to load anything.
            Assert.False(kit.BitsPorPixel(Path.Combine(dir, "a.xyz"), ref bpp));
            Assert.Equal("Tipo de archivo desconocido", kit.Error);
            Assert.False(kit.BitsPorPixel(Path.Combine(dir, "falta.png"), ref bpp));
            Assert.Equal("No se puede cargar la ruta seleccionada", kit.Error);
            // a.png does not exist in this test's folder, yet the message is about the file type.
            // This job checks the type before loading.
            Assert.False(kit.QuitarPrimeraPagina(Path.Combine(dir, "a.png")));
            Assert.Equal("Tipo de archivo no válido para esta operación", kit.Error);
            // A .tif passes the type check, so the missing file gives the load error instead.
            Assert.False(kit.QuedarsePrimeraUltimaPagina(Path.Combine(dir, "falta.tif")));
            Assert.Equal("No se puede cargar la ruta seleccionada", kit.Error);
        }

        [Fact]
        public void GetCopyrightMessage_NamesTheHostAssemblyAndFreeImage()
        {
            string texto = new CKitImagen().GetCopyrightMessage();
            Assert.Contains("CopiRight Lorvivex S.L.", texto);
            Assert.Contains("FreeImage", texto);
        }
    }
}
