/*
 * Detects the hosting environment once, in the constructor, and exposes each result as a read-only
 * flag. It reads the Windows product type from the registry, looks for running processes by name,
 * and checks the terminal-server flag and the prefix of SESSIONNAME.
 */
using System;
using System.Diagnostics;
using System.Linq;
using Microsoft.Win32;

namespace Lorvivex.LicenseManagementSystem.Misc.Main
{
    /// <summary>
    /// What kind of host the agent runs on: a server OS, a web server, a remote session.
    /// </summary>
    public class ServerInformation
    {
        public bool RunningInAServerOS { get; }
        public bool RunningInIIS { get; }
        public bool RunningInApache { get; }
        public bool RunningInTerminalServer { get; }
        public bool RunningInRDP { get; }
        public bool RunningInCitrix { get; }

        public ServerInformation()
        {
            // A missing SESSIONNAME becomes an empty string, so both prefix checks below are
            // false.
            string session = Environment.GetEnvironmentVariable("SESSIONNAME") ?? string.Empty;
            // The value WinNT marks a workstation. Any other non-empty value, such as ServerNT or
            // LanmanNT, counts as a server, while a missing value or a failed read counts as not a
            // server.
            RunningInAServerOS = ProductType() != "WinNT" && ProductType() != string.Empty;
            RunningInIIS = AnyProcess("w3wp", "inetinfo");
            RunningInApache = AnyProcess("httpd", "apache", "apache2");
            RunningInTerminalServer = System.Windows.Forms.SystemInformation.TerminalServerSession;
            RunningInRDP = session.StartsWith("RDP-", StringComparison.OrdinalIgnoreCase);
            RunningInCitrix = session.StartsWith("ICA-", StringComparison.OrdinalIgnoreCase);
        }

        private static string ProductType()
        {
            try
            {
                return (Registry.GetValue(@"HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\ProductOptions", "ProductType", string.Empty) ?? string.Empty).ToString();
            }
            catch (Exception)
            {
                return string.Empty;
            }
        }

        private static bool AnyProcess(params string[] names)
        {
            // Any stops at the first name that has at least one running process. Names are process
            // names given without the .exe extension.
            return names.Any(n => Process.GetProcessesByName(n).Length > 0);
        }
    }
}
