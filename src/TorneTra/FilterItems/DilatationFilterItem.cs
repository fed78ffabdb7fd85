/*
 * Builds a new AForge Dilatation filter on each request; its display text is "Dilatación".
 */
using AForge.Imaging.Filters;

namespace TorneTra.FilterItems
{
    public class DilatationFilterItem : IFilterItem
    {
        public IFilter CreateFilter()
        {
            return new Dilatation();
        }

        public override string ToString()
        {
            return "Dilatación";
        }
    }
}
