/*
 * Lets a stored filter setup produce a ready AForge IFilter on demand.
 */
using AForge.Imaging.Filters;

namespace TorneTra.FilterItems
{
    public interface IFilterItem
    {
        IFilter CreateFilter();
    }
}
