using System.Drawing;
using System.Drawing.Imaging;
using TorneTra.FilterItems;

namespace TorneTra.Utilities
{
    public class BitmapMultipageUtilities
    {
        /// <summary>
        /// pageNumber is 1-based, and 0 means the image as given; single-page input is returned as
        /// it is, not copied.
        /// </summary>
        public static Bitmap GetSpecificPage(Bitmap bitmap, int pageNumber)
        {
            if (bitmap.GetFrameCount(FrameDimension.Page) < 2 || pageNumber == 0)
            {
                return bitmap;
            }
            // This changes the active frame of the caller's bitmap as a side effect.
            bitmap.SelectActiveFrame(FrameDimension.Page, pageNumber - 1);
            // The copy holds only the selected frame, so it no longer depends on the source's
            // active frame.
            return new Bitmap(bitmap);
        }

        /// <summary>
        /// Returns the number of pages in the specified image file.
		/// </summary>
		/// <param name="image">Image object.</param>
		/// <param name="dispose">
		/// Pass TRUE to dispose the image upon function completion.
		/// This prevents locking of the file being read once the function
		/// returns.
		/// </param>
		/// <returns>Number of pages in the image.</returns>
		private static int GetPageCount(Image image, bool dispose)
		{
			// Only the first frame dimension is counted, which may be pages or time depending on
			// the file.
			FrameDimension fd = new FrameDimension(image.FrameDimensionsList[0]);

			// Number of pages.
			int count = image.GetFrameCount(fd);

			// Dispose the image if requested.  This applies when processing fax
			// images.
			if (dispose) image.Dispose();

			return count;
		} // end method

    }
}
