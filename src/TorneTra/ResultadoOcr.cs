/*
 * Holds one OCR reading: cleaned text, a score, an image and the filter set used. A new instance
 * starts with empty text, a score of -1, a null image and Indeterminado.
 */
using TorneTra.FilterItems;
using System;
using System.Drawing;

namespace TorneTra
{
    public class ResultadoOcr
    {
        public string Texto { get; set; }

        public Single Confianza { get; set; }
        public Bitmap Imagen { get; set; }
        public OCRMultiple.RelacionConjuntoFiltrosEstandar ConjuntoDeFiltrosUsado { get; set; }
        public ResultadoOcr()
        {
            Texto = String.Empty;
            Confianza = -1;
            Imagen = null;
            ConjuntoDeFiltrosUsado = OCRMultiple.RelacionConjuntoFiltrosEstandar.Indeterminado;
        }
    }
}
