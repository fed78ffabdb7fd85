/*
 * Runs DigifactinRegistrarDllCom.exe under mono in a scratch folder and records every call it
 * makes to registrarNet.exe there. It expects one "-r <path>" call for each of PririLia.dll and
 * lorrora.DLL, whatever the case of the extension, and no call for any other DLL. A "-ru" switch
 * on the registrar's command line is passed on in place of "-r".
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace CsTests
{
    public class DigifactinRegistrarDllComTests
    {
        // Runs the registrar in a folder holding two listed DLLs and one other; registrarNet.exe
        // there is a script that writes down the arguments of each call.
        static string[] Registrar(params string[] argumentos)
        {
            var dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "reg_" + Guid.NewGuid().ToString("N"))).FullName;
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DigifactinRegistrarDllCom.exe"), Path.Combine(dir, "DigifactinRegistrarDllCom.exe"));
            foreach (var dll in new[] { "PririLia.dll", "lorrora.DLL", "Otro.dll" }) File.WriteAllText(Path.Combine(dir, dll), "");
            // The script appends all its arguments as one line to llamadas.txt beside itself,
            // giving one line per call.
            File.WriteAllText(Path.Combine(dir, "registrarNet.exe"), "#!/bin/sh\necho \"$@\" >> \"$(dirname \"$0\")/llamadas.txt\"\n");
            // File.WriteAllText leaves the execute bit unset. Waiting for chmod makes sure the
            // registrar can start the script as a program.
            Process.Start("chmod", "+x \"" + Path.Combine(dir, "registrarNet.exe") + "\"").WaitForExit();

            var info = new ProcessStartInfo("mono", "DigifactinRegistrarDllCom.exe " + string.Join(" ", argumentos)) { WorkingDirectory = dir, UseShellExecute = false };
            using (var p = Process.Start(info)) p.WaitForExit();
            var llamadas = File.ReadAllLines(Path.Combine(dir, "llamadas.txt"));
            // A case-insensitive sort fixes the order whatever order the registrar used, putting
            // "lorrora" before "PririLia".
            Array.Sort(llamadas, StringComparer.OrdinalIgnoreCase);
            Directory.Delete(dir, true);
            return llamadas;
        }

        [Fact]
        public void ListedDlls_AreRegisteredOneByOne()
        {
            var llamadas = Registrar();
            // Exactly two calls are made: Otro.dll is present in the folder but is not registered.
            Assert.Equal(2, llamadas.Length);
            Assert.Matches("^-r .*/lorrora.DLL$", llamadas[0]);
            Assert.Matches("^-r .*/PririLia.dll$", llamadas[1]);
        }

        [Fact]
        public void SwitchRu_IsPassedOn_AndAnUnknownSwitchRegisters()
        {
            Assert.All(Registrar("-ru"), l => Assert.StartsWith("-ru ", l));
            // An unrecognised switch falls back to plain "-r" registration.
            Assert.All(Registrar("-x"), l => Assert.StartsWith("-r ", l));
        }
    }
}
