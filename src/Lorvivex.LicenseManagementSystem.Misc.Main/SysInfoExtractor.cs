/*
 * Collects hardware, OS, network and software details from WMI, the registry, ComputerInfo,
 * ipconfig and an Office extractor, and exposes each through GetSysInfo via an enum-keyed table of
 * parameterless delegates built in the constructor. Most collectors catch their exceptions and
 * return a fallback text instead. IdUniqueComputer hashes seven of these values into a machine ID.
 * Its MAC component comes from an encrypted file that is written when none exists and read back
 * afterwards, so later adapter changes leave the ID alone while the file survives and passes its
 * checksum.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Management;
using System.Text;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.Devices;
using System.Xml.Serialization;
using Microsoft.Win32;
using System.Diagnostics;
using System.IO;
using Lorvivex.LicenseManagementSystem.Misc;
using Unity;

namespace Lorvivex.LicenseManagementSystem.Misc.Main
{
    public class SysInfoExtractor : ISysInfoExtractor
    {
        /// <summary>
        /// Fallback text that many collectors return when WMI, the registry or a parse fails. It
        /// also feeds into the machine ID hash, so changing it changes the IDs computed on machines
        /// where a lookup fails.
        /// </summary>
        private const string Unknown = "Desconocido";
        /// <summary>
        /// WMI property names read from Win32_DiskDrive, Win32_BaseBoard and Win32_BIOS objects.
        /// </summary>
        private const string SerialNumber = "SerialNumber";
        private const string Manufacturer = "Manufacturer";
        private const string MacPersistenceFileName = "mpf.bin";

        /// <summary>
        /// Maps each SysInfoEnum value to the collector that GetSysInfo invokes; it is filled once
        /// in the constructor, and an enum value without an entry makes GetSysInfo return an empty
        /// string.
        /// </summary>
        private Dictionary<SysInfoEnum, GetInfoDelegate> _Dicc;
        /// <summary>
        /// Shared by SystemOperationInfo and RAMInformation.
        /// </summary>
        private ComputerInfo _Computerinfo;

        /// <summary>
        /// Candidate locations of the MAC persistence file in priority order: reads use the first
        /// existing one, and writes use the first that succeeds.
        /// </summary>
        private List<string> _MacPersistencePathList;
        private List<string> MacPersistencePathList
        {
            get { return _MacPersistencePathList; }
            set { _MacPersistencePathList = value; }
        }

        public SysInfoExtractor()
        {
            _Dicc = new Dictionary<SysInfoEnum, GetInfoDelegate>();
            _Computerinfo = new ComputerInfo();
            MacPersistencePathList = new List<string>();

            _Dicc.Add(SysInfoEnum.HDSerialNumber, HDSerialNumber);
            _Dicc.Add(SysInfoEnum.MBSerialNumber, MBSerialNumber);
            _Dicc.Add(SysInfoEnum.BIOSSerialNumber, BIOSSerialNumber);
            _Dicc.Add(SysInfoEnum.BIOSManufacturer, BIOSManufacturer);
            _Dicc.Add(SysInfoEnum.PhysicalMACs, GetPhysicalMACs);
            _Dicc.Add(SysInfoEnum.InstallationDate, GetInstallationDate);
            _Dicc.Add(SysInfoEnum.NetBIOSName, NetBIOSName);
            // The GetInfoDelegate signature selects the parameterless IdUniqueComputer overload
            // here.
            _Dicc.Add(SysInfoEnum.IdUniqueComputer, IdUniqueComputer);
            _Dicc.Add(SysInfoEnum.NetInformation, NetInformation);
            _Dicc.Add(SysInfoEnum.WorkgroupAndDomain, WorkgroupAndDomain);
            _Dicc.Add(SysInfoEnum.SystemOperationInfo, SystemOperationInfo);
            _Dicc.Add(SysInfoEnum.BrowserInfo, BrowserInfo);
            _Dicc.Add(SysInfoEnum.RAMInfo, RAMInformation);
            _Dicc.Add(SysInfoEnum.HDInfo, HDInfo);
            _Dicc.Add(SysInfoEnum.BIOSDate, BIOSDate);
            _Dicc.Add(SysInfoEnum.OfficeInfo, OfficeInfo);
            // These are explicit interface implementations, so they can only be bound through an
            // ISysInfoExtractor reference.
            _Dicc.Add(SysInfoEnum.DeleteUserFile, ((ISysInfoExtractor)this).DeleteUserFile);
            _Dicc.Add(SysInfoEnum.DeleteDistributorFile, ((ISysInfoExtractor)this).DeleteDistributorFile);

            // If an environment variable is unset, GetEnvironmentVariable returns null,
            // concatenation treats it as empty, and the entry becomes a root-relative path on the
            // current drive.
            MacPersistencePathList.Add(Environment.GetEnvironmentVariable("ALLUSERSPROFILE") + @"\Lorvivex\Licenses\" + MacPersistenceFileName);
            //Windows Vista y posterior variable de entorno C:\ProgramData
            MacPersistencePathList.Add(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\Lorvivex\Licenses\" + MacPersistenceFileName);
            // The per-user location comes last, as the fallback when the shared folders cannot be
            // written.
            MacPersistencePathList.Add(Environment.GetEnvironmentVariable("APPDATA") + @"\Lorvivex\Licenses\" + MacPersistenceFileName);
        }

        /// <summary>
        /// Any failure, including a KeyNotFoundException for an unmapped enum value or an exception
        /// that a collector lets escape, yields an empty string instead of propagating.
        /// </summary>
        public string GetSysInfo(SysInfoEnum SysInfoEnumeration)
        {
            string functionReturnValue = string.Empty;
            try
            {
                return _Dicc[SysInfoEnumeration]();
            }
            catch (Exception ex)
            {
                return functionReturnValue;
            }
        }

        /// <summary>
        /// Returns the trimmed serial of the first drive, in WMI enumeration order, whose
        /// PNPDeviceID starts with neither PCISTOR nor USBSTOR. A missing PNPDeviceID converts to
        /// an empty string and so qualifies. A null SerialNumber throws on ToString and ends in the
        /// Unknown text.
        /// </summary>
        public string HDSerialNumber()
        {
            try
            {
                ManagementObjectSearcher query = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_DiskDrive");
                foreach (ManagementObject Drive in query.Get())
                {
                    string PNPDeviceID = Convert.ToString(Drive["PNPDeviceID"]);
                    // & evaluates both StartsWith calls; on bools the result equals that of &&.
                    if (!PNPDeviceID.StartsWith("PCISTOR") & !PNPDeviceID.StartsWith("USBSTOR"))
                        return Drive[SerialNumber].ToString().Trim();
                }
                return Unknown;
            }
            catch (Exception ex)
            {
                return Unknown;
            }
        }

        public string MBSerialNumber()
        {
            try
            {
                ManagementObjectSearcher query = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_BaseBoard");
                // ElementAtOrDefault(0) gives null when the query returns no objects, and the next
                // check turns that into the Unknown text.
                ManagementObject computer = (ManagementObject)query.Get().Cast<object>().ElementAtOrDefault(0);
                if (computer == null)
                    return Unknown;
                return computer[SerialNumber].ToString().Trim();
            }
            catch (Exception ex)
            {
                return Unknown;
            }
        }

        /// <summary>
        /// Uses the same first-object pattern as MBSerialNumber against Win32_BIOS;
        /// BIOSManufacturer repeats the query to read Manufacturer.
        /// </summary>
        public string BIOSSerialNumber()
        {
            try
            {
                ManagementObjectSearcher query = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_BIOS");
                ManagementObject computer = (ManagementObject)query.Get().Cast<object>().ElementAtOrDefault(0);
                if (computer == null)
                    return Unknown;
                return computer[SerialNumber].ToString().Trim();
            }
            catch (Exception ex)
            {
                return Unknown;
            }
        }

        public string BIOSManufacturer()
        {
            try
            {
                ManagementObjectSearcher query = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_BIOS");
                ManagementObject computer = (ManagementObject)query.Get().Cast<object>().ElementAtOrDefault(0);
                if (computer == null)
                    return Unknown;
                return computer[Manufacturer].ToString().Trim();
            }
            catch (Exception ex)
            {
                return Unknown;
            }
        }

        /// <summary>
        /// Concatenates, with no separator, the MAC addresses of every adapter that
        /// IsThisCardPhisical accepts, in WMI enumeration order. For example, AA:BB:CC:00:00:01 and
        /// AA:BB:CC:00:00:02 give "AA:BB:CC:00:00:01AA:BB:CC:00:00:02". No matching adapter gives
        /// an empty string, and a failure gives an error text, which would then be persisted and
        /// hashed like a MAC.
        /// </summary>
        public string GetPhysicalMACs()
        {
            try
            {
                string id = string.Empty;
                // The WHERE clause guarantees a non-null PNPDeviceID, which IsThisCardPhisical
                // relies on when it calls ToString.
                ManagementObjectSearcher query = new ManagementObjectSearcher("root\\CIMV2", "select * from win32_networkadapter WHERE MACAddress IS NOT NULL AND PNPDeviceID IS NOT NULL");
                ManagementObjectCollection colecc = query.Get();
                foreach (ManagementBaseObject Card in colecc)
                {
                    if (IsThisCardPhisical(Card))
                        id = Convert.ToString(id + Card["MACAddress"]);
                }
                return id;
            }
            catch (Exception ex)
            {
                return "Error Retrieving info";
            }
        }

        /// <summary>
        /// Returns the raw InstallDate text of the last Win32_OperatingSystem object enumerated, or
        /// an empty string if there is none.
        /// </summary>
        public string GetInstallationDate()
        {
            try
            {
                string id = string.Empty;
                ManagementObjectSearcher query = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_OperatingSystem");
                foreach (ManagementObject wmi_HD in query.Get())
                {
                    id = wmi_HD["InstallDate"].ToString();
                }
                return id;
            }
            catch (Exception ex)
            {
                return "Error Retrieving info GetInstallationDate";
            }
        }

        public string NetBIOSName()
        {
            return Environment.MachineName;
        }

        /// <summary>
        /// Concatenates the seven values in this fixed order with no separators and returns their
        /// SHA-512 hash from the container's IHashCalculator, so reordering or adding inputs
        /// changes every existing ID. Failed lookups contribute fallback texts instead of throwing.
        /// Calling this may create the MAC persistence file as a side effect.
        /// </summary>
        public string IdUniqueComputer()
        {
            string HDSerial = HDSerialNumber();
            string MBSerial = MBSerialNumber();
            string BIOSSerial = BIOSSerialNumber();
            string BIOSVendor = BIOSManufacturer();
            // Using the persisted MAC instead of the live one keeps the ID stable when adapters
            // are added or removed after the file was written.
            string PhysicalMAC = GetPhisicalMacWithPersistence();
            string InstallationDate = GetInstallationDate();
            string NetBiosName = Environment.MachineName;

            IHashCalculator hashCalc = MiscIoC.Container.Resolve<IHashCalculator>();

            return hashCalc.CalculateStringHashSHA512(HDSerial + MBSerial + BIOSSerial + BIOSVendor + PhysicalMAC + InstallationDate + NetBiosName);
        }

        /// <summary>
        /// Computes the same hash as IdUniqueComputer() but with the given installation date in
        /// place of the live one. Passing the current InstallDate text gives the same result as the
        /// parameterless overload.
        /// </summary>
        public string IdUniqueComputer(string otherInstallationDate)
        {
            string HDSerial = HDSerialNumber();
            string MBSerial = MBSerialNumber();
            string BIOSSerial = BIOSSerialNumber();
            string BIOSVendor = BIOSManufacturer();
            string PhysicalMAC = GetPhisicalMacWithPersistence();            
            string NetBiosName = Environment.MachineName;

            IHashCalculator hashCalc = MiscIoC.Container.Resolve<IHashCalculator>();

            return hashCalc.CalculateStringHashSHA512(HDSerial + MBSerial + BIOSSerial + BIOSVendor + PhysicalMAC + otherInstallationDate + NetBiosName);
        }

        /// <summary>
        /// Returns the unhashed inputs of IdUniqueComputer keyed by name. A dictionary carries no
        /// order, so a caller rebuilding the hash must concatenate the values in IdUniqueComputer's
        /// order.
        /// </summary>
        public Dictionary<string, string> CreationParametersForIdUniqueComputer()
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>{
                {"HDSerial", HDSerialNumber()},
                {"MBSerial", MBSerialNumber()},
                {"BIOSSerial", BIOSSerialNumber()},
                {"BIOSVendor", BIOSManufacturer()},
                {"PhysicalMAC", GetPhisicalMacWithPersistence()},
                {"InstallationDate", GetInstallationDate()},
                {"NetBiosName", Environment.MachineName}
            };

            return parameters;
        }

        /// <summary>
        /// Returns the MAC stored in the first existing persistence file. When none exists, it
        /// reads the live MACs and tries to persist them, returning the live value even if every
        /// write fails.
        /// </summary>
        private string GetPhisicalMacWithPersistence()
        {
            if (ExistFileForMacPersistence())
            {
                return ReadFileOfMacPersistence();
            }
            else
            {
                string mac = GetPhysicalMACs();
                CreateFileOfMacPersistence(mac);
                return mac;
            }
        }

        private bool ExistFileForMacPersistence()
        {
            foreach (string path in MacPersistencePathList)
            {
                if (File.Exists(path))
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Returns the first existing path in list order, or null when none exists;
        /// ReadFileOfMacPersistence is reached only after ExistFileForMacPersistence found one.
        /// </summary>
        private string GetPathOfMacFilePersistence()
        {
            foreach (string path in MacPersistencePathList)
            {
                if (File.Exists(path))
                    return path;
            }

            return null;
        }

        /// <summary>
        /// Decrypts the file with Triple DES and splits the UTF-8 text into a checksum prefix and
        /// the MAC. When the checksum does not match the SHA-512 of the MAC, the live MACs are read
        /// and the file is rewritten instead.
        /// </summary>
        private string ReadFileOfMacPersistence()
        {
            string macFilePersistencePath = GetPathOfMacFilePersistence();
            byte[] encriptedData = File.ReadAllBytes(macFilePersistencePath);

            HashCalculator hashCalc = new HashCalculator();

            UTF8Encoding enc = new UTF8Encoding();
            // The IV and the key derivation must stay identical to those in
            // CreateFileOfMacPersistence, or files written earlier no longer decrypt to a matching
            // checksum.
            byte[] iv = new byte[] { 8, 7, 6, 5, 4, 3, 2, 1 };
            // The first 24 characters of the MD5 text become a 24-byte key when they are ASCII,
            // the length of a three-key Triple DES key; the 8-byte IV matches its 64-bit block.
            byte[] key = enc.GetBytes(hashCalc.getMD5Hash("MAC_PERSISTENCE_KEY_PLACEHOLDER").Substring(0, 24));

            TripleDes de = new TripleDes(key, iv);
            byte[] decryptedData = de.Decrypt(encriptedData);

            string macWithChecksum = enc.GetString(decryptedData);
            // Splitting at 128 characters requires the checksum written by
            // CreateFileOfMacPersistence to be exactly that long, since it sits directly in front
            // of the MAC with no separator.
            string checksum = macWithChecksum.Substring(0, 128);
            string mac = macWithChecksum.Substring(128);

            if (checksum != hashCalc.CalculateStringHashSHA512(mac))
            {
                string currentMac = GetPhysicalMACs();
                CreateFileOfMacPersistence(currentMac);
                return currentMac;
            }
            else
            {
                return mac;
            }
        }
        /// <summary>
        /// Stores checksum + MAC, UTF-8 encoded and encrypted with the same key and IV that
        /// ReadFileOfMacPersistence uses. The caller is not told whether the write succeeded.
        /// </summary>
        private void CreateFileOfMacPersistence(string actualMac)
        {
            HashCalculator hashCalc = new HashCalculator();

            string checksum = hashCalc.CalculateStringHashSHA512(actualMac);
            string toSave = checksum + actualMac;

            UTF8Encoding enc = new UTF8Encoding();
            byte[] iv = new byte[] { 8, 7, 6, 5, 4, 3, 2, 1 };
            byte[] key = enc.GetBytes(hashCalc.getMD5Hash("MAC_PERSISTENCE_KEY_PLACEHOLDER").Substring(0, 24));

            TripleDes de = new TripleDes(key, iv);
            byte[] data = enc.GetBytes(toSave);

            byte[] encriptedData = de.Encrypt(data);

            TrySaveDataToFile(encriptedData);
        }

        /// <summary>
        /// Tries each path in list order and stops at the first successful write.
        /// File.WriteAllBytes does not create missing folders, so a path whose Lorvivex\Licenses
        /// directory is absent throws, is skipped, and the next path is tried. It returns false
        /// when every path fails.
        /// </summary>
        private bool TrySaveDataToFile(byte[] encriptedData)
        {
            foreach (string path in MacPersistencePathList)
            {
                try
                {
                    File.WriteAllBytes(path, encriptedData);
                    return true;
                }
                catch (Exception ex) { }
            }

            return false;
        }

        /// <summary>
        /// Runs ipconfig /all without a window and returns its standard output, or an error text if
        /// the process cannot be run.
        /// </summary>
        public string NetInformation()
        {
            Process oProcess = new Process();
            oProcess.StartInfo.UseShellExecute = false;
            oProcess.StartInfo.RedirectStandardOutput = true;
            string NetInformationPerParameters;

            try
            {
                oProcess.StartInfo.FileName = "ipconfig";
                oProcess.StartInfo.Arguments = "/all";
                oProcess.StartInfo.CreateNoWindow = true;

                oProcess.Start();
                // Reading all output before WaitForExit keeps the child from blocking on a full
                // output pipe. Doubled carriage returns are collapsed into one.
                NetInformationPerParameters = Strings.Replace(oProcess.StandardOutput.ReadToEnd(), "\r\r", "\r");
                oProcess.WaitForExit();
            }
            catch (Exception ex)
            {
                return "Error al procesar";
            }

            return NetInformationPerParameters;
        }

        /// <summary>
        /// Returns "workgroup/domain" from two Win32_ComputerSystem queries, each taking the last
        /// object's value. A null, blank or failing lookup gives the Unknown text for that half
        /// only; for example, a machine with no Workgroup value yields the Unknown text, a slash
        /// and its domain.
        /// </summary>
        public string WorkgroupAndDomain()
        {
            string workgroup = string.Empty;
            string domain = string.Empty;

            try
            {

                ManagementObjectSearcher wmiGroup = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_ComputerSystem");
                foreach (ManagementObject obj in wmiGroup.Get())
                {
                    object itemValue = obj["Workgroup"];
                    if (itemValue is null)
                        workgroup = Unknown;
                    else
                    {
                        workgroup = itemValue.ToString();
                    }
                }

                if (string.IsNullOrWhiteSpace(workgroup))
                    workgroup = Unknown;
            }
            catch (Exception ex)
            {
                workgroup = Unknown;
            }

            try
            {
                ManagementObjectSearcher wmiDomain = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_ComputerSystem");
                foreach (ManagementObject obj in wmiDomain.Get())
                {
                    object itemValue = obj["Domain"];
                    if (itemValue is null)
                        domain = Unknown;
                    else
                    {
                        domain = itemValue.ToString();
                    }
                }

                if (string.IsNullOrWhiteSpace(domain))
                    domain = Unknown;
            }
            catch (Exception ex)
            {
                domain = Unknown;
            }

            return workgroup + "/" + domain;
        }

        /// <summary>
        /// Combines ComputerInfo's OS name and version with WMI's OSArchitecture as
        /// "name/version/arch". Only the WMI part falls back to the Unknown text, so an exception
        /// from ComputerInfo leaves the method.
        /// </summary>
        public string SystemOperationInfo()
        {
            string name = string.Empty;
            string version = string.Empty;
            string arch = string.Empty;

            name = _Computerinfo.OSFullName;
            version = _Computerinfo.OSVersion;

            try
            {
                ManagementObjectSearcher objOS = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_OperatingSystem");
                foreach (ManagementObject obj in objOS.Get())
                {
                    arch = Convert.ToString(obj["OSArchitecture"]);
                }
            }
            catch (Exception ex)
            {
                arch = Unknown;
            }

            return name + "/" + version + "/" + arch;
        }

        /// <summary>
        /// Reads the default value of the machine-wide http open command and the Internet Explorer
        /// Version value, joined with "/". OpenSubKey returns null for a missing key, and the
        /// resulting NullReferenceException gives the Unknown text for that half.
        /// </summary>
        public string BrowserInfo()
        {
            string name = string.Empty;
            string version = string.Empty;
            RegistryKey rKey;
            string subKey;

            try
            {
                subKey = @"SOFTWARE\Classes\http\shell\open\command";
                rKey = Registry.LocalMachine.OpenSubKey(subKey);
                name = Convert.ToString(rKey.GetValue(""));
            }
            catch (Exception ex)
            {
                name = Unknown;
            }

            try
            {
                subKey = @"SOFTWARE\Microsoft\Internet Explorer";
                rKey = Registry.LocalMachine.OpenSubKey(subKey);
                version = rKey.GetValue("Version").ToString();
            }
            catch (Exception ex)
            {
                version = Unknown;
            }

            return name + "/" + version;
        }

        /// <summary>
        /// Converts bytes to units of 1024^3, rounded to one decimal away from zero. For example,
        /// 17,000,000,000 bytes is about 15.83, giving "15.8GB", while 8,589,934,592 gives 8.0,
        /// which formats as "8GB". Convert.ToString uses the current culture, so the decimal
        /// separator can be a comma.
        /// </summary>
        public string RAMInformation()
        {
            try
            {
                return Convert.ToString(Math.Round(_Computerinfo.TotalPhysicalMemory / Math.Pow(1024, 3), 1, MidpointRounding.AwayFromZero)) + "GB";
            }
            catch (Exception ex)
            {
                return Unknown;
            }
        }

        /// <summary>
        /// Emits one line per local (DriveType 3) or network (DriveType 4) logical disk, with
        /// caption, description and free/total space converted like RAMInformation. No matching
        /// disk gives an empty string.
        /// </summary>
        public string HDInfo()
        {
            try
            {
                string caption = string.Empty;
                string desciption = string.Empty;
                string free = string.Empty;
                string total = string.Empty;
                string value = string.Empty;

                ManagementObjectSearcher objDisk = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_LogicalDisk");
                foreach (ManagementObject obj in objDisk.Get())
                {
                    string drivetype = Convert.ToString(obj["DriveType"]);
                    if (Convert.ToDouble(drivetype) == 3D | Convert.ToDouble(drivetype) == 4D)
                    {
                        caption = Convert.ToString(obj["Caption"]);
                        desciption = Convert.ToString(obj["Description"]);
                        free = Convert.ToString(obj["FreeSpace"]);
                        total = Convert.ToString(obj["Size"]);

                        ulong totalValue;
                        ulong freeValue;

                        // A size that is missing or not numeric stays as its raw text (empty for
                        // null) instead of being converted.
                        if (ulong.TryParse(free, out freeValue))
                            free = Convert.ToString(Math.Round((double)freeValue / Math.Pow(1024, 3), 1, MidpointRounding.AwayFromZero)) + "GB";

                        if (ulong.TryParse(total, out totalValue))
                            total = Convert.ToString(Math.Round((double)totalValue / Math.Pow(1024, 3), 1, MidpointRounding.AwayFromZero)) + "GB";

                        value = value + caption + " de tipo " + desciption + " " + free + "/" + total + Environment.NewLine;
                    }
                }

                return value;
            }
            catch (Exception ex)
            {
                return Unknown;
            }
        }

        /// <summary>
        /// Returns the raw ReleaseDate text of the last Win32_BIOS object, or an empty string if
        /// there is none.
        /// </summary>
        public string BIOSDate()
        {
            try
            {
                string date = string.Empty;

                ManagementObjectSearcher objBIOS = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_BIOS");
                foreach (ManagementObject obj in objBIOS.Get())
                {
                    date = Convert.ToString(obj["ReleaseDate"]);
                }

                return date;
            }
            catch (Exception ex)
            {
                return Unknown;
            }
        }

        /// <summary>
        /// Formats "Word:x Access:y Excel:z" using the container's IOfficeInfoExtractor and the
        /// Register method. An exception on any component discards the others and returns the
        /// Unknown text.
        /// </summary>
        public string OfficeInfo()
        {
            string value;
            try
            {
                IOfficeInfoExtractor extractor = MiscIoC.Container.Resolve<IOfficeInfoExtractor>();
                value = "Word:" + extractor.GetMarketingComponentVersion(OfficeInfoExtractor.OfficeComponent.Word, OfficeInfoExtractor.MethodOfExtraction.Register);
                value += " Access:" + extractor.GetMarketingComponentVersion(OfficeInfoExtractor.OfficeComponent.Access, OfficeInfoExtractor.MethodOfExtraction.Register);
                value += " Excel:" + extractor.GetMarketingComponentVersion(OfficeInfoExtractor.OfficeComponent.Excel, OfficeInfoExtractor.MethodOfExtraction.Register);

                return value;
            }
            catch (Exception ex)
            {
                return Unknown;
            }
        }

        /// <summary>
        /// Counts an adapter as physical only when its PNPDeviceID contains the PCI\ segment, so
        /// IDs such as USB\... do not qualify.
        /// </summary>
        private bool IsThisCardPhisical(ManagementBaseObject Card)
        {
            string pnpDeviceID = Card["PNPDeviceID"].ToString();
            if (pnpDeviceID.Contains("PCI\\"))
                return true;
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Both delete entries do nothing and return an empty string, which GetSysInfo passes on
        /// unchanged.
        /// </summary>
        string ISysInfoExtractor.DeleteDistributorFile()
        {
            return string.Empty;
        }
        string ISysInfoExtractor.DeleteUserFile()
        {
            return string.Empty;
        }

        /// <summary>
        /// Shared parameterless signature of every table entry; a collector must match it to be
        /// registered in _Dicc.
        /// </summary>
        private delegate string GetInfoDelegate();
    }
}
