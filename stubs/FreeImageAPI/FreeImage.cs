// Stand-in for the FreeImageAPI .NET wrapper: only the members that 004, 008, 044, 045, 046, 057 and 058 call,
// each a thin call into the native FreeImage library (Debian package libfreeimage3).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;

namespace FreeImageAPI
{
    public enum FREE_IMAGE_FORMAT { FIF_UNKNOWN = -1, FIF_BMP = 0, FIF_JPEG = 2, FIF_PNG = 13, FIF_TIFF = 18, FIF_GIF = 25 }

    [Flags]
    public enum FREE_IMAGE_LOAD_FLAGS { DEFAULT = 0 }

    [Flags]
    public enum FREE_IMAGE_SAVE_FLAGS { DEFAULT = 0, TIFF_CCITTFAX4 = 0x2000, TIFF_LZW = 0x4000, TIFF_JPEG = 0x8000 }

    public struct FIBITMAP
    {
        internal IntPtr data;
        public bool IsNull { get { return data == IntPtr.Zero; } }
        public static bool operator ==(FIBITMAP a, FIBITMAP b) { return a.data == b.data; }
        public static bool operator !=(FIBITMAP a, FIBITMAP b) { return a.data != b.data; }
        public override bool Equals(object obj) { return obj is FIBITMAP && ((FIBITMAP)obj).data == data; }
        public override int GetHashCode() { return data.GetHashCode(); }
    }

    public struct FIMULTIBITMAP
    {
        internal IntPtr data;
        public bool IsNull { get { return data == IntPtr.Zero; } }
    }

    public struct FIMEMORY
    {
        internal IntPtr data;
        public bool IsNull { get { return data == IntPtr.Zero; } }
    }

    /// <summary>Singleton whose creation checks that the native library loads.</summary>
    public sealed class FreeImageHelper
    {
        private static FreeImageHelper instance;
        private FreeImageHelper() { FreeImage.GetVersion(); }
        public static FreeImageHelper Instance()
        {
            if (instance == null) instance = new FreeImageHelper();
            return instance;
        }
    }

    public static class FreeImage
    {
        private const string Lib = "libfreeimage.so.3";
        // Memory that a multi-page bitmap opened from a stream reads from; closed with the bitmap.
        private static readonly Dictionary<IntPtr, IntPtr> streamMemory = new Dictionary<IntPtr, IntPtr>();

        [DllImport(Lib)] private static extern IntPtr FreeImage_GetVersion();
        [DllImport(Lib)] private static extern IntPtr FreeImage_GetCopyrightMessage();
        [DllImport(Lib)] private static extern FREE_IMAGE_FORMAT FreeImage_GetFIFFromFilename(string filename);
        [DllImport(Lib)] private static extern FREE_IMAGE_FORMAT FreeImage_GetFileType(string filename, int size);
        [DllImport(Lib)] private static extern FREE_IMAGE_FORMAT FreeImage_GetFileTypeFromMemory(IntPtr stream, int size);
        [DllImport(Lib)] private static extern int FreeImage_FIFSupportsExportBPP(FREE_IMAGE_FORMAT fif, int bpp);
        [DllImport(Lib)] private static extern IntPtr FreeImage_Load(FREE_IMAGE_FORMAT fif, string filename, int flags);
        [DllImport(Lib)] private static extern IntPtr FreeImage_LoadFromMemory(FREE_IMAGE_FORMAT fif, IntPtr stream, int flags);
        [DllImport(Lib)] private static extern int FreeImage_Save(FREE_IMAGE_FORMAT fif, IntPtr dib, string filename, int flags);
        [DllImport(Lib)] private static extern int FreeImage_SaveToMemory(FREE_IMAGE_FORMAT fif, IntPtr dib, IntPtr stream, int flags);
        [DllImport(Lib)] private static extern void FreeImage_Unload(IntPtr dib);
        [DllImport(Lib)] private static extern IntPtr FreeImage_OpenMemory(IntPtr data, uint size);
        [DllImport(Lib)] private static extern void FreeImage_CloseMemory(IntPtr stream);
        [DllImport(Lib)] private static extern int FreeImage_AcquireMemory(IntPtr stream, ref IntPtr data, ref uint size);
        [DllImport(Lib)] private static extern uint FreeImage_WriteMemory(byte[] buffer, uint size, uint count, IntPtr stream);
        [DllImport(Lib)] private static extern int FreeImage_SeekMemory(IntPtr stream, int offset, int origin);
        [DllImport(Lib)] private static extern IntPtr FreeImage_OpenMultiBitmap(FREE_IMAGE_FORMAT fif, string filename, int createNew, int readOnly, int keepCacheInMemory, int flags);
        [DllImport(Lib)] private static extern IntPtr FreeImage_LoadMultiBitmapFromMemory(FREE_IMAGE_FORMAT fif, IntPtr stream, int flags);
        [DllImport(Lib)] private static extern int FreeImage_CloseMultiBitmap(IntPtr bitmap, int flags);
        [DllImport(Lib)] private static extern int FreeImage_GetPageCount(IntPtr bitmap);
        [DllImport(Lib)] private static extern void FreeImage_AppendPage(IntPtr bitmap, IntPtr data);
        [DllImport(Lib)] private static extern void FreeImage_InsertPage(IntPtr bitmap, int page, IntPtr data);
        [DllImport(Lib)] private static extern IntPtr FreeImage_LockPage(IntPtr bitmap, int page);
        [DllImport(Lib)] private static extern void FreeImage_UnlockPage(IntPtr bitmap, IntPtr data, int changed);
        [DllImport(Lib)] private static extern uint FreeImage_GetWidth(IntPtr dib);
        [DllImport(Lib)] private static extern uint FreeImage_GetHeight(IntPtr dib);
        [DllImport(Lib)] private static extern uint FreeImage_GetBPP(IntPtr dib);
        [DllImport(Lib)] private static extern uint FreeImage_GetPitch(IntPtr dib);
        [DllImport(Lib)] private static extern IntPtr FreeImage_GetBits(IntPtr dib);
        [DllImport(Lib)] private static extern IntPtr FreeImage_GetScanLine(IntPtr dib, int scanline);
        [DllImport(Lib)] private static extern int FreeImage_GetPixelIndex(IntPtr dib, uint x, uint y, out byte value);
        [DllImport(Lib)] private static extern uint FreeImage_GetDotsPerMeterX(IntPtr dib);
        [DllImport(Lib)] private static extern uint FreeImage_GetDotsPerMeterY(IntPtr dib);
        [DllImport(Lib)] private static extern void FreeImage_SetDotsPerMeterX(IntPtr dib, uint res);
        [DllImport(Lib)] private static extern void FreeImage_SetDotsPerMeterY(IntPtr dib, uint res);
        [DllImport(Lib)] private static extern IntPtr FreeImage_Threshold(IntPtr dib, byte t);
        [DllImport(Lib)] private static extern IntPtr FreeImage_Copy(IntPtr dib, int left, int top, int right, int bottom);
        [DllImport(Lib)] private static extern IntPtr FreeImage_ConvertTo24Bits(IntPtr dib);

        private static FIBITMAP Dib(IntPtr p) { return new FIBITMAP { data = p }; }

        public static string GetVersion() { return Marshal.PtrToStringAnsi(FreeImage_GetVersion()); }
        public static string GetCopyrightMessage() { return Marshal.PtrToStringAnsi(FreeImage_GetCopyrightMessage()); }
        public static FREE_IMAGE_FORMAT GetFIFFromFilename(string filename) { return FreeImage_GetFIFFromFilename(filename); }

        // Copies what is left of the stream into a FreeImage memory stream and puts the position back.
        private static IntPtr ToMemory(Stream stream)
        {
            long position = stream.CanSeek ? stream.Position : 0;
            var copy = new MemoryStream();
            stream.CopyTo(copy);
            if (stream.CanSeek) stream.Position = position;
            IntPtr memory = FreeImage_OpenMemory(IntPtr.Zero, 0);
            byte[] bytes = copy.ToArray();
            FreeImage_WriteMemory(bytes, 1, (uint)bytes.Length, memory);
            FreeImage_SeekMemory(memory, 0, 0);
            return memory;
        }

        public static FREE_IMAGE_FORMAT GetFileTypeFromStream(Stream stream)
        {
            IntPtr memory = ToMemory(stream);
            try { return FreeImage_GetFileTypeFromMemory(memory, 0); }
            finally { FreeImage_CloseMemory(memory); }
        }

        public static FIBITMAP LoadFromStream(Stream stream) { return LoadFromStream(stream, FREE_IMAGE_FORMAT.FIF_UNKNOWN); }
        public static FIBITMAP LoadFromStream(Stream stream, FREE_IMAGE_LOAD_FLAGS flags) { return LoadFromStream(stream, FREE_IMAGE_FORMAT.FIF_UNKNOWN, flags); }

        public static FIBITMAP LoadFromStream(Stream stream, FREE_IMAGE_FORMAT format, FREE_IMAGE_LOAD_FLAGS flags = FREE_IMAGE_LOAD_FLAGS.DEFAULT)
        {
            IntPtr memory = ToMemory(stream);
            try
            {
                if (format == FREE_IMAGE_FORMAT.FIF_UNKNOWN) format = FreeImage_GetFileTypeFromMemory(memory, 0);
                return format == FREE_IMAGE_FORMAT.FIF_UNKNOWN ? new FIBITMAP() : Dib(FreeImage_LoadFromMemory(format, memory, (int)flags));
            }
            finally { FreeImage_CloseMemory(memory); }
        }

        public static FIBITMAP LoadEx(string filename)
        {
            FREE_IMAGE_FORMAT format = FreeImage_GetFileType(filename, 0);
            if (format == FREE_IMAGE_FORMAT.FIF_UNKNOWN) format = FreeImage_GetFIFFromFilename(filename);
            return format == FREE_IMAGE_FORMAT.FIF_UNKNOWN ? new FIBITMAP() : Dib(FreeImage_Load(format, filename, 0));
        }

        public static bool Save(FREE_IMAGE_FORMAT format, FIBITMAP dib, string filename, FREE_IMAGE_SAVE_FLAGS flags)
        {
            return FreeImage_Save(format, dib.data, filename, (int)flags) != 0;
        }

        // Saves in the format the file name gives, going to 24 bits where that format cannot hold the depth.
        public static bool SaveEx(FIBITMAP dib, string filename, FREE_IMAGE_SAVE_FLAGS flags = FREE_IMAGE_SAVE_FLAGS.DEFAULT)
        {
            FREE_IMAGE_FORMAT format = FreeImage_GetFIFFromFilename(filename);
            if (format == FREE_IMAGE_FORMAT.FIF_UNKNOWN || dib.IsNull) return false;
            if (FreeImage_FIFSupportsExportBPP(format, (int)GetBPP(dib)) != 0) return Save(format, dib, filename, flags);
            IntPtr converted = FreeImage_ConvertTo24Bits(dib.data);
            try { return FreeImage_Save(format, converted, filename, (int)flags) != 0; }
            finally { FreeImage_Unload(converted); }
        }

        public static bool SaveToMemory(FREE_IMAGE_FORMAT format, FIBITMAP dib, FIMEMORY stream, FREE_IMAGE_SAVE_FLAGS flags)
        {
            return FreeImage_SaveToMemory(format, dib.data, stream.data, (int)flags) != 0;
        }

        public static void Unload(FIBITMAP dib) { if (!dib.IsNull) FreeImage_Unload(dib.data); }
        public static void UnloadEx(ref FIBITMAP dib) { Unload(dib); dib = new FIBITMAP(); }

        public static FIMEMORY OpenMemory() { return OpenMemory(IntPtr.Zero, 0); }
        public static FIMEMORY OpenMemory(IntPtr data, uint size) { return new FIMEMORY { data = FreeImage_OpenMemory(data, size) }; }
        public static void CloseMemory(FIMEMORY stream) { if (!stream.IsNull) FreeImage_CloseMemory(stream.data); }
        public static bool AcquireMemory(FIMEMORY stream, ref IntPtr data, ref uint size_in_bytes)
        {
            return FreeImage_AcquireMemory(stream.data, ref data, ref size_in_bytes) != 0;
        }

        public static FIMULTIBITMAP OpenMultiBitmap(FREE_IMAGE_FORMAT format, string filename, bool create_new, bool read_only, bool keep_cache_in_memory, FREE_IMAGE_LOAD_FLAGS flags)
        {
            return new FIMULTIBITMAP { data = FreeImage_OpenMultiBitmap(format, filename, create_new ? 1 : 0, read_only ? 1 : 0, keep_cache_in_memory ? 1 : 0, (int)flags) };
        }

        public static FIMULTIBITMAP OpenMultiBitmapEx(string filename, bool keep_cache_in_memory = false, bool read_only = false)
        {
            FREE_IMAGE_FORMAT format = FreeImage_GetFileType(filename, 0);
            if (format == FREE_IMAGE_FORMAT.FIF_UNKNOWN) format = FreeImage_GetFIFFromFilename(filename);
            return OpenMultiBitmap(format, filename, false, read_only, keep_cache_in_memory, FREE_IMAGE_LOAD_FLAGS.DEFAULT);
        }

        public static FIMULTIBITMAP LoadMultiBitmapFromStream(Stream stream, FREE_IMAGE_FORMAT format)
        {
            FIMEMORY memory = new FIMEMORY();
            return LoadMultiBitmapFromStream(stream, format, FREE_IMAGE_LOAD_FLAGS.DEFAULT, ref memory);
        }

        public static FIMULTIBITMAP LoadMultiBitmapFromStream(Stream stream, FREE_IMAGE_FORMAT format, FREE_IMAGE_LOAD_FLAGS flags, ref FIMEMORY memory)
        {
            memory = new FIMEMORY { data = ToMemory(stream) };
            if (format == FREE_IMAGE_FORMAT.FIF_UNKNOWN) format = FreeImage_GetFileTypeFromMemory(memory.data, 0);
            IntPtr bitmap = FreeImage_LoadMultiBitmapFromMemory(format, memory.data, (int)flags);
            if (bitmap == IntPtr.Zero) FreeImage_CloseMemory(memory.data);
            else lock (streamMemory) streamMemory[bitmap] = memory.data;
            return new FIMULTIBITMAP { data = bitmap };
        }

        public static bool CloseMultiBitmap(FIMULTIBITMAP bitmap, FREE_IMAGE_SAVE_FLAGS flags = FREE_IMAGE_SAVE_FLAGS.DEFAULT)
        {
            if (bitmap.IsNull) return false;
            bool closed = FreeImage_CloseMultiBitmap(bitmap.data, (int)flags) != 0;
            IntPtr memory;
            lock (streamMemory)
                if (streamMemory.TryGetValue(bitmap.data, out memory)) { streamMemory.Remove(bitmap.data); FreeImage_CloseMemory(memory); }
            return closed;
        }

        public static bool CloseMultiBitmapEx(ref FIMULTIBITMAP bitmap)
        {
            bool closed = CloseMultiBitmap(bitmap);
            bitmap = new FIMULTIBITMAP();
            return closed;
        }

        public static int GetPageCount(FIMULTIBITMAP bitmap) { return bitmap.IsNull ? 0 : FreeImage_GetPageCount(bitmap.data); }
        public static void AppendPage(FIMULTIBITMAP bitmap, FIBITMAP data) { FreeImage_AppendPage(bitmap.data, data.data); }
        public static void InsertPage(FIMULTIBITMAP bitmap, int page, FIBITMAP data) { FreeImage_InsertPage(bitmap.data, page, data.data); }
        public static FIBITMAP LockPage(FIMULTIBITMAP bitmap, int page) { return Dib(FreeImage_LockPage(bitmap.data, page)); }
        public static void UnlockPage(FIMULTIBITMAP bitmap, FIBITMAP data, bool changed) { FreeImage_UnlockPage(bitmap.data, data.data, changed ? 1 : 0); }

        public static uint GetWidth(FIBITMAP dib) { return FreeImage_GetWidth(dib.data); }
        public static uint GetHeight(FIBITMAP dib) { return FreeImage_GetHeight(dib.data); }
        public static uint GetBPP(FIBITMAP dib) { return FreeImage_GetBPP(dib.data); }
        public static uint GetPitch(FIBITMAP dib) { return FreeImage_GetPitch(dib.data); }
        public static IntPtr GetBits(FIBITMAP dib) { return FreeImage_GetBits(dib.data); }
        public static IntPtr GetScanLine(FIBITMAP dib, int scanline) { return FreeImage_GetScanLine(dib.data, scanline); }
        public static bool GetPixelIndex(FIBITMAP dib, uint x, uint y, out byte value) { return FreeImage_GetPixelIndex(dib.data, x, y, out value) != 0; }

        public static uint GetDotsPerMeterX(FIBITMAP dib) { return FreeImage_GetDotsPerMeterX(dib.data); }
        public static uint GetDotsPerMeterY(FIBITMAP dib) { return FreeImage_GetDotsPerMeterY(dib.data); }
        public static void SetDotsPerMeterX(FIBITMAP dib, uint res) { FreeImage_SetDotsPerMeterX(dib.data, res); }
        public static void SetDotsPerMeterY(FIBITMAP dib, uint res) { FreeImage_SetDotsPerMeterY(dib.data, res); }
        // Resolution in dots per inch, kept by FreeImage in dots per metre.
        public static uint GetResolutionX(FIBITMAP dib) { return (uint)Math.Round(FreeImage_GetDotsPerMeterX(dib.data) * 0.0254); }
        public static uint GetResolutionY(FIBITMAP dib) { return (uint)Math.Round(FreeImage_GetDotsPerMeterY(dib.data) * 0.0254); }
        public static void SetResolutionX(FIBITMAP dib, uint res) { FreeImage_SetDotsPerMeterX(dib.data, (uint)Math.Round(res / 0.0254)); }
        public static void SetResolutionY(FIBITMAP dib, uint res) { FreeImage_SetDotsPerMeterY(dib.data, (uint)Math.Round(res / 0.0254)); }

        public static FIBITMAP Threshold(FIBITMAP dib, byte t) { return Dib(FreeImage_Threshold(dib.data, t)); }
        public static FIBITMAP Copy(FIBITMAP dib, int left, int top, int right, int bottom) { return Dib(FreeImage_Copy(dib.data, left, top, right, bottom)); }

        // System.Drawing bitmaps cross over as BMP files in memory; the BMP loses the resolution, so it is set after.
        public static FIBITMAP CreateFromBitmap(Bitmap bitmap)
        {
            using (var stream = new MemoryStream())
            {
                bitmap.Save(stream, System.Drawing.Imaging.ImageFormat.Bmp);
                stream.Position = 0;
                FIBITMAP dib = LoadFromStream(stream, FREE_IMAGE_FORMAT.FIF_BMP);
                SetResolutionX(dib, (uint)Math.Round(bitmap.HorizontalResolution));
                SetResolutionY(dib, (uint)Math.Round(bitmap.VerticalResolution));
                return dib;
            }
        }

        public static Bitmap GetBitmap(FIBITMAP dib)
        {
            FIMEMORY memory = OpenMemory();
            try
            {
                if (!SaveToMemory(FREE_IMAGE_FORMAT.FIF_BMP, dib, memory, FREE_IMAGE_SAVE_FLAGS.DEFAULT)) return null;
                IntPtr data = IntPtr.Zero;
                uint size = 0;
                AcquireMemory(memory, ref data, ref size);
                byte[] bytes = new byte[size];
                Marshal.Copy(data, bytes, 0, (int)size);
                return new Bitmap(new MemoryStream(bytes));
            }
            finally { CloseMemory(memory); }
        }
    }
}
