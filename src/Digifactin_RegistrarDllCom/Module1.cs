/*
 * Scans the folder holding the running executable for a fixed set of DLL names and, for each
 * match, runs registrarNet.exe on that file with no window, one file at a time. The first
 * command-line argument picks the flag passed on: "-ru" forwards "-ru", while no argument, "-r",
 * an empty string or anything else forwards "-r".
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.VisualBasic.CompilerServices;

namespace Digifactin_RegistrarDllCom
{
    internal static class Module1
    {
        [STAThread]
        public static void Main()
        {
            string[] active_args = Environment.GetCommandLineArgs();

            string[] dllsToRegister = new string[]
            {
                "ObmezaAgentWrapper20.dll",
                "TormeNia.dll",
                "PririLia.dll",
                "PriviTix.dll",
                "FenbeNia.dll",
                "RalraNix.dll",
                "BelraFen.dll",
                "DalteRix.dll",
                "Quabetra.dll",
                "LorroRa.dll",
                "GartaRia.dll",
                "ObneRel.dll"
            };
            string[] arrayFile = Directory.GetFiles(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location));

            foreach (string file in arrayFile)
            {
                string fileName = Path.GetFileName(file);
                // Both names are lowered before a binary comparison, so a file named
                // "TORMENIA.DLL" on disk still matches "TormeNia.dll" in the list.
                bool mustRegister = dllsToRegister.Any(x =>
                    Operators.CompareString(x.ToLower(), fileName.ToLower(), TextCompare: false) == 0);

                if (!mustRegister)
                    continue;

                var info = new ProcessStartInfo();
                info.FileName = "registrarNet.exe";

                // GetCommandLineArgs puts the executable path at index 0, so a count of 1 means no
                // user argument was given.
                if (active_args.Count() == 1)
                {
                    info.Arguments = $"-r \"{file}\"";
                }
                else if (Operators.CompareString(active_args[1], "-r", TextCompare: false) == 0
                      || Operators.CompareString(active_args[1], string.Empty, TextCompare: false) == 0)
                {
                    info.Arguments = $"-r \"{file}\"";
                }
                else if (Operators.CompareString(active_args[1], "-ru", TextCompare: false) == 0)
                {
                    info.Arguments = $"-ru \"{file}\"";
                }
                else
                {
                    info.Arguments = $"-r \"{file}\"";
                }

                info.UseShellExecute = false;
                info.CreateNoWindow = true;

                Process p = Process.Start(info);
                // Waiting makes each registration finish before the next file is started, in the
                // order the directory listing returned them.
                p.WaitForExit();
            }
        }
    }
}
