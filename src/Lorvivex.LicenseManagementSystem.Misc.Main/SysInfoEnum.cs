/*
 * Lists the kinds of system information that can be requested and declares the extractor contract
 * that returns each one as a string. The contract also has direct calls for the NetBIOS name, the
 * computer identifier and its creation parameters, and the two delete actions.
 */
using System.Collections.Generic;

namespace Lorvivex.LicenseManagementSystem.Misc
{
    /// <summary>
    /// The pieces of system information that SysInfoExtractor.GetSysInfo can give; the licence
    /// server names them in a ping profile.
    /// </summary>
    public enum SysInfoEnum
    {
        /// <summary>
        /// Members get values counting up from 0 in declaration order, so inserting or reordering a
        /// member renumbers every member after it.
        /// </summary>
        HDSerialNumber,
        MBSerialNumber,
        BIOSSerialNumber,
        BIOSManufacturer,
        PhysicalMACs,
        InstallationDate,
        NetBIOSName,
        IdUniqueComputer,
        NetInformation,
        WorkgroupAndDomain,
        SystemOperationInfo,
        BrowserInfo,
        RAMInfo,
        HDInfo,
        BIOSDate,
        OfficeInfo,
        DeleteUserFile,
        DeleteDistributorFile
    }

    public interface ISysInfoExtractor
    {
        string GetSysInfo(SysInfoEnum SysInfoEnumeration);
        string NetBIOSName();
        string IdUniqueComputer();
        string IdUniqueComputer(string otherInstallationDate);
        Dictionary<string, string> CreationParametersForIdUniqueComputer();
        string DeleteUserFile();
        string DeleteDistributorFile();
    }
}
