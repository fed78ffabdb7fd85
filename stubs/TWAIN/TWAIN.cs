// Stand-in for TWAINWorkingGroup.TWAIN (the TWAIN toolkit and its data source manager) with one data source: a
// simplex document feeder whose paper is the *.bmp files of a folder, fed in name order. The folder is named by the
// environment variable TWAIN_FEEDER_FOLDER (default: <ApplicationData>/TwainFeeder). Resolution, size and depth of
// each page come from its BMP header. Only the members that 057 Quabetra calls are here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

namespace TWAINWorkingGroup
{
    public class TWAIN
    {
        public enum STS { SUCCESS, FAILURE, CHECKSTATUS, CANCEL, DSEVENT, NOTDSEVENT, XFERDONE, ENDOFLIST }
        public enum STATE { S1 = 1, S2, S3, S4, S5, S6, S7 }
        public enum DG { CONTROL = 1, IMAGE = 2 }
        public enum MSG { GET, GETCURRENT, GETDEFAULT, GETFIRST, GETNEXT, SET, RESET, OPENDSM, CLOSEDSM, OPENDS, CLOSEDS, USERSELECT, DISABLEDS, ENABLEDS, ENABLEDSUIONLY, ENDXFER }
        public enum TWON { ARRAY = 3, ENUMERATION = 4, ONEVALUE = 5, RANGE = 6 }
        public enum TWCY { SPAIN = 34 }
        public enum TWLG { SPANISH = 28 }

        public delegate STS DeviceEventCallback();
        public delegate STS ScanCallback(bool a_blClosing);
        public delegate void RunInUiThreadDelegate(Action a_action);

        public struct TW_STR32
        {
            private string value;
            public string Get() { return value ?? ""; }
            public void Set(string a_sz) { value = a_sz; }
            public override string ToString() { return Get(); }
        }

        public struct TW_IDENTITY
        {
            public uint Id;
            public TW_STR32 Manufacturer;
            public TW_STR32 ProductFamily;
            public TW_STR32 ProductName;
        }

        public struct TW_FIX32 { public short Whole; public ushort Frac; }

        public struct TW_IMAGEINFO
        {
            public TW_FIX32 XResolution;
            public TW_FIX32 YResolution;
            public int ImageWidth;
            public int ImageLength;
            public short BitsPerPixel;
        }

        public struct TW_PENDINGXFERS { public ushort Count; }
        public struct TW_USERINTERFACE { public ushort ShowUI; public ushort ModalUI; public IntPtr hParent; }
        public struct TW_DEVICEEVENT { public uint Event; }
        public struct TW_SETUPMEMXFER { public uint MinBufSize; public uint MaxBufSize; public uint Preferred; }

        public struct TW_CAPABILITY
        {
            public string Cap;
            public TWON ConType;
            // The value travels in the structure; a non-zero container only says that there is one.
            public IntPtr hContainer;
            internal string Value;
        }

        private const string FeederName = "TWAIN Folder Feeder";
        private readonly ScanCallback scanCallback;
        private STATE state = STATE.S2;
        private readonly Dictionary<string, string> capabilities = new Dictionary<string, string>();
        private string[] pages = new string[0];
        private int page, sourceIndex;
        private bool xferReady, closeDsReq, closeDsOk;

        public TWAIN(string a_szManufacturer, string a_szProductFamily, string a_szProductName, ushort a_u16ProtocolMajor,
            ushort a_u16ProtocolMinor, uint a_u32SupportedGroups, TWCY a_twcy, string a_szInfo, TWLG a_twlg,
            ushort a_u16MajorNum, ushort a_u16MinorNum, bool a_blUseLegacyDSM, bool a_blUseCallbacks,
            DeviceEventCallback a_deviceeventback, ScanCallback a_scancallback, RunInUiThreadDelegate a_runinuithreaddelegate,
            IntPtr a_intptrHwnd)
        {
            scanCallback = a_scancallback;
        }

        public static int GetMachineWordBitSize() { return IntPtr.Size * 8; }
        public STATE GetState() { return state; }
        public bool IsMsgXferReady() { return xferReady; }
        public bool IsMsgCloseDsReq() { return closeDsReq; }
        public bool IsMsgCloseDsOk() { return closeDsOk; }
        public bool PreFilterMessage(IntPtr a_intptrHwnd, int a_iMsg, IntPtr a_intptrWparam, IntPtr a_intptrLparam) { return false; }

        public static string FeederFolder()
        {
            string folder = Environment.GetEnvironmentVariable("TWAIN_FEEDER_FOLDER");
            return string.IsNullOrEmpty(folder) ? Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "TwainFeeder") : folder;
        }

        private static TW_IDENTITY Feeder()
        {
            var identity = new TW_IDENTITY { Id = 1 };
            identity.Manufacturer.Set("DigiFactIn stand-in");
            identity.ProductFamily.Set("Folder");
            identity.ProductName.Set(FeederName);
            return identity;
        }

        public STS DatParent(DG a_dg, MSG a_msg, ref IntPtr a_intptrHwnd)
        {
            if (a_msg == MSG.OPENDSM && state == STATE.S2) { state = STATE.S3; return STS.SUCCESS; }
            if (a_msg == MSG.CLOSEDSM && state == STATE.S3) { state = STATE.S2; return STS.SUCCESS; }
            return STS.FAILURE;
        }

        public STS DatIdentity(DG a_dg, MSG a_msg, ref TW_IDENTITY a_twidentity)
        {
            if (state < STATE.S3) return STS.FAILURE;
            switch (a_msg)
            {
                case MSG.GETFIRST: sourceIndex = 0; a_twidentity = Feeder(); return STS.SUCCESS;
                case MSG.GETNEXT: sourceIndex++; return STS.ENDOFLIST;
                case MSG.GETDEFAULT:
                case MSG.USERSELECT: a_twidentity = Feeder(); return STS.SUCCESS;
                case MSG.OPENDS:
                    if (state != STATE.S3 || a_twidentity.ProductName.Get() != FeederName) return STS.FAILURE;
                    string folder = FeederFolder();
                    pages = Directory.Exists(folder) ? Directory.GetFiles(folder, "*.bmp") : new string[0];
                    Array.Sort(pages, StringComparer.Ordinal);
                    capabilities.Clear();
                    capabilities["CAP_UICONTROLLABLE"] = "TRUE";
                    capabilities["CAP_FEEDERENABLED"] = "TRUE";
                    capabilities["CAP_AUTOFEED"] = "TRUE";
                    capabilities["CAP_ENABLEDSUIONLY"] = "FALSE";
                    state = STATE.S4;
                    return STS.SUCCESS;
                case MSG.CLOSEDS:
                    if (state != STATE.S4) return STS.FAILURE;
                    state = STATE.S3;
                    return STS.SUCCESS;
            }
            return STS.FAILURE;
        }

        public string GetDsIdentity()
        {
            TW_IDENTITY feeder = Feeder();
            return state < STATE.S4 ? "" : feeder.Id + "," + feeder.Manufacturer.Get() + "," + feeder.ProductFamily.Get() + "," + feeder.ProductName.Get();
        }

        public static bool CsvToIdentity(ref TW_IDENTITY a_twidentity, string a_szIdentity)
        {
            string[] fields = (a_szIdentity ?? "").Split(',');
            if (fields.Length < 4) return false;
            a_twidentity.Id = uint.Parse(fields[0]);
            a_twidentity.Manufacturer.Set(fields[1]);
            a_twidentity.ProductFamily.Set(fields[2]);
            a_twidentity.ProductName.Set(fields[3]);
            return true;
        }

        // "CAP_NAME,TWON_ONEVALUE[,TWTY_BOOL,value]"
        public bool CsvToCapability(ref TW_CAPABILITY a_twcapability, ref string a_szSetting, string a_szValue)
        {
            string[] fields = a_szValue.Split(',');
            a_twcapability.Cap = fields[0].Trim();
            a_twcapability.ConType = fields.Length > 1 && fields[1].Trim() == "TWON_RANGE" ? TWON.RANGE : TWON.ONEVALUE;
            a_twcapability.Value = fields.Length > 3 ? fields[3].Trim() : null;
            a_twcapability.hContainer = IntPtr.Zero;
            return true;
        }

        public string CapabilityToCsv(TW_CAPABILITY a_twcapability, bool a_blUseSymbols)
        {
            return a_twcapability.Cap + ",TWON_" + a_twcapability.ConType + ",TWTY_BOOL," + a_twcapability.Value;
        }

        public STS DatCapability(DG a_dg, MSG a_msg, ref TW_CAPABILITY a_twcapability)
        {
            string value;
            if (state < STATE.S4 || a_twcapability.Cap == null || !capabilities.TryGetValue(a_twcapability.Cap, out value)) return STS.FAILURE;
            if (a_msg == MSG.GETCURRENT)
            {
                a_twcapability.Value = value;
                a_twcapability.hContainer = new IntPtr(1);
                return STS.SUCCESS;
            }
            if (a_msg == MSG.SET && state == STATE.S4 && a_twcapability.Value != null)
            {
                bool on = a_twcapability.Value == "1" || a_twcapability.Value.Equals("TRUE", StringComparison.OrdinalIgnoreCase);
                capabilities[a_twcapability.Cap] = on ? "TRUE" : "FALSE";
                return STS.SUCCESS;
            }
            return STS.FAILURE;
        }

        // "showui,modalui,hwnd"
        public bool CsvToUserinterface(ref TW_USERINTERFACE a_twuserinterface, string a_szUserinterface)
        {
            string[] fields = a_szUserinterface.Split(',');
            a_twuserinterface.ShowUI = (ushort)(fields[0].Trim().ToUpperInvariant() == "TRUE" ? 1 : 0);
            a_twuserinterface.ModalUI = (ushort)(fields.Length > 1 && fields[1].Trim().ToUpperInvariant() == "TRUE" ? 1 : 0);
            a_twuserinterface.hParent = fields.Length > 2 ? new IntPtr(long.Parse(fields[2].Trim())) : IntPtr.Zero;
            return true;
        }

        // Enabling starts the feeder: with paper the first page is ready, without it the source asks to be closed.
        // Showing only the settings ends at once (there is no settings window), as if the user had pressed OK.
        public STS DatUserinterface(DG a_dg, MSG a_msg, ref TW_USERINTERFACE a_twuserinterface)
        {
            if (a_msg == MSG.DISABLEDS)
            {
                if (state != STATE.S5) return STS.FAILURE;
                state = STATE.S4;
                xferReady = closeDsReq = closeDsOk = false;
                return STS.SUCCESS;
            }
            if ((a_msg != MSG.ENABLEDS && a_msg != MSG.ENABLEDSUIONLY) || state != STATE.S4) return STS.FAILURE;
            state = STATE.S5;
            page = 0;
            if (a_msg == MSG.ENABLEDSUIONLY) closeDsOk = true;
            else if (pages.Length == 0) closeDsReq = true;
            else { state = STATE.S6; xferReady = true; }
            if (scanCallback != null) scanCallback(false);
            return STS.SUCCESS;
        }

        public STS DatDeviceevent(DG a_dg, MSG a_msg, ref TW_DEVICEEVENT a_twdeviceevent) { return STS.FAILURE; }

        private byte[] PageFile() { return File.ReadAllBytes(pages[page]); }

        // The native image is a DIB (a BMP file without its 14-byte file header) in global memory.
        public STS DatImagenativexferHandle(DG a_dg, MSG a_msg, ref IntPtr a_intptrBitmapHandle)
        {
            if (state != STATE.S6) return STS.FAILURE;
            byte[] bmp = PageFile();
            a_intptrBitmapHandle = Marshal.AllocHGlobal(bmp.Length - 14);
            Marshal.Copy(bmp, 14, a_intptrBitmapHandle, bmp.Length - 14);
            state = STATE.S7;
            return STS.XFERDONE;
        }

        public STS DatImageinfo(DG a_dg, MSG a_msg, ref TW_IMAGEINFO a_twimageinfo)
        {
            if (state < STATE.S6) return STS.FAILURE;
            byte[] bmp = PageFile();
            a_twimageinfo.ImageWidth = BitConverter.ToInt32(bmp, 18);
            a_twimageinfo.ImageLength = Math.Abs(BitConverter.ToInt32(bmp, 22));
            a_twimageinfo.BitsPerPixel = BitConverter.ToInt16(bmp, 28);
            a_twimageinfo.XResolution.Whole = (short)Math.Round(BitConverter.ToInt32(bmp, 38) * 0.0254);
            a_twimageinfo.YResolution.Whole = (short)Math.Round(BitConverter.ToInt32(bmp, 42) * 0.0254);
            return STS.SUCCESS;
        }

        public STS DatPendingxfers(DG a_dg, MSG a_msg, ref TW_PENDINGXFERS a_twpendingxfers)
        {
            if (a_msg == MSG.ENDXFER && state == STATE.S7)
            {
                page++;
                a_twpendingxfers.Count = (ushort)(pages.Length - page);
                state = a_twpendingxfers.Count > 0 ? STATE.S6 : STATE.S5;
                return STS.SUCCESS;
            }
            if (a_msg == MSG.RESET && state == STATE.S6)
            {
                a_twpendingxfers.Count = 0;
                state = STATE.S5;
                return STS.SUCCESS;
            }
            return STS.FAILURE;
        }

        public IntPtr DsmMemLock(IntPtr a_intptrHandle) { return a_intptrHandle; }
        public void DsmMemUnlock(IntPtr a_intptrHandle) { }

        public void DsmMemFree(ref IntPtr a_intptrHandle, bool a_blForce = false)
        {
            if (a_intptrHandle != IntPtr.Zero) Marshal.FreeHGlobal(a_intptrHandle);
            a_intptrHandle = IntPtr.Zero;
        }

        // Puts the 14-byte file header back in front of the DIB, so the bytes read as a BMP file.
        public byte[] NativeToByteArray(IntPtr a_intptrNative, bool a_blIsHandle, out int a_iSize)
        {
            int headerSize = Marshal.ReadInt32(a_intptrNative);
            int width = Marshal.ReadInt32(a_intptrNative, 4);
            int height = Math.Abs(Marshal.ReadInt32(a_intptrNative, 8));
            int bitCount = Marshal.ReadInt16(a_intptrNative, 14);
            int compression = Marshal.ReadInt32(a_intptrNative, 16);
            int imageSize = Marshal.ReadInt32(a_intptrNative, 20);
            int colorsUsed = Marshal.ReadInt32(a_intptrNative, 32);
            int palette = 4 * (colorsUsed > 0 ? colorsUsed : bitCount <= 8 ? 1 << bitCount : 0) + (compression == 3 && headerSize == 40 ? 12 : 0);
            if (imageSize == 0) imageSize = ((width * bitCount + 31) / 32) * 4 * height;
            int dibSize = headerSize + palette + imageSize;
            a_iSize = 14 + dibSize;
            byte[] bmp = new byte[a_iSize];
            bmp[0] = (byte)'B';
            bmp[1] = (byte)'M';
            BitConverter.GetBytes(a_iSize).CopyTo(bmp, 2);
            BitConverter.GetBytes(14 + headerSize + palette).CopyTo(bmp, 10);
            Marshal.Copy(a_intptrNative, bmp, 14, dibSize);
            return bmp;
        }
    }
}
