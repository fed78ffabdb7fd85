using System;
using TorneTra.ObmezaFilters;
using AForge.Imaging.Filters;

namespace TorneTra.FilterItems
{
    /// <summary>
    /// Permite crear un filtro  CleanBlackPoints(umbral respecto del negro, y  condición del tamaño del blob para que sea eliminado)
    /// </summary>
    public class CleanBlackPointsFilterItem : IFilterItem
    {
        /// <summary>
        /// Passed to CleanBlackPoints: darker pixels count as ink.
        /// </summary>
        public byte Threshold = 128;

        /// <summary>
        /// Función lambda que selecciona si un blob ha de ser eliminado en función de
        /// el ancho, el alto y sólo uno de ellos, etc
        /// </summary>
        public Func<int, int, bool> SizeEvaluator = (w, h) =>
        {
            if ((w >= 10) || (h >= 10))
                return true;
            if ((w >= 5) && (h >= 5))
                return true;

            return false;
        };

        /// <summary>
        /// Text for display only; it must be kept in step with SizeEvaluator by hand.
        /// </summary>
        public string Description = "Ambos >= 5 o alguno >= 10";


        public CleanBlackPointsFilterItem()
        {

        }

        public CleanBlackPointsFilterItem(byte threshold, Func<int, int, bool> fSizeEvaluator, string description)
        {
            this.Threshold = threshold;
            this.SizeEvaluator = fSizeEvaluator;
            this.Description = description;
        }

        public IFilter CreateFilter()
        {
            // The same delegate instance is shared with every filter created.
            return new CleanBlackPoints(Threshold, SizeEvaluator);
        }

        public override string ToString()
        {
            return string.Format("Limpiar puntos negros ({0}, {1})", this.Threshold, this.Description);
        }


    }
}
