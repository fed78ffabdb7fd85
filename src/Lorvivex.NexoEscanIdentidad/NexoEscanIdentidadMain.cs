using Lorvivex.Actualizar.LibreriaBase;

namespace Lorvivex.NexoEscanIdentidad
{
    public class NexoEscanIdentidadMain : LibreriaBaseMain
    {
        #region PROPRIEDADES DE LA LIBRERIA
        public NexoEscanIdentidadMain() : base()
        {

        }


        /// <summary>
        /// Static so the id can be read without an instance; ProductID returns this same value.
        /// </summary>
        public static string ProductIdShared
        {
            get
            {
                return "LorvivexNexoEscanIdentidad";
            }
        }
        /// <summary>
        /// XP or earlier gets the "windowsXP" line; every other system gets the empty string as its
        /// branch.
        /// </summary>
        public override string Branch
        {
            get
            {
                if (new ClsSistemaOperativo().WindowsXP_o_Anterior())
                {
                    return "windowsXP";
                }
                else return "";
            }
        }

        protected override string GetBranch_of_local_version()
        {
            // 2.0.0.12 es antes de separar la rama windowsXP
            // Si la version instalada es anterior o igual a 2.0.0.12, entonces este usuario originalmente solo estaba en la rama windowsXP.
            // Basta esta comparacion, no es necesario mirar el sistema operativo actual del usuario que esta instalando.
            if (new ClsVersionString().MenorIgualQue(GetVersionInstalada(), "2.0.0.12"))
            {
                return "windowsXP";
            }

            return base.GetBranch_of_local_version();
        }


        /// <summary>
        /// Always true, so moving to a lower version uninstalls first instead of installing over
        /// it.
        /// </summary>
        public override bool MustUninstalltoDowngrade
        {
            get
            {
                return true;
            }
        }
        #region COMANDOS
        public override string this[UpdateInfo updInfo]
        {
            get
            {
                return string.Empty;
            }
        }
        #endregion
        public override string ProductFriendlyName
        {
            get
            {
                return "Nexo Escan Identidad";
            }
        }
        public override string ProductID
        {
            get
            {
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
		            return "NexoEscanIdentidad_is1";
						}
        }

        /// <summary>
        /// Devuelve si el programa está instalado.
        /// </summary>
        public override bool EstaInstalado()
        {
            return base.EstaInstalado();
        }
        #endregion

        #region IMPLEMENTACIONES OBLIGATORIAS

        /// <summary>
        /// Returns false while any Word main window is open, so the install waits; mensaje is left
        /// unchanged.
        /// </summary>
        public override bool CanInstallNow(ref string mensaje)
        {
            // Si no hay ventanas de Word abiertas puedo actualizar. Devuelve FALSE si no puede actualizar ahora mismo
            return new ClsVentanas().GetWordMainWindows().Count == 0;
        }

        /// <summary>
        /// The branch check runs only after a successful base check; on failure the base result is
        /// returned and the branch is not checked.
        /// </summary>
        public override bool ComprobarActualizaciones(ref string strMensajeError)
        {
            bool bResultado = base.ComprobarActualizaciones(ref strMensajeError);

            if (bResultado)
            {
                DoBranchCheck();
            }
            return bResultado;
        }

        /// <summary>
        /// Same rule as the overload without UpdateInfo: check the branch only when the base check
        /// succeeds.
        /// </summary>
        public override bool ComprobarActualizaciones(UpdateInfo updInfo, ref string strMensajeError)
        {
            bool bResultado = base.ComprobarActualizaciones(updInfo, ref strMensajeError);

            if (bResultado)
            {
                DoBranchCheck();
            }
            return bResultado;
        }

        #endregion

    }
}
