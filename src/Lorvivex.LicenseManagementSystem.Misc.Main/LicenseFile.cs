/*
 * Holds a licence as a root node that identifies the computer and a list of product entries, which
 * the check methods filter in memory. Both checks use one private filter. It matches the program
 * name ignoring case and surrounding spaces, the exact major version, and any mode at or above the
 * one asked for. The execute check then drops expired entries and returns details of the
 * highest-mode entry left. The update check only asks whether any match still has update rights.
 * The remaining types are plain property holders marked Serializable, plus an exception that
 * carries a message.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Lorvivex.LicenseManagementSystem.Misc
{
    public interface ILicenseFile
    {
        LicenseRootNode RootNode { get; set; }
        List<LicenseDataNode> DataNodes { get; set; }
        bool CheckIdUnique(string IdUnique);
        LicenseCheckExecuteVersionInfo CheckForExecuteVersion(string ProgramName, int MayorVersion, int IdProductMode);
        bool ChekForUpdateVersion(string ProgramName, int MayorVersion, int IdProductMode);
    }

    /// <summary>
    /// The licence file the server issues for one computer (XML, then encrypted): whose it is and
    /// the products it may run.
    /// </summary>
    [Serializable]
    public class LicenseFile : ILicenseFile
    {
        /// <summary>
        /// Both properties start non-null, so a fresh instance makes the checks return null and
        /// false instead of throwing.
        /// </summary>
        public LicenseRootNode RootNode { get; set; } = new LicenseRootNode();
        public List<LicenseDataNode> DataNodes { get; set; } = new List<LicenseDataNode>();

        /// <summary>
        /// This is an exact, case-sensitive ordinal comparison, and a null IdUnique on the root
        /// matches only a null argument.
        /// </summary>
        public bool CheckIdUnique(string IdUnique)
        {
            return RootNode.IdUnique == IdUnique;
        }

        /// <summary>
        /// Nothing when no licence in force covers the program, major version and mode; else the
        /// one of the highest mode.
        /// </summary>
        public LicenseCheckExecuteVersionInfo CheckForExecuteVersion(string ProgramName, int MayorVersion, int IdProductMode)
        {
            // For example, take entries of mode 1, 2 and 3 where mode 2 has expired, and ask with
            // IdProductMode 2. The filter keeps 2 and 3, the date check drops 2, and mode 3 is
            // returned. A null CaducityDate never expires, and the comparison uses local time.
            LicenseDataNode node = Matching(ProgramName, MayorVersion, IdProductMode)
                .Where(n => n.CaducityDate == null || n.CaducityDate > DateTime.Now)
                .OrderByDescending(n => n.IdProductMode).FirstOrDefault();
            if (node == null)
                return null;
            // ExpireDate uses the current culture's default date format and is empty when the
            // licence has no expiry. AdditionalData refers to the node's own list.
            return new LicenseCheckExecuteVersionInfo
            {
                ExpireDate = node.CaducityDate.HasValue ? node.CaducityDate.Value.ToString() : string.Empty,
                LicenseType = node.LicenseTypeName,
                ProductMode = node.ProductMode,
                AdditionalData = node.AdditionalData
            };
        }

        /// <summary>
        /// Returns true if any matching entry has no update limit or a limit still in the future.
        /// CaducityDate is not looked at here, so an expired licence can still allow updates.
        /// </summary>
        public bool ChekForUpdateVersion(string ProgramName, int MayorVersion, int IdProductMode)
        {
            return Matching(ProgramName, MayorVersion, IdProductMode)
                .Any(n => n.UpdateLimitDate == null || n.UpdateLimitDate > DateTime.Now);
        }

        private IEnumerable<LicenseDataNode> Matching(string ProgramName, int MayorVersion, int IdProductMode)
        {
            // Both names are trimmed and upper-cased with the current culture, so " Word " matches
            // "WORD". A null name on either side throws when the sequence is enumerated. The
            // filter is lazy and runs again each time its result is enumerated.
            return DataNodes.Where(n => n.ProgramName.Trim().ToUpper() == ProgramName.Trim().ToUpper()
                                        && n.MayorVersion == MayorVersion && n.IdProductMode >= IdProductMode);
        }
    }

    [Serializable]
    public class LicenseRootNode
    {
        public string IdUnique { get; set; }
        public DateTime CreationFileDate { get; set; }
    }

    [Serializable]
    public class LicenseDataNode
    {
        public string ProgramName { get; set; }
        public int MayorVersion { get; set; }
        public int IdProductMode { get; set; }
        public string ProductMode { get; set; }
        public string LicenseTypeName { get; set; }
        /// <summary>
        /// Null means the licence never expires for execution.
        /// </summary>
        public DateTime? CaducityDate { get; set; }
        /// <summary>
        /// Null means updates are allowed with no limit.
        /// </summary>
        public DateTime? UpdateLimitDate { get; set; }
        /// <summary>"Key#Value" pairs handed to the program.</summary>
        public List<string> AdditionalData { get; set; } = new List<string>();
    }

    public class LicenseCheckExecuteVersionInfo
    {
        public string ExpireDate { get; set; }
        /// <summary>As the server names it: "Demo Cliente", "Final Cliente"...</summary>
        public string LicenseType { get; set; }
        public string ProductMode { get; set; }
        public List<string> AdditionalData { get; set; } = new List<string>();
    }

    /// <summary>The client's login, kept in Client.bin.</summary>
    [Serializable]
    public class DataClient
    {
        public string UserName { get; set; }
        public string Password { get; set; }
        public DateTime CreationDate { get; set; }
    }

    /// <summary>One entry of IdH.bin: an IdUnique and the values it was made from.</summary>
    [Serializable]
    public class IdUniqueComputerGenerationInfo
    {
        public string IdUniqueComputer { get; set; }
        public Dictionary<string, string> CreationParameters { get; set; }
        public DateTime? CreationDate { get; set; }
    }
}

namespace Lorvivex.LicenseManagementSystem.Misc.Main
{
    public class SerializationLicenseFileProblemException : Exception
    {
        public SerializationLicenseFileProblemException(string message) : base(message) { }
    }
}
