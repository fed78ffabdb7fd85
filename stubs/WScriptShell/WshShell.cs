// Stand-in for the Windows Script Host shell object (ProgId WScript.Shell), part of Windows: only
// the members the suite calls (034 and 050 put shortcuts on the desktop). SpecialFolders maps the
// shell's folder names to the .NET special folders; a shortcut is saved as a text file at its path,
// one "Property=value" line per field, since .lnk files are a Windows shell format.
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace IWshRuntimeLibrary
{
    [ComVisible(true), ProgId("WScript.Shell")]
    public class WshShell
    {
        public SpecialFolders SpecialFolders { get; } = new SpecialFolders();

        public WshShortcut CreateShortcut(string pathLink) => new WshShortcut(pathLink);
    }

    public class SpecialFolders
    {
        public string this[string name]
        {
            get
            {
                Environment.SpecialFolder folder;
                return Enum.TryParse(name, true, out folder) ? Environment.GetFolderPath(folder) : string.Empty;
            }
        }
    }

    public class WshShortcut
    {
        public WshShortcut(string fullName) { FullName = fullName; }

        public string FullName { get; }
        public string TargetPath { get; set; } = string.Empty;
        public string Arguments { get; set; } = string.Empty;
        public string WorkingDirectory { get; set; } = string.Empty;
        public string IconLocation { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public int WindowStyle { get; set; } = 1;

        public void Save()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(FullName)));
            File.WriteAllLines(FullName, new[] {
                "TargetPath=" + TargetPath, "Arguments=" + Arguments, "WorkingDirectory=" + WorkingDirectory,
                "IconLocation=" + IconLocation, "Description=" + Description, "WindowStyle=" + WindowStyle });
        }
    }
}
