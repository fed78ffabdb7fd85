/*
 * Builds a new AForge Invert filter on each request; its display text is "Invert".
 */
using AForge.Imaging.Filters;

namespace TorneTra.FilterItems
{
    public class InvertFilterItem : IFilterItem
    {
        public IFilter CreateFilter()
        {
            return new Invert();
        }

        public override string ToString()
        {
            return "Invert";
        }
    }
}
