using System.Collections.Generic;
using Microsoft.Win32;

namespace Lorvivex.LicenseManagementSystem.Misc.Main
{
    public interface IOfficeInfoExtractor
    {
        string GetMarketingComponentVersion(OfficeInfoExtractor.OfficeComponent component, OfficeInfoExtractor.MethodOfExtraction method);
    }

    /// <summary>
    /// The Office version of an installed component, read from its ProgId's CurVer in the registry.
    /// </summary>
    public class OfficeInfoExtractor : IOfficeInfoExtractor
    {
        public enum OfficeComponent { Word, Access, Excel }
        public enum MethodOfExtraction { Register }

        private static readonly Dictionary<string, string> MarketingNames = new Dictionary<string, string>
        {
            {"11", "2003"}, {"12", "2007"}, {"14", "2010"}, {"15", "2013"}, {"16", "2016"}
        };

        public string GetMarketingComponentVersion(OfficeComponent component, MethodOfExtraction method)
        {
            object curVer = Registry.GetValue(@"HKEY_CLASSES_ROOT\" + component + @".Application\CurVer", string.Empty, null);
            if (curVer == null)
                return "Desconocido";
            string version = curVer.ToString().Substring(curVer.ToString().LastIndexOf('.') + 1);
            return MarketingNames.ContainsKey(version) ? MarketingNames[version] : version;
        }
    }

    /// <summary>
    /// The keys the agents before IdUnique identified this computer with, sent to the server so it
    /// can carry their licences over.
    /// </summary>
    public class DeprecatedIDUniqueCalculator
    {
        public List<string> CalcularClaves()
        {
            SysInfoExtractor info = new SysInfoExtractor();
            HashCalculator hash = new HashCalculator();
            return new List<string>
            {
                hash.getMD5Hash(info.HDSerialNumber() + info.NetBIOSName()),
                hash.getMD5Hash(info.MBSerialNumber() + info.BIOSSerialNumber()),
                hash.getMD5Hash(info.GetPhysicalMACs())
            };
        }
    }
}
