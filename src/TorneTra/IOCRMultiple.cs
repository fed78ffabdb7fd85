/*
 * Declares the OCR service contract built around a Tesseract engine. It exposes a shared engine
 * together with a method that instantiates it, plus a data path setting. Its methods run OCR on a
 * Bitmap after applying filter sets keyed by OCRMultiple.RelacionConjuntoFiltrosEstandar: the
 * standard sets, all but one, a single chosen set, or a caller-supplied dictionary. Results come
 * back as ResultadoOcr values, plain text or positioned words.
 */
using System.Drawing;
using TorneTra.FilterItems;
using System.Collections.Generic;
using AForge.Imaging;
using Tesseract;

namespace TorneTra {
    public interface IOCRMultiple {
        TesseractEngine InstanciaEstaticaMotorOcr { get; }
        void InstanciarInstanciaEstaticaMotorOcr();
        string TesseractDataPath { get; set; }
        List<ResultadoOcr> RealizarOcrDiccionarioFiltrosEstandarAsync(Bitmap bitmap);
        List<ResultadoOcr> RealizarOcrEstandarDescartarFiltroAsync(Bitmap bitmap, OCRMultiple.RelacionConjuntoFiltrosEstandar filtroDescartado);
        ResultadoOcr RealizarOcrEstandarFiltroSeleccionado(Bitmap bitmap, OCRMultiple.RelacionConjuntoFiltrosEstandar filtroSeleccionado);
        List<ResultadoOcr> RealizarOcrDiccionarioFiltrosPersonalizados(Bitmap bitmap, Dictionary<OCRMultiple.RelacionConjuntoFiltrosEstandar, List<IFilterItem>> diccionarioConjuntosDeFiltrosEstandar);
        string DoOCR(Bitmap bitmap, TesseractEngine tesseractengine);
        ResultadoOcr DoOCRObtenerResultado(Bitmap bitmap, TesseractEngine tesseractengine);
        Dictionary<OCRMultiple.RelacionConjuntoFiltrosEstandar, List<IFilterItem>> DiccionarioConjuntosDeFiltrosEstandar { get; }
        UnmanagedImage ProcesarImagenParaSerFiltrada(Bitmap bitmap);
        List<LorvivexOcrWord> DoOcrGetPositionalData(Bitmap bitmap);
        void Dispose();
    }
}
