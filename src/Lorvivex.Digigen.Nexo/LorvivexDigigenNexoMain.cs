/*
 * Describes one updatable product to the update library's base class. It supplies fixed identity
 * values, derives the installed branch from the major version number and builds the server folder
 * from the configured additional-files folder plus the product ID. It refuses installation while
 * Outlook runs and passes extra installer arguments. Both update checks run the base checks before
 * the branch check.
 */
using System;
using Lorvivex.Actualizar.LibreriaBase;

namespace Lorvivex.Digigen.Nexo
{
    public class LorvivexDigigenNexoMain:LibreriaBaseMain
    {
        public LorvivexDigigenNexoMain(): base()
        {
        }

        public override string ProductID
        {
            get
            {
                return "lorvivex.digigen.nexo";
            }
        }

        public override string Branch
        {
            get
            {
                return "4";
            }
        }

        protected override string GetBranch_of_local_version()
        {
            string
               strrama = string.Empty,
               strVerInstalada = this.GetVersionInstalada();

            if (string.IsNullOrEmpty(strVerInstalada))
                strrama = string.Empty;
            else
            {
                // System.Version needs at least a major.minor string; a bare "4" or non-numeric
                // text makes this constructor throw.
                System.Version ver1 = new System.Version(strVerInstalada);
                strrama = ver1.Major.ToString();
            }

            return strrama;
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
                return "LorvivexDigigen_Nexo_is1";
            }
        }

        /// <summary>
        /// IndexerName gives this indexer the property name PathDirectorioServidor; with folder
        /// "\\srv\extra" the result is "\\srv\extra\lorvivex.digigen.nexo", and an unset folder
        /// yields empty.
        /// </summary>
        [System.Runtime.CompilerServices.IndexerName("PathDirectorioServidor")]
        public override string this[UpdateInfo updInfo]
        {
            get
            {
                //sendero al servidor
                string
                    carpetaraiz = this._confUtl.CarpetaArchivosAdicionales,
                    rutaServidor = string.Empty;

                if (string.IsNullOrEmpty(carpetaraiz))
                    rutaServidor = string.Empty;
                else
                    rutaServidor = System.IO.Path.Combine(carpetaraiz, this.ProductID);

                return rutaServidor;
            }
        }

        public override string ProductFriendlyName
        {
            get { return "DigiGen Nexo"; }
        }       

        /// <summary>
        /// Any process named Outlook found by name lookup blocks with this message; only when none
        /// is found does the base class decide.
        /// </summary>
        public override bool CanInstallNow(ref string mensaje)
        {
            //comprobar si hay procesos de outlook corriendo, si es asi, no
            //se puede hacer la instalación
            if (System.Diagnostics.Process.GetProcessesByName("Outlook").Length > 0)
            {
                mensaje = "Para instalar o actualizar es necesario que la el proceso 'Outlook.exe' no esté en ejecución";
                return false;
            }
            else
                return base.CanInstallNow(ref mensaje);
        }

        public override AccionSiNoInstaladoEnum AccionSiNoInstalado
        {
            get
            {
                return base.AccionSiNoInstalado;
            }
            set
            {
                base.AccionSiNoInstalado = value;
            }
        }

        /// <summary>
        /// A failing base check returns false with its error message and skips the branch check;
        /// once it passes, the result is true after DoBranchCheck.
        /// </summary>
        public override bool ComprobarActualizaciones(ref string strMensajeError)
        {
            //hacer las comprobaciones habituales
            if (!base.ComprobarActualizaciones(ref strMensajeError)) return false;

            //comprobar la rama    
            DoBranchCheck();

            return true;
        }

        public override bool ComprobarActualizaciones(UpdateInfo updInfo, ref string strMensajeError)
        {
            //hacer las comprobaciones habituales
            if (!base.ComprobarActualizaciones(updInfo, ref strMensajeError)) return false;

            //comprobar la rama
            DoBranchCheck();

            return true;
        }

        /// <summary>
        /// Uses Inno Setup's /MERGETASKS, where a leading ! unchecks a task, so the Word and
        /// Outlook add-in tasks are left out.
        /// </summary>
        public override string GetInstallerAdditionalCommandLineArguments()
        {
            return "/MERGETASKS=\"!InstalarAddinWord,!InstalarAddinOutlook\"";
        }
    }
}
