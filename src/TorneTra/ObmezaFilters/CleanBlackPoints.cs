/*
 * Removes small dark specks from an image. The source is first copied into the destination. A
 * greyscale version is then thresholded and inverted so that dark pixels become foreground, and
 * AForge's BlobCounter finds the connected dark regions. Each region whose bounding box
 * SizeEvaluator does not keep has its own pixels painted white in the destination. Larger regions
 * and every other pixel keep their source values.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using AForge.Imaging;
using AForge.Imaging.Filters;

namespace TorneTra.ObmezaFilters
{
    /// <summary>
    /// Filtro para eliminar puntos o líneas negras de menos de un tamaño determinado.
    /// Los criterios de detección se pueden ajustar pasándolos en los parámetros Threshold y SizeEvaluator
    /// </summary>
    public class CleanBlackPoints : IFilter
    {

        /// <summary>
        /// Grey levels below this become black in the threshold step and so count as speck
        /// candidates; at 128, a level of 127 is a candidate and 128 is not.
        /// </summary>
        public byte Threshold = 128;

        /// <summary>
        /// Returns true to keep a blob, given its bounding-box width and height. Example: a 3x12
        /// line is kept because one side is at least 10, a 6x6 dot is kept because both sides are
        /// at least 5, and a 4x8 mark is erased.
        /// </summary>
        public Func<int, int, bool> SizeEvaluator = (w, h) =>
          {
              if ((w >= 10) || (h >= 10))
                  return true;
              if ((w >= 5) && (h >= 5))
                  return true;

              return false;
          };
        

        public CleanBlackPoints()
        {

        }

        public CleanBlackPoints(byte threshold, Func<int, int, bool> fSizeEvaluator)
        {
            this.Threshold = threshold;
            this.SizeEvaluator = fSizeEvaluator;
        }


        public UnmanagedImage Apply(UnmanagedImage image)
        {
            // create new destination image
            UnmanagedImage destImage = UnmanagedImage.Create(image.Width,
                                                      image.Height, image.PixelFormat);

            // process the filter 
            Apply(image, destImage);


            return destImage;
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

        public Bitmap Apply(Bitmap image)
        {
            using (UnmanagedImage source = UnmanagedImage.FromManagedImage(image))
            {
                using (UnmanagedImage result = Apply(source))
                {
                    Bitmap resultImage = result.ToManagedImage();
                    resultImage.SetResolution(image.HorizontalResolution,
                                      image.VerticalResolution);
                    return resultImage;
                }
            }
        }
        unsafe public void Apply(UnmanagedImage sourceImage, UnmanagedImage destinationImage)
        {
            UnmanagedImage tempImage = null;

            // The formats must match because the copy and the blob painting use one pixel size for
            // both images.
            if (sourceImage.PixelFormat != destinationImage.PixelFormat)
            {
                throw new Exception("source and destination PixelFormat does not match");
            }

            int pixelSize = System.Drawing.Image.GetPixelFormatSize(destinationImage.PixelFormat) / 8;

            UnmanagedImage thresholdImage, invertImage;

            
            byte* threshSrc = (byte*)sourceImage.ImageData.ToPointer();
            byte* threshDst = (byte*)destinationImage.ImageData.ToPointer();
            // Copies the source into the destination row by row and skips each row's padding. The
            // same skip is applied to both pointers, so the destination stride has to equal the
            // source stride.
            int rowBytes = sourceImage.Width * pixelSize;
            int offset = sourceImage.Stride - rowBytes;
            int y = 0;
            for (; y < sourceImage.Height; y++)
            {
                int x = 0;
                while (x < rowBytes)
                {
                    *threshDst = *threshSrc;
                    ++x;
                    ++threshSrc;
                    ++threshDst;
                }
                threshSrc += offset;
                threshDst += offset;
            }
            


            //Primero se umbraliza
            if (sourceImage.PixelFormat == PixelFormat.Format8bppIndexed)
            {
                // 8-bit input is cloned so that disposing tempImage at the end leaves the caller's
                // source alone.
                tempImage = sourceImage.Clone();
            }
            else
            {
                // Colour input is reduced to 8-bit grey with BT709 weights before thresholding.
                Grayscale filterBW = Grayscale.CommonAlgorithms.BT709;
                tempImage = filterBW.Apply(sourceImage);
            }


            
            Threshold filtroThreshold = new Threshold(Convert.ToInt32(this.Threshold));
            thresholdImage = filtroThreshold.Apply(tempImage);
            // Inverting makes dark pixels non-zero, which is what BlobCounter treats as object
            // pixels.
            invertImage = new Invert().Apply(thresholdImage);


            //Hay que Invertir imagen umbralizada
            BlobCounterBase blobCounter = new BlobCounter(invertImage);
            // With false, each blob image is cropped to its bounding rectangle, so b.Image is
            // indexed from the rectangle's top-left corner.
            Blob[] blobs = blobCounter.GetObjects(invertImage, false);


            // Selects the blobs SizeEvaluator rejects; these are the ones erased.
            var blobsFiltrados = from f in blobs
                                 where !this.SizeEvaluator(f.Rectangle.Width, f.Rectangle.Height)
                                 select f;


            foreach (Blob b in blobsFiltrados)
            {
                // b.Image is an 8-bit mask whose non-zero bytes mark the blob's own pixels;
                // destDst points at the rectangle's top-left in the destination.
                byte* blobSrc = (byte*)b.Image.ImageData.ToPointer();
                byte* destDst = ((byte*)destinationImage.ImageData.ToPointer()) +
                               (b.Rectangle.Top * destinationImage.Stride) +
                               (b.Rectangle.Left * pixelSize);

                for (int blobY = 0; blobY < b.Image.Height; blobY++)
                {
                    byte* blobSrcTemp = blobSrc;
                    byte* destDstTemp = destDst;

                    // The mask advances one byte per pixel while the destination advances by its
                    // own pixel size.
                    for (int blobX = 0; blobX < b.Image.Width; blobX++, blobSrcTemp++, destDstTemp += pixelSize)
                    {
                        // Only the blob's own pixels are whitened, not its whole bounding box, so
                        // other strokes inside the box are kept.
                        if (*blobSrcTemp != 0)
                        {
                            // Formats not listed here leave the pixel unchanged.
                            switch (destinationImage.PixelFormat)
                            {
                                case PixelFormat.Format8bppIndexed:
                                    *destDstTemp = 255;
                                    break;

                                case PixelFormat.Format24bppRgb:
                                    destDstTemp[RGB.R] = 255;
                                    destDstTemp[RGB.G] = 255;
                                    destDstTemp[RGB.B] = 255;
                                    break;

                                case PixelFormat.Format32bppArgb:
                                    destDstTemp[RGB.R] = 255;
                                    destDstTemp[RGB.G] = 255;
                                    destDstTemp[RGB.B] = 255;
                                    destDstTemp[RGB.A] = 0;
                                    break;
                            }
                        }
                    }
                    blobSrc += b.Image.Stride;
                    destDst += destinationImage.Stride;
                }
            }
            // Releases the three intermediate images; the destination stays with the caller.
            invertImage.Dispose();
            thresholdImage.Dispose();
            tempImage.Dispose();
        }
    }
}
