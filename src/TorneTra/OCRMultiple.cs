/*
 * Runs Tesseract OCR with Spanish data and a character whitelist on a bitmap after passing it
 * through ordered lists of AForge filters, returning one ResultadoOcr per list so the readings can
 * be compared. Each entry point turns the input into an 8 bpp UnmanagedImage with
 * ProcesarImagenParaSerFiltrada, applies a filter list with AplicarSecuenciaFiltros, and OCRs the
 * result through DoOCRObtenerResultado. The constructors build both filter dictionaries before
 * creating any engine, because the pool size depends on the standard dictionary. The parallel path
 * gives each filter list its own pooled engine, while the single-list paths share
 * InstanciaEstaticaMotorOcr. Dispose frees the shared engine and the pool.
 */
using AForge.Imaging;
using AForge.Imaging.Filters;
using TorneTra.FilterItems;
using TorneTra.Utilities;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using Tesseract;
using static TorneTra.OCRMultiple;

namespace TorneTra
{
    public class OCRMultiple : IOCRMultiple, IDisposable
    {
        /// <summary>
        /// Pool of engines for the parallel path, one per standard filter set plus one, so each
        /// task can own a distinct engine.
        /// </summary>
        private List<TesseractEngine> _listaDeInstanciasTesseract;
        /// <summary>
        /// Position of the next free engine in the pool; reset to zero at the start of every
        /// parallel call.
        /// </summary>
        private int _indiceListaInstanciasTesseract = 0;
        /// <summary>
        /// Used only to make tasks run the collect-and-wait-for-finalizers step one at a time.
        /// </summary>
        private object _indiceLock = new object();
        /// <summary>
        /// Shared engine used by the single-set, sequential and positional-data paths.
        /// </summary>
        public TesseractEngine InstanciaEstaticaMotorOcr { get; set; }
        /// <summary>
        /// Maps each standard set to its filters, applied in list order; SinFiltro maps to an empty
        /// list, which leaves the grayscale image unchanged.
        /// </summary>
        public Dictionary<RelacionConjuntoFiltrosEstandar, List<IFilterItem>> DiccionarioConjuntosDeFiltrosEstandar { get; set; }
        /// <summary>
        /// Page-level sets, holding only Enderezamiento, whose single filter is
        /// SkewDocumentFilterItem.
        /// </summary>
        public Dictionary<RelacionConjuntoFiltrosEstandar, List<IFilterItem>> DiccionarioConjuntosDeFiltrosPagina { get; set; }
        /// <summary>
        /// Relies on TesseractDataPath and _tesseractEngineMode being set first, as every
        /// constructor does; uses the same settings as each pooled engine.
        /// </summary>
        public void InstanciarInstanciaEstaticaMotorOcr()
        {
            InstanciaEstaticaMotorOcr = new TesseractEngine(TesseractDataPath, "spa", _tesseractEngineMode);
            InstanciaEstaticaMotorOcr.DefaultPageSegMode = PageSegMode.AutoOnly;
            InstanciaEstaticaMotorOcr.SetVariable("tessedit_char_whitelist", "0123456789ABCDEFGHIJKLMNÑOPQRSTUVWXYZabcdefghijklmnñopqrstuvwxyz.,-/\\ ");
        }
        public String TesseractDataPath { get; set; }
        private EngineMode _tesseractEngineMode;
        /// <summary>
        /// Steps must stay in this order: instanciarMultipleTesseract sizes the pool from
        /// DiccionarioConjuntosDeFiltrosEstandar, which must already be built.
        /// </summary>
        public OCRMultiple()
        {
            // Ubicación de tessdata
            TesseractDataPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "tessdata");
            _tesseractEngineMode = EngineMode.Default;
            generarListaFiltrosEstandar();
            generarListaFiltrosPagina();
            InstanciarInstanciaEstaticaMotorOcr();
            instanciarMultipleTesseract();
        }
        /// <summary>
        /// Same setup as the default constructor, but with a caller-chosen tessdata folder.
        /// </summary>
        public OCRMultiple(
            String tesseractDataPath)
        {
            // Ubicación de tessdata
            TesseractDataPath = tesseractDataPath;
            _tesseractEngineMode = EngineMode.Default;
            generarListaFiltrosEstandar();
            generarListaFiltrosPagina();
            InstanciarInstanciaEstaticaMotorOcr();
            instanciarMultipleTesseract();
        }
        /// <summary>
        /// Same setup, with both the tessdata folder and the engine mode chosen by the caller.
        /// </summary>
        public OCRMultiple(
            String tesseractDataPath,
            EngineMode tesseractEngineMode)
        {
            // Ubicación de tessdata
            TesseractDataPath = tesseractDataPath;
            _tesseractEngineMode = tesseractEngineMode;
            generarListaFiltrosEstandar();
            generarListaFiltrosPagina();
            InstanciarInstanciaEstaticaMotorOcr();
            instanciarMultipleTesseract();
        }
        /// <summary>
        /// Keys of both filter dictionaries and the label stored in
        /// ResultadoOcr.ConjuntoDeFiltrosUsado; only Uno to Siete and SinFiltro (standard) and
        /// Enderezamiento (page) have filter lists here.
        /// </summary>
        public enum RelacionConjuntoFiltrosEstandar
        {
            /// <summary>
            /// Default label of a new ResultadoOcr; RealizarOcrEstandarFiltroSeleccionado treats it
            /// like SinFiltro.
            /// </summary>
            Indeterminado = 0,
            Uno = 1,
            Dos = 2,
            Tres = 3,
            Cuatro = 4,
            Cinco = 5,
            Seis = 6,
            Siete = 7,
            SinFiltro = 8,
            NoSeLee = 9,
            Enderezamiento = 10,
            // Names the callers of the library use: sets chosen or stored per zone, and how a reading ended.
            SinFiltros = SinFiltro,
            Desconocido = 11,
            FiltroSencilloCeo = 12,
            NoTexto = 13,
            TodosFiltrosSalpicadoSapC = 14,
            ConFiltros_Salpicado = 15,
            Defecto = 16,
            ExactamenteEstos = 17,
            ImagenPequeña = 18,
            Inferior = 19
        }
        /// <summary>
        /// Blocks until every task has finished and returns one result per standard set, in the
        /// dictionary's enumeration order; it works on a copy of the input, which is disposed on
        /// return.
        /// </summary>
        public List<ResultadoOcr> RealizarOcrDiccionarioFiltrosEstandarAsync(
            Bitmap bitmap)
        {
            using (Bitmap bitmap1 = new Bitmap(bitmap))
            {
                return RealizarOcrDiccionarioFiltrosPersonalizadosAsync(bitmap1, DiccionarioConjuntosDeFiltrosEstandar);
            }
        }
        /// <summary>
        /// Runs every standard set except the given one; if that key is not in the dictionary, all
        /// sets run.
        /// </summary>
        public List<ResultadoOcr> RealizarOcrEstandarDescartarFiltroAsync(Bitmap bitmap, RelacionConjuntoFiltrosEstandar filtroDescartado)
        {
            using (Bitmap bitmap1 = new Bitmap(bitmap))
            {
                var diccionarioSinFiltroDescartado = DiccionarioConjuntosDeFiltrosEstandar.Where(x => x.Key != filtroDescartado).ToDictionary(x => x.Key, x => x.Value);
                return RealizarOcrDiccionarioFiltrosPersonalizadosAsync(bitmap1, diccionarioSinFiltroDescartado);
            }
        }
        /// <summary>
        /// Reads one set with the shared engine. Indeterminado and SinFiltro give plain grayscale.
        /// Enderezamiento is looked up in the page dictionary and all other keys in the standard
        /// one. A key found in neither (for example Desconocido) makes FirstOrDefault return a pair
        /// with a null Value, so the grayscale image is read but still labelled with that key.
        /// </summary>
        public ResultadoOcr RealizarOcrEstandarFiltroSeleccionado(Bitmap bitmap, RelacionConjuntoFiltrosEstandar filtroSeleccionado)
        {
            using (Bitmap bitmap1 = new Bitmap(bitmap))
            {
                UnmanagedImage grayImage = ProcesarImagenParaSerFiltrada(bitmap1);
                Bitmap bitmapFiltrado;
                if (filtroSeleccionado == RelacionConjuntoFiltrosEstandar.Indeterminado || filtroSeleccionado == RelacionConjuntoFiltrosEstandar.SinFiltro)
                {
                    bitmapFiltrado = grayImage.ToManagedImage();
                }
                else
                {
                    KeyValuePair<RelacionConjuntoFiltrosEstandar, List<IFilterItem>> result;
                    if (filtroSeleccionado == RelacionConjuntoFiltrosEstandar.Enderezamiento)
                    {
                        result = DiccionarioConjuntosDeFiltrosPagina.Where(x => x.Key == filtroSeleccionado).FirstOrDefault();
                        UnmanagedImage imagenFiltrada = AplicarSecuenciaFiltros(grayImage, result.Value);
                        bitmapFiltrado = imagenFiltrada.ToManagedImage();
                        // AplicarSecuenciaFiltros can hand back its own input, so the result is
                        // freed here only when it is a distinct image; grayImage is freed at the
                        // end.
                        if (imagenFiltrada != grayImage) imagenFiltrada.Dispose();
                    }
                    else
                    {
                        result = DiccionarioConjuntosDeFiltrosEstandar.Where(x => x.Key == filtroSeleccionado).FirstOrDefault();
                        UnmanagedImage imagenFiltrada = AplicarSecuenciaFiltros(grayImage, result.Value);
                        bitmapFiltrado = imagenFiltrada.ToManagedImage();
                        if (imagenFiltrada != grayImage) imagenFiltrada.Dispose();
                    }
                }
                // The text comes from the managed copy, so both unmanaged images can be released
                // afterwards.
                ResultadoOcr resultado = DoOCRObtenerResultado(bitmapFiltrado, InstanciaEstaticaMotorOcr);
                resultado.Imagen = bitmapFiltrado;
                resultado.ConjuntoDeFiltrosUsado = filtroSeleccionado;
                bitmapFiltrado.Dispose();
                grayImage.Dispose();
                return resultado;
            }
        }
        /// <summary>
        /// Sequential version of the parallel path: every set is read one after another on the
        /// shared engine.
        /// </summary>
        public List<ResultadoOcr> RealizarOcrDiccionarioFiltrosPersonalizados(Bitmap bitmap, Dictionary<RelacionConjuntoFiltrosEstandar, List<IFilterItem>> diccionarioConjuntosDeFiltrosEstandar)
        {
            var resultados = new List<ResultadoOcr>();
            using (Bitmap bitmap1 = new Bitmap(bitmap))
            {
                // Built once and reused as the starting image for every set;
                // AplicarSecuenciaFiltros never disposes the image it is given.
                UnmanagedImage grayImage = ProcesarImagenParaSerFiltrada(bitmap1);
                foreach (KeyValuePair<RelacionConjuntoFiltrosEstandar, List<IFilterItem>> item in diccionarioConjuntosDeFiltrosEstandar)
                {
                    var imagenFiltrada = AplicarSecuenciaFiltros(grayImage, item.Value);
                    var bitmapFiltrado = imagenFiltrada.ToManagedImage();
                    ResultadoOcr resultado = DoOCRObtenerResultado(bitmapFiltrado, InstanciaEstaticaMotorOcr);
                    resultado.ConjuntoDeFiltrosUsado = item.Key;
                    resultados.Add(resultado);
                    bitmapFiltrado.Dispose();
                    if (imagenFiltrada != grayImage) imagenFiltrada.Dispose();
                }
                grayImage.Dispose();
                return resultados;
            }
        }
        /// <summary>
        /// Requires the dictionary to hold no more entries than the pool, which has
        /// DiccionarioConjuntosDeFiltrosEstandar.Count + 1 engines; one more entry makes the list
        /// indexer throw ArgumentOutOfRangeException.
        /// </summary>
        private List<ResultadoOcr> RealizarOcrDiccionarioFiltrosPersonalizadosAsync(Bitmap bitmap, Dictionary<RelacionConjuntoFiltrosEstandar, List<IFilterItem>> diccionarioConjuntosDeFiltrosEstandar)
        {
            List<Task<ResultadoOcr>> ListaTask = new List<Task<ResultadoOcr>>();
            var resultados = new List<ResultadoOcr>();
            // Every task reads this image at the same time, so it is disposed only after WaitAll.
            UnmanagedImage workingBitmap = ProcesarImagenParaSerFiltrada(bitmap);
            _indiceListaInstanciasTesseract = 0;
            foreach (KeyValuePair<RelacionConjuntoFiltrosEstandar, List<IFilterItem>> conjuntoFiltros in diccionarioConjuntosDeFiltrosEstandar)
            {
                // The engine is picked on the calling thread before the task starts, so no two
                // tasks share an engine.
                var engineActual = _listaDeInstanciasTesseract[_indiceListaInstanciasTesseract];
                _indiceListaInstanciasTesseract++;
                // Each loop pass gets its own foreach variable, so each closure keeps its own
                // filter set and key.
                ListaTask.Add(
                          Task.Factory.StartNew(() =>
                          {
                              UnmanagedImage imagenFiltradaTarea = AplicarSecuenciaFiltros(workingBitmap, conjuntoFiltros.Value);
                              Bitmap managedImage = imagenFiltradaTarea.ToManagedImage();
                              if (imagenFiltradaTarea != workingBitmap) imagenFiltradaTarea.Dispose();
                              ResultadoOcr resultadoOcr = DoOCRObtenerResultado(managedImage, engineActual);
                              resultadoOcr.Imagen = managedImage;
                              resultadoOcr.ConjuntoDeFiltrosUsado = conjuntoFiltros.Key;
                              managedImage.Dispose();
                              managedImage = null;
                              // One task at a time: Mono wakes only one thread waiting for the finalizers, so tasks
                              // waiting together could wait until some later collection (minutes, or for good).
                              lock (_indiceLock)
                              {
                                  GC.Collect();
                                  GC.WaitForPendingFinalizers();
                              }
                              return resultadoOcr;
                          })
                      );
            }
            Task[] taskArray = ListaTask.ToArray();
            // All tasks must finish before workingBitmap is freed; a task that throws makes
            // WaitAll throw an AggregateException.
            Task.WaitAll(taskArray);
            workingBitmap.Dispose();
            workingBitmap = null;
            // Results are collected in task-creation order, which matches the dictionary's
            // enumeration order.
            foreach (Task<ResultadoOcr> task in ListaTask)
            {
                resultados.Add(task.Result);
            }
            ListaTask.Clear();
            GC.Collect();
            GC.WaitForPendingFinalizers();
            return resultados;
        }
        /// <summary>
        /// Returns a new UnmanagedImage that the caller must dispose. 1 bpp input is converted to 8
        /// bpp indexed first, 8 bpp indexed input is wrapped directly, and any other format is
        /// converted with AForge's BT709 weights (0.2125 R + 0.7154 G + 0.0721 B), so a pure red
        /// pixel of 255 becomes about 54.
        /// </summary>
        public UnmanagedImage ProcesarImagenParaSerFiltrada(Bitmap bitmap)
        {
            UnmanagedImage resultado = null;
            if (bitmap.PixelFormat == PixelFormat.Format1bppIndexed)
            {
                var bitmap8 = ImageUtilities.ConvertTo8bppIndexed(bitmap);
                resultado = UnmanagedImage.FromManagedImage(bitmap8);
                bitmap8.Dispose();
            }
            else if (bitmap.PixelFormat == PixelFormat.Format8bppIndexed)
            {
                resultado = UnmanagedImage.FromManagedImage(bitmap);
            }
            else
            {
                using (UnmanagedImage imagenTemporal = UnmanagedImage.FromManagedImage(bitmap))
                {
                    resultado = Grayscale.CommonAlgorithms.BT709.Apply(imagenTemporal);
                }
            }

            return resultado;
        }
        /// <summary>
        /// Filters are applied in list order, and each intermediate image is disposed once the next
        /// one exists. For a list A, B, C, the input gives a (the input is kept), a gives b (a is
        /// freed), b gives c (b is freed), and c is returned. A null or empty list returns the
        /// input itself, which is why callers compare the result with their input before disposing
        /// it.
        /// </summary>
        public UnmanagedImage AplicarSecuenciaFiltros(UnmanagedImage image, List<IFilterItem> secuenciaFiltros)
        {
            if (secuenciaFiltros == null)
            {
                return image;
            }
            UnmanagedImage actualImage = image;
            foreach (IFilterItem item in secuenciaFiltros)
            {
                UnmanagedImage siguienteImagen = item.CreateFilter().Apply(actualImage);
                // The second check keeps a filter that returns its own input from having that
                // image freed while it is still in use.
                if (actualImage != image && actualImage != siguienteImagen) actualImage.Dispose();
                actualImage = siguienteImagen;
            }
            return actualImage;
        }
        /// <summary>
        /// Shortcut that keeps only the cleaned text.
        /// </summary>
        public String DoOCR(Bitmap bitmap, TesseractEngine tesseractengine)
        {
            return DoOCRObtenerResultado(bitmap, tesseractengine).Texto;
        }
        /// <summary>
        /// Confianza is the page's mean confidence (0 to 1 in this wrapper) plus the word count, so
        /// the number of words outweighs confidence: 0.8 with 5 words gives 5.8. Words are split
        /// only on spaces, so "A B\nC" counts as 2.
        /// </summary>
        public ResultadoOcr DoOCRObtenerResultado(Bitmap bitmap, TesseractEngine mtesseractengine)
        {
            ResultadoOcr mResultadoOcr = new ResultadoOcr();
            // The bitmap goes to Tesseract as an in-memory TIFF, converted by
            // convertirBitmapEnTifEnMemoria.
            using (Pix img = Pix.LoadTiffFromMemory(convertirBitmapEnTifEnMemoria(bitmap)))
            {
                using (Page mPage = mtesseractengine.Process(img))
                {
                    mResultadoOcr.Texto = limpiarSalidaDeTexto(mPage.GetText());
                    int wordCount = 0;
                    wordCount = mResultadoOcr.Texto.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Count();
                    mResultadoOcr.Confianza = mPage.GetMeanConfidence() + wordCount;
                    mResultadoOcr.Imagen = bitmap;
                }
            }
            GC.Collect();
            return mResultadoOcr;
        }
        /// <summary>
        /// Reads from a file path. Confianza here is the mean confidence only, with no word count,
        /// and Imagen stays null, so these scores are not on the same scale as the bitmap overload.
        /// </summary>
        public ResultadoOcr DoOCRObtenerResultado(string rutaImagen, TesseractEngine mtesseractengine)
        {
            ResultadoOcr mResultadoOcr = new ResultadoOcr();
            using (Pix img = Pix.LoadFromFile(rutaImagen))
            {
                using (Page mPage = mtesseractengine.Process(img))
                {
                    mResultadoOcr.Texto = limpiarSalidaDeTexto(mPage.GetText());
                    mResultadoOcr.Confianza = mPage.GetMeanConfidence();
                }
            }
            return mResultadoOcr;
        }
        public void Dispose()
        {
            InstanciaEstaticaMotorOcr.Dispose();
            foreach (TesseractEngine element in _listaDeInstanciasTesseract)
            {
                element.Dispose();
            }
        }
        #region M E T O D O S    A U X I L I A R E S
        /// <summary>
        /// Every set except SinFiltro starts with AddBorderFilterItem. With these eight entries,
        /// the pool gets nine engines.
        /// </summary>
        private void generarListaFiltrosEstandar()
        {
            DiccionarioConjuntosDeFiltrosEstandar = new Dictionary<RelacionConjuntoFiltrosEstandar, List<IFilterItem>>();

            DiccionarioConjuntosDeFiltrosEstandar.Add(RelacionConjuntoFiltrosEstandar.SinFiltro, new List<IFilterItem>() { });

            DiccionarioConjuntosDeFiltrosEstandar.Add(RelacionConjuntoFiltrosEstandar.Uno, new List<IFilterItem>()
            {
                new AddBorderFilterItem() { },new DilatationFilterItem() { },new ErosionFilterItem()
            });

            DiccionarioConjuntosDeFiltrosEstandar.Add(RelacionConjuntoFiltrosEstandar.Dos, new List<IFilterItem>()
            {
                new AddBorderFilterItem() { },new InvertFilterItem() { },new HitAndMissFilterItem() { }
            });

            DiccionarioConjuntosDeFiltrosEstandar.Add(RelacionConjuntoFiltrosEstandar.Tres, new List<IFilterItem>()
            {
                new AddBorderFilterItem() { },new SharpenFilterItem() { },new ErosionFilterItem() { }
            });

            DiccionarioConjuntosDeFiltrosEstandar.Add(RelacionConjuntoFiltrosEstandar.Cuatro, new List<IFilterItem>
            {
                new AddBorderFilterItem() { },new CleanBlackPointsFilterItem() { }
            });

            DiccionarioConjuntosDeFiltrosEstandar.Add(RelacionConjuntoFiltrosEstandar.Cinco, new List<IFilterItem>
            {
                new AddBorderFilterItem() { },new CleanBlackPointsFilterItem() { },new DilatationFilterItem() { },new ErosionFilterItem() { }
            });

            // Predicate given with 128 to the last CleanBlackPointsFilterItem of set Seis. It
            // returns true when either side is 10 or more, or when both are 5 or more: 12×2 and
            // 6×6 give true, 9×4 gives false.
            Func<int, int, bool> funcion = (w, h) =>
           {
               if (w >= 10 || h >= 10)
               {
                   return true;
               }
               if (w >= 5 && h >= 5)
               {
                   return true;
               }
               return false;
           };
            DiccionarioConjuntosDeFiltrosEstandar.Add(RelacionConjuntoFiltrosEstandar.Seis, new List<IFilterItem>
            {
                new AddBorderFilterItem() { },new InvertFilterItem() { },new HitAndMissFilterItem() { },new InvertFilterItem() { },new ErosionFilterItem() { },new CleanBlackPointsFilterItem(128,funcion,"")
            });

            DiccionarioConjuntosDeFiltrosEstandar.Add(RelacionConjuntoFiltrosEstandar.Siete, new List<IFilterItem>
            {
                new AddBorderFilterItem() { },new FillCharactersFilterItem(2) { },new DilatationFilterItem() { }
            });
        }

        /// <summary>
        /// Holds only the deskew set; doOcrGetPositionalData relies on it being the first entry.
        /// </summary>
        private void generarListaFiltrosPagina()
        {
            DiccionarioConjuntosDeFiltrosPagina = new Dictionary<RelacionConjuntoFiltrosEstandar, List<IFilterItem>>();
            DiccionarioConjuntosDeFiltrosPagina.Add(RelacionConjuntoFiltrosEstandar.Enderezamiento, new List<IFilterItem>
            {
                new SkewDocumentFilterItem() { }
            });

        }
        /// <summary>
        /// Returns the whole TIFF file as bytes. Indexed formats are saved through a copy, as the
        /// existing comment explains.
        /// </summary>
        private byte[] convertirBitmapEnTifEnMemoria(Bitmap bitmap)
        {
            using (MemoryStream stream = new MemoryStream())
            {
                if ((bitmap.PixelFormat & PixelFormat.Indexed) != 0)
                {
                    // libgdiplus (Mono) writes no indexed TIFF: the page goes as a 32 bpp copy.
                    using (Bitmap copia = new Bitmap(bitmap))
                    {
                        copia.Save(stream, System.Drawing.Imaging.ImageFormat.Tiff);
                        return stream.ToArray();
                    }
                }
                bitmap.Save(stream, System.Drawing.Imaging.ImageFormat.Tiff);
                return stream.ToArray();
            }
        }

        /// <summary>
        /// Only trims surrounding whitespace; inner line breaks are kept.
        /// </summary>
        private string limpiarSalidaDeTexto(String str)
        {
            return str.Trim();
        }

        /// <summary>
        /// Must run after generarListaFiltrosEstandar. It creates Count + 1 engines with the same
        /// language, segmentation mode and whitelist as the shared engine.
        /// </summary>
        private void instanciarMultipleTesseract()
        {
            _listaDeInstanciasTesseract = new List<TesseractEngine>();
            _indiceListaInstanciasTesseract = 0;
            for (int i = 0; i < DiccionarioConjuntosDeFiltrosEstandar.Count + 1; i++)
            {
                var instanciaTesseract = new TesseractEngine(TesseractDataPath, "spa", _tesseractEngineMode);
                instanciaTesseract.DefaultPageSegMode = PageSegMode.AutoOnly;
                instanciaTesseract.SetVariable("tessedit_char_whitelist", "0123456789ABCDEFGHIJKLMNÑOPQRSTUVWXYZabcdefghijklmnñopqrstuvwxyz.,-/\\ ");
                _listaDeInstanciasTesseract.Add(instanciaTesseract);
            }
        }
        #endregion
        #region LORVIVEX
        /// <summary>
        /// Word boxes from the shared engine after deskewing.
        /// </summary>
        public List<LorvivexOcrWord> DoOcrGetPositionalData(Bitmap bitmap)
        {
            return doOcrGetPositionalData(bitmap, InstanciaEstaticaMotorOcr);
        }
        /// <summary>
        /// The image is always deskewed with the page set first, so the boxes refer to the deskewed
        /// image, not to the input.
        /// </summary>
        private List<LorvivexOcrWord> doOcrGetPositionalData(Bitmap bitmap, TesseractEngine mtesseractengine)
        {
            List<LorvivexOcrWord> result = new List<LorvivexOcrWord>();
            UnmanagedImage workingBitmap = ProcesarImagenParaSerFiltrada(bitmap);
            UnmanagedImage filteredImage = AplicarSecuenciaFiltros(workingBitmap, DiccionarioConjuntosDeFiltrosPagina.First().Value);

            byte[] managedImageInBytes;
            // The TIFF bytes are taken before the unmanaged images are freed, so only the byte
            // array is still needed for the OCR.
            using (Bitmap managedImage = filteredImage.ToManagedImage())
            {
                managedImageInBytes = convertirBitmapEnTifEnMemoria(managedImage);
            }
            if (filteredImage != workingBitmap) filteredImage.Dispose();
            workingBitmap.Dispose();
            PageIteratorLevel level = PageIteratorLevel.Word;
            using (Pix img = Pix.LoadTiffFromMemory(managedImageInBytes))
            {
                using (Page mPage = mtesseractengine.Process(img))
                {
                    using (ResultIterator iter = mPage.GetIterator())
                    {
                        // Walks the words in page order. Words with no bounding box, or whose
                        // trimmed text is empty, are skipped. The box is stored in the text form
                        // produced by Rect.ToString().
                        iter.Begin();
                        do
                        {
                            if (iter.TryGetBoundingBox(level, out Rect bounds))
                            {
                                var text = limpiarSalidaDeTexto(iter.GetText(level));
                                if (!String.IsNullOrEmpty(text))
                                {
                                    var pair = new LorvivexOcrWord
                                    {
                                        text = text,
                                        boundingBox = bounds.ToString()
                                    };
                                    result.Add(pair);
                                }
                            }                            
                        } while (iter.Next(level));
                    }

                }
            }

            return result;
        }
        #endregion
    }
}
