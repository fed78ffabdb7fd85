/*
 * Covers hot-folder profiles. A HotFolderConfig is saved with GuardarConfiguracion, found again in
 * FactoriaHotFolderConfig's file list and read back. The tests also check what a missing profile
 * file gives, and the order in which ValidarConfiguracion reports missing fields. Validation
 * returns one message string at a time, or "Ok" when nothing is missing. The validation test fills
 * in one more field per step to reach the next message.
 */
using System;
using System.IO;
using System.Linq;
using Lorvivex.DigiFactIn.HotFolder.Config;
using Xunit;

namespace CsTests
{
    public class LorvivexDigiFactInHotFolderConfigTests
    {
        [Fact]
        public void Profile_IsSavedListedAndLoadedBack()
        {
            var factoria = new FactoriaHotFolderConfig();
            // A random name ensures that Single finds only this profile among any others already
            // saved on the machine.
            var nombre = "Test" + Guid.NewGuid().ToString("N");
            var config = new HotFolderConfig { NombreHotFolder = nombre, RutaCarpetaMonitorizar = Path.GetTempPath() };
            // Setting a certificate value makes the reloaded device report EstaCertificado. No
            // encryption password is set, so EstaEncriptado stays false.
            config.DispositivoDefecto.Certificado = "0A1B2C";
            config.Dispositivos.Add(new Dispositivo { UsuarioDispositivo = "escaner" });
            config.GuardarConfiguracion();
            var archivo = factoria.ObtenerArchivosConfiguracion().Single(a => a.NombreHotFolder == nombre);
            try
            {
                var leida = factoria.ObtenerConfiguracionArchivo(archivo.RutaFileConfigHotFolder);
                Assert.Equal(nombre, leida.NombreHotFolder);
                Assert.Equal(Path.GetTempPath(), leida.RutaCarpetaMonitorizar);
                Assert.True(leida.DispositivoDefecto.EstaCertificado);
                Assert.False(leida.DispositivoDefecto.EstaEncriptado);
                Assert.Equal("escaner", leida.Dispositivos.Single().UsuarioDispositivo);
            }
            finally { File.Delete(archivo.RutaFileConfigHotFolder); }
        }

        [Fact]
        public void MissingProfile_GivesAnEmptyConfiguration()
        {
            // A missing file does not throw. It yields defaults: an empty string for the folder
            // and no devices.
            var config = new FactoriaHotFolderConfig().ObtenerConfiguracionArchivo(Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml"));
            Assert.Equal("", config.RutaCarpetaMonitorizar);
            Assert.Empty(config.Dispositivos);
        }

        [Fact]
        public void Validation_ReportsTheFirstMissingField()
        {
            var config = new HotFolderConfig();
            Assert.Equal("No se ha definido la carpeta a monitorizar.", config.ValidarConfiguracion());
            config.RutaCarpetaMonitorizar = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            // A folder that does not exist gets the no-access message rather than the not-defined
            // one.
            Assert.StartsWith("No se tiene acceso", config.ValidarConfiguracion());
            config.RutaCarpetaMonitorizar = Path.GetTempPath();
            Assert.Contains("Productor PDF", config.ValidarConfiguracion());
            config.DispositivoDefecto.MetadatoProductorPdf = "Scanner";
            Assert.Contains("Aplicación PDF", config.ValidarConfiguracion());
            config.DispositivoDefecto.MetadatoAplicacionPdf = "Xerox";
            // With both PDF metadata fields filled in, the next demand is the encryption password.
            Assert.StartsWith("Es necesario rellenar el campo Contraseña Encriptación", config.ValidarConfiguracion());
            config.DispositivoDefecto.PassWordEncriptacion = "clave";
            Assert.Contains("Usuario Windows", config.ValidarConfiguracion());
            config.DispositivoDefecto.UsuarioDispositivo = "escaner";
            Assert.Equal("Ok", config.ValidarConfiguracion());
        }

        [Fact]
        public void Validation_WaivesProtectionForCanonDevices()
        {
            var config = new HotFolderConfig { RutaCarpetaMonitorizar = Path.GetTempPath() };
            config.DispositivoDefecto.MetadatoProductorPdf = "Scanner";
            // Only the application metadata differs from the validation test. With this value,
            // validation passes without any encryption password.
            config.DispositivoDefecto.MetadatoAplicacionPdf = "canon iR-ADV C5535";
            config.DispositivoDefecto.UsuarioDispositivo = "escaner";
            Assert.Equal("Ok", config.ValidarConfiguracion());
        }
    }
}
