/*
 * Drives the updater's modules against a throwaway environment. The constructor creates a
 * temporary folder holding an ini file with a data path, points windir at it and starts with an
 * empty update list. Each test fakes an installation by writing DisplayVersion under the module's
 * Uninstall key and deletes that key in finally, so the next module or test finds it absent. The
 * class itself is the IHashUpdateInfo passed to DigiIdentidadMain, so a test changes the branches
 * that module sees by assigning UpdatesInfo.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml;
using Lorvivex.Actualizar.LibreriaBase;
using Lorvivex.Enlace.Actualizar;
using Microsoft.Win32;
using Xunit;

namespace CsTests
{
    /// <summary>
    /// The updater's product modules (002 011 013 019 020 023 026 028 029 041 047 048) on the base
    /// library 012. Windows folder (windir): a new folder with Lorvivex.ini; installed products: their
    /// Uninstall keys in Mono's registry.
    /// </summary>
    [Collection("Actualizador")]
    public class ProductModulesTests : IHashUpdateInfo
    {
        /// <summary>
        /// Each module's UninstallKey is appended directly to this path, so the trailing backslash
        /// is needed.
        /// </summary>
        private const string UninstallPath = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\";
        private readonly string _dir;

        public UpdatesInfo UpdatesInfo { get; set; }

        public ProductModulesTests()
        {
            // A GUID-named folder gives each test instance its own ini file and data path.
            _dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "mod_" + Guid.NewGuid().ToString("N"))).FullName;
            File.WriteAllText(Path.Combine(_dir, "Lorvivex.ini"), "[Otros]\nrutadatos=" + Path.Combine(_dir, "Datos") + "\n");
            // windir is set for the whole process, so modules that read it during this test find
            // the ini written above. The shared Collection attribute keeps the classes in that
            // collection from running in parallel with each other.
            Environment.SetEnvironmentVariable("windir", _dir);
            UpdatesInfo = Lista();
        }

        /// <summary>
        /// Wraps the given product elements in an updates root. Called with no arguments, it gives
        /// an empty list.
        /// </summary>
        private static UpdatesInfo Lista(params string[] productos)
        {
            var doc = new XmlDocument();
            doc.LoadXml("<updates>" + string.Concat(productos) + "</updates>");
            return new UpdatesInfo(doc);
        }

        /// <summary>
        /// Builds one product element with name and branch attributes and version, setup-url and
        /// hash children.
        /// </summary>
        private static string Producto(string nombre, string rama, string version) =>
            $"<product name='{nombre}' branch='{rama}'><version>{version}</version><setup-url>http://x/{nombre}.exe</setup-url><hash>h</hash></product>";

        private static void Instalar(LibreriaBaseMain producto, string version)
        {
            // CreateSubKey opens the key if it already exists, so calling this again only
            // overwrites the version, which the branch test relies on.
            using (var key = Registry.LocalMachine.CreateSubKey(UninstallPath + producto.UninstallKey))
                key.SetValue("DisplayVersion", version);
        }

        /// <summary>
        /// Passing false means no exception is thrown when the key is already gone.
        /// </summary>
        private static void Desinstalar(LibreriaBaseMain producto) =>
            Registry.LocalMachine.DeleteSubKeyTree(UninstallPath + producto.UninstallKey, false);

        [Fact]
        public void EachModule_SaysItIsInstalled_ItsVersion_AndThatANewerOneIsAnUpdate()
        {
            var enlace = new EnlaceMain();
            var digiIdentidad = new Lorvivex.DigiIdentidad.DigiIdentidadMain(this);
            var modulos = new LibreriaBaseMain[] {
                new Lorvivex.VelraNo.Actualizar.VelraNoMain(enlace), new Lorvivex.DigigenV4Lexnet.DigigenV4LexnetMain(),
                new Lorvivex.Integracion.DigiIdentidad.EscanIdentidad.IntegracionMain(digiIdentidad),
                new Lorvivex.Integracion.DigiIdentidad.EnlaceLorvivex.IntegracionMain(enlace, digiIdentidad), digiIdentidad,
                new Lorvivex.Digigen.Nexo.LorvivexDigigenNexoMain(), new Lorvivex.Digigen.Nexo.Addin.Outlook.LorvivexDigigenNexoAddinOutlookMain(),
                new Lorvivex.Enlace.gestion.Addins.EnlaceGestionAddinsMain(enlace), new Lorvivex.NexoEscanIdentidad.NexoEscanIdentidadMain(),
                new Lorvivex.EscanIdentidad.Visor.EscanIdentidadVisorMain(), new Lorvivex.NexoDocumentosUnidos.NexoDocumentosUnidosMain() };
            foreach (var modulo in modulos)
            {
                Assert.False(modulo.EstaInstalado(), modulo.ProductID);
                Instalar(modulo, "4.0.0.20");
                // The finally removes the key even when an assertion fails, so the module does not
                // stay installed for the tests that follow.
                try
                {
                    string msg = "";
                    var upd = new UpdateInfo { Product = modulo.ProductID, Branch = modulo.Branch, Version = "4.0.0.21", SetupUrl = "http://x/setup.exe" };
                    Assert.True(modulo.EstaInstalado(), modulo.ProductID);
                    Assert.Equal("4.0.0.20", modulo.GetVersionInstalada());
                    Assert.True(modulo.ComprobarActualizaciones(upd, ref msg), msg);
                    Assert.True(modulo.HayActualizaciones, modulo.ProductID);
                    Assert.Equal("setup.exe", Path.GetFileName(modulo.PathActualizacion));
                }
                finally { Desinstalar(modulo); }
            }
        }

        [Fact]
        public void DigiIdentidad_StaysOnItsBranchUnlessTheLicenceAgentAllowsTheNext()
        {
            var modulo = new Lorvivex.DigiIdentidad.DigiIdentidadMain(this);
            // Lists branches 4 and 5. With 3.2 installed, neither branch fits and asking for
            // Branch is expected to throw. With 4.1 or 5.0 installed, the answer is the matching
            // branch.
            UpdatesInfo = Lista(Producto("DigiIdentidad", "4", "4.0"), Producto("DigiIdentidad", "5", "5.0"));
            // The agent's IoC file where an installation puts it (ALLUSERSPROFILE); without it the agent waits on a message box.
            string ioc = Directory.CreateDirectory(Path.Combine(_dir, "Lorvivex", "licenses", "IoC")).FullName;
            File.Copy(Path.Combine(AppContext.BaseDirectory, "IoC", "AgentUnity.Config"), Path.Combine(ioc, "AgentUnity.Config"));
            // Pointing ALLUSERSPROFILE at the temporary folder makes the agent find the IoC file
            // copied above.
            Environment.SetEnvironmentVariable("ALLUSERSPROFILE", _dir);
            Instalar(modulo, "3.2");
            try
            {
                // The agent beside the program finds no licence file (the licence server refuses): it throws.
                Assert.Contains("licencias", Assert.ThrowsAny<Exception>(() => modulo.Branch).Message);
                Instalar(modulo, "4.1");
                // 4.1 falls under branch 4, so no licence check is needed for the answer.
                Assert.Equal("4", modulo.Branch);
                // An older branch still listed is never offered: the installed one is the lowest not below it.
                Instalar(modulo, "5.0");
                Assert.Equal("5", modulo.Branch);
            }
            finally { Desinstalar(modulo); }
        }

        [Fact]
        public void NexoEscanIdentidad_ACopyFromTheWindowsXpLineMovesBranchAtTheSameVersion()
        {
            var modulo = new Lorvivex.NexoEscanIdentidad.NexoEscanIdentidadMain();
            string msg = "";
            var upd = new UpdateInfo { Product = modulo.ProductID, Branch = "", Version = "2.0.0.10", SetupUrl = "http://x/s.exe" };
            Instalar(modulo, "2.0.0.10");
            try
            {
                // The installed entry alone gives no branch, so the module reports an empty
                // string.
                Assert.Equal("", modulo.Branch);
                Assert.True(modulo.ComprobarActualizaciones(upd, ref msg));
                Assert.True(modulo.HayActualizaciones);
                Instalar(modulo, "2.0.0.13");
                upd.Version = "2.0.0.13";
                Assert.True(modulo.ComprobarActualizaciones(upd, ref msg));
                Assert.False(modulo.HayActualizaciones);
            }
            finally { Desinstalar(modulo); }
        }

        [Fact]
        public void Enlace_StagesAnEarlyDownloadUntilItsInstallDate()
        {
            var enlace = new EnlaceMain();
            // The install date is three days ahead, so the download is expected to go into a
            // DescargaFTP subfolder named after the version. When the install date is today, it
            // goes into DescargaFTP itself.
            var upd = new UpdateInfo { Product = "lorvivex.enlace", Version = "2026.12.01.00.00", InstallOnDate = DateTime.Today.AddDays(3) };
            Assert.False(enlace.EstaInstalado());
            // With the Enlace module not installed, it is expected only to download.
            Assert.True(enlace.SoloDescargar);
            Assert.EndsWith(Path.Combine("DescargaFTP", "2026.12.01.00.00"), enlace[upd]);
            upd.InstallOnDate = DateTime.Today;
            Assert.EndsWith("DescargaFTP", enlace[upd]);
        }

        [Fact]
        public void WithoutEnlace_LibrariesTakeTheNet4Branch_AndDigigenV4IsNeverInstalledAnew()
        {
            var enlace = new EnlaceMain();
            var digiIdentidad = new Lorvivex.DigiIdentidad.DigiIdentidadMain(this);
            var integracion = new Lorvivex.Integracion.DigiIdentidad.EnlaceLorvivex.IntegracionMain(enlace, digiIdentidad);
            // With no Enlace installation, both library modules expect the net4 branch.
            Assert.Equal("net4", new Lorvivex.VelraNo.Actualizar.VelraNoMain(enlace).Branch);
            Assert.Equal("net4", new Lorvivex.Enlace.gestion.Addins.EnlaceGestionAddinsMain(enlace).Branch);
            // The Enlace integration gets 3xbis and must do nothing when it is absent.
            Assert.Equal("3xbis", integracion.Branch);
            Assert.Equal(AccionSiNoInstaladoEnum.NoHacerNada, integracion.AccionSiNoInstalado);
            Assert.Equal("3x", new Lorvivex.Integracion.DigiIdentidad.EscanIdentidad.IntegracionMain(digiIdentidad).Branch);
            // DigiIdentidad's major version is compared as a number: 10 is past 3.
            Instalar(digiIdentidad, "10.1");
            Instalar(integracion, "3.0.0.2");
            try
            {
                Assert.Equal("3x", new Lorvivex.Integracion.DigiIdentidad.EscanIdentidad.IntegracionMain(digiIdentidad).Branch);
                Assert.Equal("3x", integracion.InstalledBranch);
            }
            finally { Desinstalar(digiIdentidad); Desinstalar(integracion); }

            // Even with AccionSiNoInstalado set to Instalar, the module is not installed and is
            // expected to report no update for 4.1.
            var digigen = new Lorvivex.DigigenV4Lexnet.DigigenV4LexnetMain { AccionSiNoInstalado = AccionSiNoInstaladoEnum.Instalar };
            string msg = "";
            Assert.True(digigen.ComprobarActualizaciones(new UpdateInfo { Product = digigen.ProductID, Version = "4.1", SetupUrl = "http://x/d.exe" }, ref msg));
            Assert.False(digigen.HayActualizaciones);
            // The expected installer switch turns off the Word and Outlook add-in tasks.
            Assert.Equal("/MERGETASKS=\"!InstalarAddinWord,!InstalarAddinOutlook\"", new Lorvivex.Digigen.Nexo.LorvivexDigigenNexoMain().GetInstallerAdditionalCommandLineArguments());
        }

        [Fact]
        public void IntegracionEscanIdentidad_IsActiveOnlyWhenDigiIdentidadsSettingsSaySo()
        {
            var integracion = new Lorvivex.Integracion.DigiIdentidad.EscanIdentidad.IntegracionMain(new Lorvivex.DigiIdentidad.DigiIdentidadMain(this));
            // The integration reads these values under the current user's key. The other two
            // values name the dll and class, and Activated decides the result: "true" gives active
            // and "False" gives inactive.
            using (var key = Registry.CurrentUser.CreateSubKey(@"Software\Lorvivex\DigiIdentidad\NtnDocumentoIdentidadExternalProcessing"))
            {
                key.SetValue("FilenameWithoutPath", "Lorvivex.DigiIdentidad.Integracion.EscanIdentidad.dll");
                key.SetValue("ClassName", "Lorvivex.DigiIdentidad.Integracion.EscanIdentidad.NtnDocumentoIdentidadExternalProcessing");
                key.SetValue("Activated", "true");
                Assert.True(integracion.IntegracionActivada);
                key.SetValue("Activated", "False");
                Assert.False(integracion.IntegracionActivada);
            }
        }
    }
}
