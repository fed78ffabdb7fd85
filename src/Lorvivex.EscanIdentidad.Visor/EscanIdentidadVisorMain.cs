/*
 * Describes one updatable product to the shared update library by overriding its settings: a fixed
 * product id, display name, uninstall key and server subfolder, and flags marking it optional,
 * installed rather than only downloaded, and uninstalled before a downgrade. The update branch is
 * picked from the operating system, while the branch of the installed copy is picked from its
 * version number. Installing waits until no windows from GetWordMainWindows are open. Both
 * update-check overloads run DoBranchCheck after the base check succeeds.
 */
using System.IO;
using Lorvivex.Actualizar.LibreriaBase;

namespace Lorvivex.EscanIdentidad.Visor
{
    public class EscanIdentidadVisorMain : LibreriaBaseMain
    {
        public EscanIdentidadVisorMain()
            : base()
        {
        }

        public static string ProductIdShared
        {
            get
            {
                return "LorvivexVisor";
            }
        }

        public override string Branch
        {
            get
            {
                // Hosts where WindowsXP_o_Anterior is true use the "windowsXP" branch; all others
                // get an empty branch name.
                if (new ClsSistemaOperativo().WindowsXP_o_Anterior())
                {
                    return "windowsXP";
                }
                else
                {
                    return string.Empty;
                }
            }
        }

        protected override string GetBranch_of_local_version()
        {
            if (new ClsVersionString().MenorIgualQue(
                this.GetVersionInstalada(),
                "2.0.0.12"))
            {
                return "windowsXP";
            }
            else
            {
                return base.GetBranch_of_local_version();
            }
        }

        public override bool MustUninstalltoDowngrade
        {
            get
            {
                return true;
            }
        }

        [System.Runtime.CompilerServices.IndexerName("PathDirectorioServidor")]
        public override string this[UpdateInfo updInfo]
        {
            get
            {
                var basePath = this._confUtl.CarpetaArchivosAdicionales;
                // Path.Combine with an empty base would return the bare relative "LorvivexVisor",
                // so an unset folder gives an empty path instead.
                if (string.IsNullOrEmpty(basePath)) { return string.Empty; }

                return Path.Combine(basePath, "LorvivexVisor");
            }
        }

        public override string ProductFriendlyName
        {
            get
            {
                return "Nexo Escan Identidad Visor";
            }
        }

        public override string ProductID
        {
            get
            {
                // Returns the static id, so instance and static callers see the same value.
                return ProductIdShared;
            }
        }

        public override bool Requerido
        {
            get
            {
                return false;
            }
        }

        public override bool SoloDescargar
        {
            get
            {
                return false;
            }
        }

        public override string UninstallKey
        {
            get
            {
                return "LorvivexVisor_is1";
            }
        }

        public override bool CanInstallNow(ref string mensaje)
        {
            // Installing can start only when the window list is empty; mensaje is not changed.
            var winCount = (new ClsVentanas()).GetWordMainWindows().Count;
            return winCount == 0;
        }

        public override bool Actualizar(
            RestartCheckUpdatesEnum restartCheckUpdates,
            bool verySilent,
            ref string strMensajeError)
        {
            return base.Actualizar(restartCheckUpdates, verySilent, ref strMensajeError);
        }

        public override bool ComprobarActualizaciones(ref string strMensajeError)
        {
            bool blnResultado = base.ComprobarActualizaciones(ref strMensajeError);

            // When the base check fails, its result is returned with no branch check.
            if (blnResultado)
            {
                DoBranchCheck();
            }

            return blnResultado;
        }

        public override bool ComprobarActualizaciones(UpdateInfo updInfo, ref string strMensajeError)
        {
            bool blnResultado = base.ComprobarActualizaciones(updInfo, ref strMensajeError);

            if (blnResultado)
            {
                DoBranchCheck();
            }

            return blnResultado;
        }
    }
}
