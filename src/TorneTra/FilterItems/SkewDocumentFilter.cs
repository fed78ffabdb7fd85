/*
 * Straightens a scanned page by measuring its text skew with AForge's DocumentSkewChecker and
 * rotating the image by the negated angle, so the rotation undoes the measured tilt. The Bitmap
 * and BitmapData overloads wrap the input in an UnmanagedImage, run the unmanaged overload and
 * copy the result back to a managed Bitmap, disposing both intermediate images on the way out.
 */
using System.Drawing;
using System.Drawing.Imaging;
using AForge.Imaging;
using AForge.Imaging.Filters;

namespace TorneTra.FilterItems
{
    public class SkewDocumentFilter : IFilter
    {
        /// <summary>
        /// A single checker instance serves every Apply call on this filter.
        /// </summary>
        DocumentSkewChecker _documentSkewChecker = new DocumentSkewChecker();

        public UnmanagedImage Apply(UnmanagedImage image)
        {
            // create rotation filter
            RotateBilinear rotationFilter = new RotateBilinear(-_documentSkewChecker.GetSkewAngle(image));
            // Corners uncovered by the rotation are painted white.
            rotationFilter.FillColor = Color.White;
            // rotate image applying the filter
            return rotationFilter.Apply(image);
        }

        public Bitmap Apply(Bitmap image)
        {
            using (UnmanagedImage source = UnmanagedImage.FromManagedImage(image))
            {

                using (UnmanagedImage result = Apply(source))
                {
                    return result.ToManagedImage();
                }
            }
        }

        public Bitmap Apply(BitmapData imageData)
        {
            using (UnmanagedImage source = UnmanagedImage.FromManagedImage(imageData))
            {
                using (UnmanagedImage result = Apply(source))
                {
                    return result.ToManagedImage();
                }
            }
        }

        public void Apply(UnmanagedImage sourceImage, UnmanagedImage destinationImage)
        {
        }

        public override string ToString()
        {
            return "SkewDocument";
        }

    }
}
