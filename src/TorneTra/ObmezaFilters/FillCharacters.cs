using System.Drawing;
using System.Drawing.Imaging;
using AForge.Imaging;
using AForge.Imaging.Filters;

namespace TorneTra.ObmezaFilters
{
    /// <summary>
    /// Filtro para tratar caracteres desiguales. Restaura a color negro una serie de puntos de la imagen
    /// para unir caracteres cortados.
    /// Utiliza como criterio de decisión el color negro de los puntos de la vecindad
    /// </summary>
    
    public class FillCharacters : AForge.Imaging.Filters.IFilter
    {

        /// <summary>
        /// Indica si tiene que comprobar uno u dos puntos a ambos lados en el proceso de filtrado
        /// </summary>
        public byte NeighborsToCheck = 1;

        public FillCharacters()
        {

        }

        public FillCharacters(byte neighborsToCheck)
        {
            this.NeighborsToCheck = neighborsToCheck;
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

        public Bitmap Apply(Bitmap image) {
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

        /// <summary>
        /// Works on 8bpp bytes only: a pixel becomes black (0) when it has black on both sides
        /// horizontally or vertically. It never turns black pixels white.
        /// </summary>
        unsafe public void Apply(UnmanagedImage sourceImage, UnmanagedImage destinationImage)
        {
            //hacemos una copia idéntica de la imagen origen en la imagen destino
            sourceImage.Copy(destinationImage);

            // source and destination base pointers
            byte* src = (byte*)sourceImage.ImageData.ToPointer();
            byte* dst = (byte*)destinationImage.ImageData.ToPointer();

            //element offset inside the scanline
            int offset = sourceImage.Stride;

            //start one neightboor after
            byte* srcBase = src + NeighborsToCheck * offset;
            byte* dstBase = dst + NeighborsToCheck* offset;

            // para optimizar se  usan punteros y no se indexa la imagen aquí.
            //En la vecindad sólo se intentará arreglar si el punto anterior y el posterior por la izqda y la dcha son negros

        for (int y = NeighborsToCheck; y < sourceImage.Height - NeighborsToCheck; y++)
            {
                byte* srcLine = srcBase + NeighborsToCheck;
                byte* dstLine = dstBase + NeighborsToCheck;

                // Values are read only from the source, so pixels filled in this pass do not
                // trigger more fills in the same pass.
                for (int x = NeighborsToCheck; x < (sourceImage.Width - NeighborsToCheck); x++, srcLine++, dstLine++)
                {
                    switch (this.NeighborsToCheck)
                    {
                        //Según se haya  seleccionado filtrado para 1 o dos  puntos a cada lado realiza unas operaciones u otras
                        //en el case 1 se comprueba el color del punto de enfrente (por la izqda y la dcha) y el del de atrás (por la izqda y la dcha)
                        //en el case 2 se comprueba la del del punto de enfrente (por la izqda y la dcha) y la del de atrás (por la izqda y la dcha)
                        //también los del de dos puntos antes y dos puntos después

                        case 1:
                            // For one neighbour, a gap of one pixel between two black pixels,
                            // left-right or above-below, is filled.
                            if ((srcLine[-1] == 0) && (srcLine[1] == 0))
                            {
                                *dstLine = 0;
                            }
                            else
                            {
                                if ((srcLine[-offset] == 0) && (srcLine[offset] == 0))
                                {
                                    *dstLine = 0;
                                }
                                else
                                {
                                    *dstLine = *srcLine;
                                }
                            }
                            break;


                        case 2:
                            // For two neighbours, gaps up to two pixels wide are filled, for
                            // example black, white, white, black across a row.
                            if ((srcLine[-1] == 0 || srcLine[-2] == 0) && (srcLine[1] == 0 || srcLine[2] == 0))
                            {
                                *dstLine = 0;
                            }
                            else
                            {
                                if ((srcLine[-offset] == 0 || srcLine[-2 * offset] == 0) && (srcLine[offset] == 0 || srcLine[2 * offset] == 0))
                                {
                                    *dstLine = 0;
                                }
                                else
                                {
                                    *dstLine = *srcLine;
                                }
                            }
                            break;


                        default:

                            // For three or more neighbours the loops check distances 1 to N-1, not
                            // N, so N=3 reaches only 2 pixels each way.
                            bool frontValid = false, backValid = false;

                            //comprueba horizontalmente por la izqda
                            for (int i = 1; i < NeighborsToCheck; i++)
                            {
                                if (srcLine[-i] == 0)
                                {
                                    frontValid = true;
                                    break;
                                }

                            }

                            //comprueba horizontalmente por la dcha
                            for (int i = 1; i < NeighborsToCheck; i++)
                            {
                                if (srcLine[i] == 0)
                                {
                                    backValid = true;
                                    break;
                                }
                            }

                            //si hay negro a ambos lados en horizontal se pinta a negro
                            if (frontValid && backValid)
                            {
                                *dstLine = 0;
                                // This break leaves the switch and goes on to the next pixel.
                                break;
                            }

                            bool topValid = false, bottomValid = false;

                            //comprueba verticalmente por arriba
                            for (int i = 1; i < NeighborsToCheck; i++)
                            {
                                if (srcLine[-i * offset] == 0)
                                {
                                    topValid = true;
                                    break;
                                }
                            }

                            //comprueba verticalmente por abajo
                            for (int i = 1; i < NeighborsToCheck; i++)
                            {
                                if (srcLine[i * offset] == 0)
                                {
                                    bottomValid = true;
                                    break;
                                }
                            }

                            //si hay negro arriba y abajo se pinta a negro
                            if (topValid && bottomValid)
                            {
                                *dstLine = 0;
                            }
                            else
                            {
                                //coge el color original que tenía
                                *dstLine = *srcLine;
                            }


                            break;

                    }
                }
                srcBase += offset;
                dstBase += offset;
            }
        }

   
    }
}
