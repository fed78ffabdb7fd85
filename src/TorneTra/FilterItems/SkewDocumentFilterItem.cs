using AForge.Imaging.Filters;
using AForge.Imaging;

namespace TorneTra.FilterItems
{
    /// <summary>
    /// Permite crear un filtro que: Deskew vs Rotate
    /// 
    /// El filtro Deskew es similar a "Rotate"; de todas formas, parece que hace la rotación
    /// de manera más eficiente.
    /// Con el filtro Deskew se facilitará la lectura por parte de OCR de documentos
    /// que no están completamente alineados con los márgenes superior e inferior.
    /// </summary>
    public class SkewDocumentFilterItem : IFilterItem
    {
        /// <summary>
        /// Each call returns a new filter that measures skew on the image it is given.
        /// </summary>
        public IFilter CreateFilter()
        {
            return new SkewDocumentFilter();
        }
    }
}
