/*
 * Keeps a neighbour count, builds a FillCharacters filter from it on request, and shows the count
 * in its display text.
 */
using AForge.Imaging.Filters;
using TorneTra.ObmezaFilters;

namespace TorneTra.FilterItems
{
    public class FillCharactersFilterItem : IFilterItem
    {
        /// <summary>
        /// Passed as is to FillCharacters, which skips this many pixels at each edge; 1 and 2 get
        /// fixed checks, larger values a general loop.
        /// </summary>
        public byte NeighborsToCheck = 1;

        public FillCharactersFilterItem()
		{
            
		}

        public FillCharactersFilterItem(byte neighborsToCheck)
        {
            this.NeighborsToCheck = neighborsToCheck;
        }

        public IFilter CreateFilter()
        {
            return new FillCharacters(NeighborsToCheck);
        }

        public override string ToString()
        {
            return string.Format("Rellenar caracteres {0}", this.NeighborsToCheck);
        }
    }
}
