/*
 * Builds an AForge Threshold filter from a byte cutoff, default 128, widened to int for its
 * constructor.
 */
using System;
using AForge.Imaging.Filters;

namespace TorneTra.FilterItems
{
    public class ThresholdFilterItem : IFilterItem
    {
        public byte Threshold = 128;

        public IFilter CreateFilter()
        {
            return new Threshold(Convert.ToInt32(Threshold));
        }

        public override string ToString()
        {
            return "Threshold";
        }
    }
}
