/*
 * Builds a new AForge Erosion filter on each request; its display text is "Erosión".
 */
using AForge.Imaging.Filters;

namespace TorneTra.FilterItems
{
    public class ErosionFilterItem : IFilterItem
    {
        public IFilter CreateFilter()
        {
            return new Erosion();
        }

        public override string ToString()
        {
            return "Erosión";
        }
    }
}
