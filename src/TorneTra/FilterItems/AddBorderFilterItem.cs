using System.Drawing;
using AForge.Imaging.Filters;
using TorneTra.ObmezaFilters;

namespace TorneTra.FilterItems {
    public class AddBorderFilterItem : IFilterItem {

        public int LeftBorder { get; set; }

        public int TopBorder { get; set; }

        public int RightBorder { get; set; }

        public int BottomBorder { get; set; }

        public Color BorderColor { get; set; }

        /// <summary>
        /// Constructor con parámetros por defecto
        /// </summary>
        public AddBorderFilterItem()
        {
            // These defaults match those of AddBorderFilter: 15 pixels of white on each side.
            this.LeftBorder = 15;
            this.TopBorder = 15;
            this.RightBorder = 15;
            this.BottomBorder = 15;
            this.BorderColor = Color.White;
        }

        /// <summary>
        /// Constructor con parámetros personalizados
        /// </summary>
        /// <param name="leftBorder">AÑADE en píxels el ancho del borde izqdo</param>
        /// <param name="topBorder">AÑADE en píxels el ancho del borde superior</param>
        /// <param name="rightBorder">AÑADE en píxels el ancho del borde derecho</param>
        /// <param name="bottomBorder">AÑADE en píxels el ancho del borde inferior</param>
        /// <param name="borderColor">Color de  borde a añadir</param>
        
        public AddBorderFilterItem(int leftBorder, int topBorder, int rightBorder, int bottomBorder, Color borderColor)
        {
            this.LeftBorder = leftBorder;
            this.TopBorder = topBorder;
            this.RightBorder = rightBorder;
            this.BottomBorder = bottomBorder;
            this.BorderColor = borderColor;
        }

        /// <summary>
        /// Crea un filtro a partir de loos datos especificados en el item
        /// </summary>
        /// <returns></returns>
        public IFilter CreateFilter() {
            // The filter constructor takes left, right, top, bottom, while this class takes left,
            // top, right, bottom; the arguments are reordered here to match.
            return new AddBorderFilter(LeftBorder, RightBorder, TopBorder, BottomBorder, BorderColor);
        }

        public override string ToString()
        {
            return "Añadir bordes";
        }
    }
}
