/*
 * Describes the Outlook add-in as an updatable product to the update library's base class,
 * supplying fixed identifiers, a per-product folder built from the configured additional-files
 * folder, and an install check that refuses while Outlook runs.
 */
using Lorvivex.Actualizar.LibreriaBase;

namespace Lorvivex.Digigen.Nexo.Addin.Outlook
{
    public class LorvivexDigigenNexoAddinOutlookMain : LibreriaBaseMain
    {
        public LorvivexDigigenNexoAddinOutlookMain()
        {
        }

        public override string ProductID
        {
            get { return "lorvivex.digigen.nexo.addin.outlook"; }
        }

        public override string Branch
        {
            get { return "4"; }
        }

        public override string UninstallKey
        {
            get { return "DigiGenOutlookAddin_is1"; }
        }

        public override bool Requerido
        {
            get { return false; }
        }

        public override bool SoloDescargar
        {
            get { return false; }
        }

        /// <summary>
        /// The updInfo argument is ignored; the result is the configured folder joined with
        /// ProductID, e.g. "C:\Extra" gives "C:\Extra\lorvivex.digigen.nexo.addin.outlook", while a
        /// null or empty folder gives an empty string instead of a bare product path.
        /// </summary>
        public override string this[UpdateInfo updInfo]
        {
            get
            {
                string PathDirectorioServidor;
                var pathBase = _confUtl.CarpetaArchivosAdicionales;
                if (string.IsNullOrEmpty(pathBase))
                    PathDirectorioServidor = string.Empty;
                else
                    PathDirectorioServidor = System.IO.Path.Combine(pathBase, this.ProductID);
                return PathDirectorioServidor;
            }
        }

        public override string ProductFriendlyName
        {
            get { return "DigiGen Nexo - Complemento Outlook"; }
        }

        public override bool CanInstallNow(ref string mensaje)
        {
            // The name is matched without ".exe", so any running Outlook instance blocks
            // installation and the base check is never reached.
            if (System.Diagnostics.Process.GetProcessesByName("Outlook").Length > 0)
            {
                //es necesario que el proceso Outlook se haya cerrado para poder instalar o actualizar
                mensaje = "Para instalar o actualizar es necesario que la el proceso 'Outlook.exe' no esté en ejecución";
                // mensaje is overwritten only here; otherwise the base class sets it.
                return false;
            }
            else
                return base.CanInstallNow(ref mensaje);
        }
    }
}
