/*
 * Builds a new AForge Sharpen filter on each request; its display text is "Sharpen".
 */
using AForge.Imaging.Filters;

namespace TorneTra.FilterItems
{
    public class SharpenFilterItem : IFilterItem
    {
        public IFilter CreateFilter()
        {
            return new Sharpen();
        }

        public override string ToString()
        {
            return "Sharpen";
        }
    }
}
