/*
 * Adapts the general-library product to the update framework. It reports fixed identity values,
 * picks a branch name from the installed version reported by the injected EnlaceMain, and builds
 * the additional-files folder from configuration. Both update checks run the base check first and
 * call DoBranchCheck only when it succeeds.
 */
using System;
using System.IO;
using System.Xml.Serialization;
using Lorvivex.Actualizar.LibreriaBase;
using Lorvivex.Enlace.Actualizar;

namespace Lorvivex.VelraNo.Actualizar
{
    public class VelraNoMain : LibreriaBaseMain
    {
        /// <summary>
        /// Set only by the constructor, and Branch calls it without a null check.
        /// </summary>
        private EnlaceMain _enlace = null;

        public VelraNoMain(EnlaceMain enlace)
        {
            _enlace = enlace;
        }

        public override string Branch
        {
            get
            {
                // Not installed, a blank version, or a version that MayorIgualQue accepts against
                // "2016.09.01" each give "net4". Only an installed, non-blank version it rejects
                // falls through to the empty branch.
                if (!_enlace.EstaInstalado())
                    // Pones esto para acceder al código genérico
                    return "net4";

                string z_strVersion = _enlace.GetVersionInstalada();
                if (string.IsNullOrWhiteSpace(z_strVersion))
                    return "net4";

                // A partir de la versión 2016.09.01...
                if (new ClsVersionString().MayorIgualQue(z_strVersion, "2016.09.01"))
                    return "net4";

                return string.Empty; // Pones esto para acceder al código sin branch
            }
        }


        /// <summary>
        /// updInfo is ignored. With CarpetaArchivosAdicionales "\\srv\extra", the result is
        /// "\\srv\extra\VelraNo". If that setting is empty, the result is empty.
        /// </summary>
        public override string this[UpdateInfo updInfo]
        {
            get
            {
                // lo correcto para que construye el path://servidorCarpetaArchivosAdicionales/VelraNo
                string z_strPath = _confUtl.CarpetaArchivosAdicionales;
                if (string.IsNullOrEmpty(z_strPath))
                    return string.Empty;

                return Path.Combine(z_strPath, "VelraNo");
            }
        }

        public override string ProductFriendlyName
        {
            get { return "Librería general"; }
        }

        public override string ProductID
        {
            get { return "lorvivex.lib"; }
        }

        public override bool Requerido
        {
            get { return true; }
        }

        public override bool SoloDescargar
        {
            get { return false; }
        }

        public override String UninstallKey
        {
            get { return "VelraNo_is1"; }
        }

        public override bool ComprobarActualizaciones(ref String strMensajeError)
        {
            if (!base.ComprobarActualizaciones(ref strMensajeError))
                return false;

            // Reached only when the base check returned true. On false, the method returns early
            // and leaves strMensajeError as the base set it.
            this.DoBranchCheck();
            return true;
        }

        public override bool ComprobarActualizaciones(UpdateInfo updInfo, ref String strMensajeError)
        {
            if (!base.ComprobarActualizaciones(updInfo, ref strMensajeError))
                return false;

            // Same order as the overload above, with updInfo passed through to the base check.
            this.DoBranchCheck();
            return true;
        }
    }
}
