/*
 * Pads an image with a solid-colour margin whose width is set separately for each side. The
 * unmanaged Apply allocates a new image the size of the source plus the four margins and passes
 * both images to the two-image Apply. That method paints the top and bottom bands across the full
 * width, then the left and right strips on the rows between them, and finally copies the source
 * pixels into the interior. The Bitmap and BitmapData overloads convert to UnmanagedImage, run
 * that path and convert back.
 */
using System.Collections.Generic;
using System.Drawing;
using AForge.Imaging;
using AForge.Imaging.Filters;
using System.Drawing.Imaging;

namespace TorneTra.ObmezaFilters
{
    /// <summary>
    /// AForge.net no ofrece un filtro para AÑADIR bordes a una imagen.
    /// Este filtro simula un filtro que añade bordes (indicar longitud en píxels de cada  uno de los cuatro bordes)
    /// de un color pasado por parámetro.
    /// </summary>
    public class AddBorderFilter : IFilter
    {
        //permite definir el grosor de cada borde en píxels y el color  del borde
        //si los bordes se dejan sin inicializar el filtro funciona con valores por defecto
        protected int _leftBorder = 15;
        /// <summary>
        /// With the parameterless constructor each margin is 15 pixels wide and the colour is
        /// white.
        /// </summary>
        protected int _rightBorder = 15;
        protected int _topBorder = 15;
        protected int _bottomBorder = 15;
        protected Color _borderColor = Color.White;

        public AddBorderFilter()
        {
        }


        /// <summary>
        /// Argument order is left, right, top, bottom, not clockwise; AddBorderFilterItem passes
        /// its values in this order.
        /// </summary>
        public AddBorderFilter(int leftBorder, int rightBorder, int topBorder, int bottomBorder, Color borderColor)
        {
            _leftBorder = leftBorder;
            _rightBorder = rightBorder;
            _topBorder = topBorder;
            _bottomBorder = bottomBorder;
            _borderColor = borderColor;
        }


        public UnmanagedImage Apply(UnmanagedImage image)
        {

            // Example: a 100x50 source with the default 15-pixel margins gives a 130x80
            // destination in the same pixel format.
            UnmanagedImage dstImage = UnmanagedImage.Create(image.Width + _leftBorder + _rightBorder, image.Height + _topBorder + _bottomBorder, image.PixelFormat);
            
            // process the filter
            Apply(image, dstImage);
            // The caller owns the returned image and must dispose it.
            return dstImage;
            
        }

        /// <summary>
        /// Source and intermediate result are both disposed on exit, so only the managed copy
        /// survives; unlike the Bitmap overload, the resolution is not carried over.
        /// </summary>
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
                    // Keeps the output at the source image's DPI.
                    resultImage.SetResolution(image.HorizontalResolution,
                                      image.VerticalResolution);
                    return resultImage;
                }
            }
        }


        /// <summary>
        /// The destination must be at least the source width plus the left and right margins wide
        /// and the source height plus the top and bottom margins tall, in the source's pixel
        /// format, because every offset here is derived from those sizes. Border painting throws
        /// UnsupportedImageFormatException for any format other than 24-bit RGB, 32-bit RGB or
        /// 8-bit indexed, as soon as it reaches a margin pixel.
        /// </summary>
        unsafe public void Apply(UnmanagedImage sourceImage, UnmanagedImage destinationImage)
        {
            // get pixel size
            PixelFormat pixelFormat = sourceImage.PixelFormat;
            // Bytes per pixel: 1, 3 or 4 for the formats handled below.
            int pixelSize = System.Drawing.Image.GetPixelFormatSize(sourceImage.PixelFormat) / 8;

            // Both pointers start at the first byte of row 0; the added term is always zero.
            byte* src = (byte*)sourceImage.ImageData.ToPointer() + ((0) * pixelSize);
            byte* dst = (byte*)destinationImage.ImageData.ToPointer() + ((0) * pixelSize);
            byte* srcBase = src;
            byte* dstBase = dst;
            int srcStride = sourceImage.Stride;
            int dstStride = destinationImage.Stride;
            int srcW = sourceImage.Width;
            int srcH = sourceImage.Height;
            int dstW = destinationImage.Width;
            int dstH = destinationImage.Height;
            byte borderR = _borderColor.R;
            byte borderG = _borderColor.G;
            byte borderB = _borderColor.B;
            byte borderA = _borderColor.A;
            // For 8-bit indexed output the red component is written as the pixel byte, e.g. 255
            // for white.
            byte pixelShade = _borderColor.R;

            //Primero se añaden los bordes superior e inferior de la imagen
            KeyValuePair<int, int>[] topSquareData = new KeyValuePair<int, int>[] {
                new KeyValuePair<int, int>(0, _topBorder), 
                new KeyValuePair<int, int>(dstH - _bottomBorder, dstH) };
            // The two bands are rows [0, top) and [dstH - bottom, dstH), each filled across the
            // full destination width, so the corners are painted here. With the defaults on a
            // 130x80 destination these are rows 0-14 and 65-79.
            foreach (KeyValuePair<int, int> myData in topSquareData)
            {
                // Jumps to the band's first row; the per-row stride step below then walks down the
                // band.
                dst = dstBase + myData.Key * dstStride;                
                for (int i = myData.Key; i < myData.Value; i++)
                {
                    byte* dstTemp = dst;

                    // RGB.R, RGB.G and RGB.B are AForge's byte offsets within a pixel, stored blue
                    // first in memory.
                    for (int j = 0; j < dstW; j++, dstTemp += pixelSize) {
                        //switch based on pixel format
                        switch (pixelFormat)
                        {
                            case PixelFormat.Format24bppRgb:
                                dstTemp[RGB.R] = borderR;
                                dstTemp[RGB.G] = borderG;
                                dstTemp[RGB.B] = borderB;
                                break;

                            // Format32bppRgb also receives the colour's alpha in the fourth byte.
                            case PixelFormat.Format32bppRgb:
                                dstTemp[RGB.R] = borderR;
                                dstTemp[RGB.G] = borderG;
                                dstTemp[RGB.B] = borderB;
                                dstTemp[RGB.A] = borderA;
                                break;

                            case PixelFormat.Format8bppIndexed:
                                *dstTemp = pixelShade;
                                break;

                            default:
                                throw new UnsupportedImageFormatException("Can not create image with specified pixel format.");
                        }
                    }
                    dst += dstStride;
                }                
            }

            // The side strips cover only rows [top, dstH - bottom), which are the rows the bands
            // left unpainted.
            dst = dstBase + (_topBorder) * dstStride;

            //Después se añaden los bordes de los lados izquierdo y derecho de la imagen            
            for (int i = _topBorder; i < dstH - _bottomBorder; i++)
            {
                //Aquí se añaden los bordes izquierdos
                byte* dstTemp = dst;

                // Left strip: the first left-margin pixels of each middle row.
                for (int j = 0; j < _leftBorder; j++, dstTemp += pixelSize)
                {
                    //switch based on pixel format
                    switch (pixelFormat)
                    {
                        case PixelFormat.Format24bppRgb:
                            dstTemp[RGB.R] = borderR;
                            dstTemp[RGB.G] = borderG;
                            dstTemp[RGB.B] = borderB;
                            break;

                        case PixelFormat.Format32bppRgb:
                            dstTemp[RGB.R] = borderR;
                            dstTemp[RGB.G] = borderG;
                            dstTemp[RGB.B] = borderB;
                            dstTemp[RGB.A] = borderA;
                            break;

                        case PixelFormat.Format8bppIndexed:
                            *dstTemp = pixelShade;
                            break;

                        default:
                            throw new UnsupportedImageFormatException("Can not create image with specified pixel format.");
                    }
                }

                //Aquí se añaden los bordes derechos
                dstTemp = dst + ((_leftBorder + srcW) * pixelSize);

                // The right strip starts after the left margin plus the source width. Example: a
                // 100-wide source with 15-pixel margins paints columns 115-129 of a 130-wide row.
                for (int j = _leftBorder + srcW; j < dstW; j++, dstTemp += pixelSize)
                {
                    //switch based on pixel format
                    switch (pixelFormat)
                    {
                        case PixelFormat.Format24bppRgb:
                            dstTemp[RGB.R] = borderR;
                            dstTemp[RGB.G] = borderG;
                            dstTemp[RGB.B] = borderB;
                            break;

                        case PixelFormat.Format32bppRgb:
                            dstTemp[RGB.R] = borderR;
                            dstTemp[RGB.G] = borderG;
                            dstTemp[RGB.B] = borderB;
                            dstTemp[RGB.A] = borderA;
                            break;

                        case PixelFormat.Format8bppIndexed:
                            *dstTemp = pixelShade;
                            break;

                        default:
                            throw new UnsupportedImageFormatException("Can not create image with specified pixel format.");
                    }
                }                
                dst += dstStride;
            }

            src = srcBase;
            // The interior starts at row top and column left, e.g. byte offset 15*dstStride + 45
            // for a 24-bit image with the default margins.
            dst = dstBase + (_topBorder) * dstStride + _leftBorder*pixelSize;
                                                                              // do the job

            for (int y = 0; y < srcH; y++) {
                byte* srcTemp = src;
                byte* dstTemp = dst;

                for (int x = 0; x < srcW; x++) {
                    // The copy switches on pixel size rather than format, so any 4-byte format
                    // copies all four bytes, alpha included.
                    switch (pixelSize) {
                        case 1:
                            *dstTemp = *srcTemp;
                            break;

                        case 3:
                            dstTemp[RGB.R] = srcTemp[RGB.R];
                            dstTemp[RGB.G] = srcTemp[RGB.G];
                            dstTemp[RGB.B] = srcTemp[RGB.B];
                            break;

                        case 4:
                            dstTemp[RGB.R] = srcTemp[RGB.R];
                            dstTemp[RGB.G] = srcTemp[RGB.G];
                            dstTemp[RGB.B] = srcTemp[RGB.B];
                            dstTemp[RGB.A] = srcTemp[RGB.A];
                            break;

                        default:
                            throw new UnsupportedImageFormatException("Color depth not supported.");
                    }
                    srcTemp += pixelSize;
                    dstTemp += pixelSize;
                }
                // Each pointer advances by its own image's stride, since row padding can differ
                // between the two widths.
                src += srcStride;
                dst += dstStride;
            }
        }

        unsafe private void Apply8bppIndexed(UnmanagedImage sourceImage, UnmanagedImage destinationImage)
        {
        }
    }
}
