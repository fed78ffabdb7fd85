// Stand-in for AForge.Imaging.Filters (not served by NuGet): the filters TorneTra calls, working on 8 bpp grayscale.
using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace AForge.Imaging.Filters
{
    public interface IFilter
    {
        UnmanagedImage Apply(UnmanagedImage image);
        Bitmap Apply(Bitmap image);
        Bitmap Apply(BitmapData imageData);
        void Apply(UnmanagedImage sourceImage, UnmanagedImage destinationImage);
    }

    /// <summary>Filters that build a new 8 bpp image from the pixels of the source one.</summary>
    public abstract class BaseGrayFilter : IFilter
    {
        protected abstract byte[] Process(byte[] src, int width, int height, out int newWidth, out int newHeight);

        public virtual UnmanagedImage Apply(UnmanagedImage image)
        {
            byte[] result = Process(image.GetGrayPixels(), image.Width, image.Height, out int w, out int h);
            return UnmanagedImage.FromGrayPixels(result, w, h);
        }

        public Bitmap Apply(Bitmap image)
        {
            using (UnmanagedImage source = UnmanagedImage.FromManagedImage(image))
            using (UnmanagedImage result = Apply(source))
                return result.ToManagedImage();
        }

        public Bitmap Apply(BitmapData imageData)
        {
            using (UnmanagedImage source = UnmanagedImage.FromManagedImage(imageData))
            using (UnmanagedImage result = Apply(source))
                return result.ToManagedImage();
        }

        public void Apply(UnmanagedImage sourceImage, UnmanagedImage destinationImage)
        {
            using (UnmanagedImage result = Apply(sourceImage))
                result.Copy(destinationImage);
        }
    }

    /// <summary>Same size, each pixel computed from the source pixel alone.</summary>
    public abstract class BasePointFilter : BaseGrayFilter
    {
        protected abstract byte Map(byte value);

        protected override byte[] Process(byte[] src, int width, int height, out int newWidth, out int newHeight)
        {
            newWidth = width; newHeight = height;
            byte[] dst = new byte[src.Length];
            for (int i = 0; i < src.Length; i++) dst[i] = Map(src[i]);
            return dst;
        }
    }

    /// <summary>Colour (24/32 bpp) to 8 bpp gray with given weights; 8 bpp images are copied.</summary>
    public class Grayscale : BaseGrayFilter
    {
        public static class CommonAlgorithms
        {
            public static readonly Grayscale BT709 = new Grayscale(0.2125, 0.7154, 0.0721);
        }

        public readonly double RedCoefficient, GreenCoefficient, BlueCoefficient;

        public Grayscale(double cr, double cg, double cb)
        {
            RedCoefficient = cr; GreenCoefficient = cg; BlueCoefficient = cb;
        }

        public override UnmanagedImage Apply(UnmanagedImage image)
        {
            // 8 bpp input is cloned in this stub, while AForge's Grayscale rejects it with
            // UnsupportedImageFormatException; 48 and 64 bpp, which AForge accepts, throw here.
            if (image.PixelFormat == PixelFormat.Format8bppIndexed) return image.Clone();
            int pixelSize = System.Drawing.Image.GetPixelFormatSize(image.PixelFormat) / 8;
            if (pixelSize != 3 && pixelSize != 4)
                throw new UnsupportedImageFormatException("Source pixel format is not supported by the filter.");
            byte[] row = new byte[image.Stride], dst = new byte[image.Width * image.Height];
            for (int y = 0; y < image.Height; y++)
            {
                System.Runtime.InteropServices.Marshal.Copy(image.ImageData + y * image.Stride, row, 0, image.Stride);
                for (int x = 0; x < image.Width; x++)
                {
                    int p = x * pixelSize;
                    dst[y * image.Width + x] = (byte)(RedCoefficient * row[p + RGB.R] + GreenCoefficient * row[p + RGB.G] + BlueCoefficient * row[p + RGB.B]);
                }
            }
            return UnmanagedImage.FromGrayPixels(dst, image.Width, image.Height);
        }

        protected override byte[] Process(byte[] src, int width, int height, out int newWidth, out int newHeight)
        {
            newWidth = width; newHeight = height;
            return (byte[])src.Clone();
        }
    }

    /// <summary>Pixels at or above the level become white, the rest black.</summary>
    public class Threshold : BasePointFilter
    {
        public int ThresholdValue { get; set; }
        public Threshold() : this(128) { }
        public Threshold(int threshold) { ThresholdValue = threshold; }
        protected override byte Map(byte value) { return value >= ThresholdValue ? (byte)255 : (byte)0; }
    }

    public class Invert : BasePointFilter
    {
        protected override byte Map(byte value) { return (byte)(255 - value); }
    }

    /// <summary>3x3 neighbourhood filters (morphology, convolution); neighbours outside the image are skipped.</summary>
    public abstract class BaseNeighbourhoodFilter : BaseGrayFilter
    {
        protected abstract byte Compute(byte[] src, int width, int height, int x, int y);

        protected override byte[] Process(byte[] src, int width, int height, out int newWidth, out int newHeight)
        {
            newWidth = width; newHeight = height;
            byte[] dst = new byte[src.Length];
            for (int y = 0; y < height; y++)
                for (int x = 0; x < width; x++)
                    dst[y * width + x] = Compute(src, width, height, x, y);
            return dst;
        }
    }

    /// <summary>Each pixel takes the maximum of its 3x3 neighbourhood.</summary>
    public class Dilatation : BaseNeighbourhoodFilter
    {
        protected override byte Compute(byte[] src, int width, int height, int x, int y)
        {
            byte max = 0;
            for (int j = Math.Max(0, y - 1); j <= Math.Min(height - 1, y + 1); j++)
                for (int i = Math.Max(0, x - 1); i <= Math.Min(width - 1, x + 1); i++)
                    if (src[j * width + i] > max) max = src[j * width + i];
            return max;
        }
    }

    /// <summary>Each pixel takes the minimum of its 3x3 neighbourhood.</summary>
    public class Erosion : BaseNeighbourhoodFilter
    {
        protected override byte Compute(byte[] src, int width, int height, int x, int y)
        {
            byte min = 255;
            for (int j = Math.Max(0, y - 1); j <= Math.Min(height - 1, y + 1); j++)
                for (int i = Math.Max(0, x - 1); i <= Math.Min(width - 1, x + 1); i++)
                    if (src[j * width + i] < min) min = src[j * width + i];
            return min;
        }
    }

    /// <summary>Convolution with the kernel 0 -1 0 / -1 5 -1 / 0 -1 0.</summary>
    public class Sharpen : BaseNeighbourhoodFilter
    {
        protected override byte Compute(byte[] src, int width, int height, int x, int y)
        {
            int sum = 5 * src[y * width + x];
            if (x > 0) sum -= src[y * width + x - 1];
            if (x < width - 1) sum -= src[y * width + x + 1];
            if (y > 0) sum -= src[(y - 1) * width + x];
            if (y < height - 1) sum -= src[(y + 1) * width + x];
            return (byte)Math.Max(0, Math.Min(255, sum));
        }
    }

    /// <summary>
    /// Hit-and-miss on binary images: the structuring element holds 1 (foreground), 0 (background)
    /// and any other value (don't care).
    /// </summary>
    public class HitAndMiss : BaseNeighbourhoodFilter
    {
        public enum Modes { HitAndMiss = 0, Thinning = 1, Thickening = 2 }

        private readonly short[,] se;
        public Modes Mode { get; set; }

        public HitAndMiss(short[,] se) : this(se, Modes.HitAndMiss) { }
        /// <summary>
        /// This stub accepts any array, whereas AForge's HitAndMiss throws ArgumentException unless
        /// the structuring element is square with an odd size.
        /// </summary>
        public HitAndMiss(short[,] se, Modes mode) { this.se = se; Mode = mode; }

        protected override byte Compute(byte[] src, int width, int height, int x, int y)
        {
            int r = se.GetLength(0) / 2;
            bool match = true;
            for (int j = 0; j < se.GetLength(0) && match; j++)
                for (int i = 0; i < se.GetLength(1) && match; i++)
                {
                    int sx = x + i - r, sy = y + j - r;
                    if (sx < 0 || sy < 0 || sx >= width || sy >= height || (se[j, i] != 0 && se[j, i] != 1)) continue;
                    match = src[sy * width + sx] == (se[j, i] == 1 ? 255 : 0);
                }
            byte value = src[y * width + x];
            switch (Mode)
            {
                case Modes.Thinning: return match ? (byte)0 : value;
                case Modes.Thickening: return match ? (byte)255 : value;
                default: return match ? (byte)255 : (byte)0;
            }
        }
    }

    /// <summary>Rotates counter-clockwise by Angle degrees with bilinear interpolation; the image grows to hold the whole.</summary>
    public class RotateBilinear : BaseGrayFilter
    {
        public double Angle { get; set; }
        public bool KeepSize { get; set; }
        public Color FillColor { get; set; } = Color.Black;

        public RotateBilinear(double angle) : this(angle, false) { }
        public RotateBilinear(double angle, bool keepSize) { Angle = angle; KeepSize = keepSize; }

        protected override byte[] Process(byte[] src, int width, int height, out int newWidth, out int newHeight)
        {
            double rad = Angle * Math.PI / 180, cos = Math.Cos(rad), sin = Math.Sin(rad);
            newWidth = KeepSize ? width : (int)Math.Round(Math.Abs(width * cos) + Math.Abs(height * sin));
            newHeight = KeepSize ? height : (int)Math.Round(Math.Abs(width * sin) + Math.Abs(height * cos));
            byte fill = (byte)(0.2125 * FillColor.R + 0.7154 * FillColor.G + 0.0721 * FillColor.B);
            double cx = (width - 1) / 2.0, cy = (height - 1) / 2.0, ncx = (newWidth - 1) / 2.0, ncy = (newHeight - 1) / 2.0;
            byte[] dst = new byte[newWidth * newHeight];
            for (int y = 0; y < newHeight; y++)
                for (int x = 0; x < newWidth; x++)
                {
                    double dx = x - ncx, dy = y - ncy;
                    double sx = dx * cos - dy * sin + cx, sy = dx * sin + dy * cos + cy;
                    int x0 = (int)Math.Floor(sx), y0 = (int)Math.Floor(sy);
                    if (x0 < 0 || y0 < 0 || x0 >= width || y0 >= height) { dst[y * newWidth + x] = fill; continue; }
                    int x1 = Math.Min(x0 + 1, width - 1), y1 = Math.Min(y0 + 1, height - 1);
                    double fx = sx - x0, fy = sy - y0;
                    double top = src[y0 * width + x0] * (1 - fx) + src[y0 * width + x1] * fx;
                    double bottom = src[y1 * width + x0] * (1 - fx) + src[y1 * width + x1] * fx;
                    dst[y * newWidth + x] = (byte)(top * (1 - fy) + bottom * fy);
                }
            return dst;
        }
    }
}
