/*
 * Describes the DigiGen V4 product to the base update library through fixed property values, and
 * blocks installation while Outlook is running before deferring to the base class's check.
 */
using Lorvivex.Actualizar.LibreriaBase;
using System.Diagnostics;

namespace Lorvivex.DigigenV4Lexnet
{
    public class DigigenV4LexnetMain : LibreriaBaseMain
    {
        public DigigenV4LexnetMain()
        {
        }

        public static string ProductIdShared => "LorvivexDigigen";

        public override string Branch => "4";

        /// <summary>
        /// Returns an empty string for every UpdateInfo passed in.
        /// </summary>
        public override string this[UpdateInfo updInfo] => string.Empty;
        
        public override string ProductFriendlyName => "DigiGen V4";

        public override string ProductID => ProductIdShared;

        public override bool Requerido => false;

        public override bool SoloDescargar => false;

        public override string UninstallKey => "LorvivexDigigen_is1";

        public override AccionSiNoInstaladoEnum AccionSiNoInstalado { get => default(AccionSiNoInstaladoEnum); set => base.AccionSiNoInstalado = value; }

        public override bool CanInstallNow(ref string mensaje)
        {
            bool canInstallNow;

            // GetProcessesByName matches the name without the .exe extension, so any running
            // Outlook instance makes the length nonzero and stops the install with a message.
            if (Process.GetProcessesByName("Outlook").Length > 0)
            {
                mensaje = "Para instalar o actualizar es necesario que la el proceso 'Outlook.exe' no esté en ejecución";
                canInstallNow = false;
            }
            else
            {
                // Only when Outlook is absent do the base class's checks decide, receiving the
                // same ref message.
                canInstallNow =  base.CanInstallNow(ref mensaje);
            }
            return canInstallNow;
        }
    }
}
