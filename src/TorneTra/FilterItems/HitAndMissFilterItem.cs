using AForge.Imaging.Filters;

namespace TorneTra.FilterItems
{
    /// <summary>
    /// Hit-and-Miss Filter is a binary filter intended for processing of binary and grayscale images. Hit and Miss filter is morphological operation, which requires special structuring element. It has 3 states: 1 (foreground), 0 (background), 2(do not care). Using state 2 it is possible to build flexible structuring elements for many morphological operations.
    /// </summary>
    public class HitAndMissFilterItem : IFilterItem
    {
        public short[,] Se
        {
            get;
            set;
        }

        public AForge.Imaging.Filters.HitAndMiss.Modes Mode
        {
            get;
            set;
        }

        public HitAndMissFilterItem()
        {
            // The default is a solid 3x3 of foreground, which matches only pixels whose whole
            // neighbourhood is foreground.
            Se = new short[,]{  {1, 1, 1},
                                        {1, 1, 1},
                                        {1, 1, 1}};
            Mode = HitAndMiss.Modes.HitAndMiss;
        }


        public HitAndMissFilterItem(short[,] se, AForge.Imaging.Filters.HitAndMiss.Modes mode)
        {
            Se = se;
            Mode = mode;
        }

        public IFilter CreateFilter()
        {
            // The array is passed by reference, so later changes to Se reach filters already
            // created.
            return new HitAndMiss(Se, Mode);
        }

        public override string ToString()
        {
            return "Hit and miss";
        }

        
    }
}
