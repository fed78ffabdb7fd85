/*
 * Converts a Bitmap into a new 8-bit indexed Bitmap, choosing the path by source format. 24-bit
 * images are cloned straight to 8-bit indexed and 8-bit indexed ones are simply cloned. 1-bit
 * images are expanded pixel by pixel through an AForge UnmanagedImage. Any other format is first
 * drawn onto a temporary 24-bit bitmap and then cloned. The caller owns the returned bitmap.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using AForge.Imaging;

namespace TorneTra.Utilities
{
    public class ImageUtilities
    {
        public static Bitmap ConvertTo8bppIndexed(Bitmap bmp)
        {
            Bitmap tmpIndexedImage;
            switch (bmp.PixelFormat)
            {
                case PixelFormat.Format24bppRgb:
                    tmpIndexedImage = bmp.Clone(new Rectangle(0, 0, bmp.Width, bmp.Height), PixelFormat.Format8bppIndexed);
                    break;
                case PixelFormat.Format8bppIndexed:
                    tmpIndexedImage = (Bitmap) bmp.Clone();
                    break;
                case PixelFormat.Format1bppIndexed:
                    tmpIndexedImage = Convert1bppIndexed_to_8bppIndexed(bmp);
                    break;
                default:
                    {
                        // Any other format is drawn onto a 24-bit bitmap through Graphics and then
                        // cloned to 8-bit indexed.
                        using (Bitmap tmp24 = new Bitmap(bmp.Width, bmp.Height
                                                     , PixelFormat.Format24bppRgb))
                        {
                            using (Graphics gx = Graphics.FromImage(tmp24))
                            {
                                // Drawing at the source size renders the image into 24-bit pixels
                                // ahead of the indexed clone.
                                gx.DrawImage(bmp, 0, 0, bmp.Width, bmp.Height);
                            }
                            tmpIndexedImage = tmp24.Clone(new Rectangle(0, 0, bmp.Width, bmp.Height), PixelFormat.Format8bppIndexed);
                        }
                        // Only this branch and the 1-bit path set the output DPI explicitly.
                        tmpIndexedImage.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);
                        break;
                    }
            }
            return tmpIndexedImage;
        }

        /// <summary>
        /// Maps each 1-bit pixel to 0 when its bit is clear and 255 when it is set; the source
        /// palette is never read.
        /// </summary>
        private static System.Drawing.Bitmap Convert1bppIndexed_to_8bppIndexed(System.Drawing.Bitmap bmp)
        {
            // The read-only lock is released only after the result has been built.
            System.Drawing.Imaging.BitmapData srcBitmapData = bmp.LockBits(
                                                              new System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height),
                                                              System.Drawing.Imaging.ImageLockMode.ReadOnly,
                                                              bmp.PixelFormat);

            AForge.Imaging.UnmanagedImage tmpIndexedImage = AForge.Imaging.UnmanagedImage.Create(
                                                      bmp.Width,
                                                      bmp.Height,
                                                      System.Drawing.Imaging.PixelFormat.Format8bppIndexed);


            System.IntPtr srcScan0 = srcBitmapData.Scan0;
            unsafe
            {
                byte* pSrcScan0 = (byte*)(void*)srcScan0;
                byte* pDstScan0 = (byte*)tmpIndexedImage.ImageData.ToPointer();
                for (int y = 0; y < bmp.Height; y++)
                {
                    byte* pSrcRow = pSrcScan0;
                    byte* pDstRow = pDstScan0;
                    for (int x = 0; x < bmp.Width; x++)
                    {
                        // Eight pixels are packed per byte, most significant bit first. Example: x
                        // = 10 reads byte 1 with mask 0x80 >> 2 = 0x20.
                        byte* pSrcPixel = (pSrcRow + (x >> 3)); // (x/8)
                        byte mask = (byte)(0x80 >> (x & 0x7)); // (0x80 >> (x%8))

                        if ((byte)(*pSrcPixel & mask) == (byte)0)
                        {
                            *pDstRow = (byte)0;
                        }
                        else
                        {
                            *pDstRow = (byte)255;
                        }
                        ++pDstRow;
                    }



                    // Each image advances by its own stride; a 1-bit row holds ceil(width/8) bytes
                    // plus padding.
                    pSrcScan0 += srcBitmapData.Stride;
                    pDstScan0 += tmpIndexedImage.Stride;
                }

                // The pixels are copied into a managed bitmap carrying the source DPI before the
                // source is unlocked and the unmanaged buffer freed.
                System.Drawing.Bitmap managedImage = tmpIndexedImage.ToManagedImage();
                managedImage.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);
                bmp.UnlockBits(srcBitmapData);
                tmpIndexedImage.Dispose();

                return managedImage;
            }
        }

    }
}
