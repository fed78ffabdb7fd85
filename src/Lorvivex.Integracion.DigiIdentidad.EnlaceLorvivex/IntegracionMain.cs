/*
 * Exposes to COM clients the updater for the DigiIdentidad–Enlace integration, built on
 * LibreriaBaseMain and reached through the _IntegracionMain dispatch interface. The constructor
 * checks the installed Enlace and DigiIdentidad products to decide what to do when the integration
 * itself is absent. Branch and GetBranch_of_local_version use those products' versions to pick the
 * remote and local update branch. Most members forward to the base class, and update checks add a
 * branch check after a successful base check. Two extra members read the activation settings
 * through a late-bound COM object and run the registered uninstaller.
 */
using System;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Lorvivex.Actualizar.LibreriaBase;
using Lorvivex.Enlace.Actualizar;
using Lorvivex.DigiIdentidad;
using System.IO;
namespace Lorvivex.Integracion.DigiIdentidad.EnlaceLorvivex
{
    /// <summary>
    /// With ClassInterfaceType.None no class interface is generated, so COM clients see only
    /// _IntegracionMain, named as the default interface, and ClassId becomes the CLSID.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    [Guid(ClassId)]
    [ComDefaultInterface(typeof(_IntegracionMain))]
    public class IntegracionMain : LibreriaBaseMain, IntegracionMain._IntegracionMain
    {
        public const string ClassId = "4210c453-5a62-49cf-972d-d2e3e89630ab";
        public const string InterfaceId = "e1432567-72a2-42c6-8605-86a02a896e6f";
        public const string EventsId = "3a32793b-1f64-4df1-a251-e3182675b3d3";

        /// <summary>
        /// Both are set once in the constructor and read later by Branch and
        /// GetBranch_of_local_version to inspect the installed Enlace and DigiIdentidad products.
        /// </summary>
        private EnlaceMain _enlace;
        private DigiIdentidadMain _digiIdentidad;


        /// <summary>
        /// For COM clients, which create the class through its ClassId with no arguments. Only
        /// whether Enlace and DigiIdentidad are installed, and their versions, are asked, which
        /// needs no update list.
        /// </summary>
        public IntegracionMain() : this(new EnlaceMain(), new DigiIdentidadMain(null))
        {
        }

        /// <summary>
        /// Starts from NoHacerNada and switches to Desinstalar only when this integration is not
        /// installed while Enlace and DigiIdentidad both are and DigiIdentidad's major version is
        /// below 4; for example DigiIdentidad 3.9.0 gives Major 3 and Desinstalar, while 4.0.0
        /// keeps NoHacerNada.
        /// </summary>
        public IntegracionMain(EnlaceMain enlace, DigiIdentidadMain digiIdentidad)
        {
            this._enlace = enlace;
            this._digiIdentidad = digiIdentidad;
            this.AccionSiNoInstalado = AccionSiNoInstaladoEnum.NoHacerNada;
            if (!this.EstaInstalado())
            {
                if (this._enlace.EstaInstalado())
                {
                    if (this._digiIdentidad.EstaInstalado())
                    {
                        ClsVersion vAplicacion=new ClsVersion(this._digiIdentidad.GetVersionInstalada());
                        if (vAplicacion.Major < 4)
                        {
                            this.AccionSiNoInstalado = AccionSiNoInstaladoEnum.Desinstalar;
                        }
                    }

                }
            }
        }
        /// <summary>
        /// Overrides like this one that only call base keep LibreriaBaseMain's behaviour and, being
        /// public, implement the matching _IntegracionMain entries.
        /// </summary>
        public override AccionSiNoInstaladoEnum AccionSiNoInstalado{get{ return base.AccionSiNoInstalado;}set{ base.AccionSiNoInstalado=value;}}
		public static string NombreProductoShared { get { return "lorvivex.integracion.digiidentidad.enlace"; } }
        public override string ProductID { get { return NombreProductoShared; } }
        /// <summary>
        /// With no DigiIdentidad installed the branch is 3xbis; otherwise the Enlace version string
        /// is compared as text, ignoring case, with 2016.12.23.00.00, so 2016.11.30.00.00 sorts
        /// lower and gives 3x, while that value or a later one in the same format gives 3xbis.
        /// </summary>
        public override string Branch
        {
            get
            {
                
                if (!this._digiIdentidad.EstaInstalado())
                {
                    return "3xbis";
                }
                if (string.Compare(this._enlace.GetVersionInstalada(),"2016.12.23.00.00",true) < 0)
                {
                    return "3x";
                }
                else
                {
                    return "3xbis";
                }
            }
        }
        protected override string GetBranch_of_local_version()
        {
            
            if (this._versionComparer.MenorIgualQue(this.GetVersionInstalada(), "3.0.0.4"))
            {
                if (this._versionComparer.MenorQue(this._digiIdentidad.GetVersionInstalada().Split('.')[0], "3"))
                {
                    return "1x-2x";
                }
                else
                {
                    return "3x";
                }
            }
            else
            {
                return base.GetBranch_of_local_version();
            }

        }
        public override string ProductFriendlyName { get { return "Integración DigiIdentidad-Enlace Lorvivex"; } }
        public override string UninstallKey { get { return "Lorvivex.DigiIdentidad.Integracion.EnlaceLorvivex_is1"; } }
        public override bool Requerido { get { return false; } }
        public override bool SoloDescargar { get { return false; } }
        public override bool ActualizacionDescargada { get { return base.ActualizacionDescargada; } }
        public override bool get_ActualizacionIniciada(string strVersion) { return base.get_ActualizacionIniciada(strVersion); }
        public override void set_ActualizacionIniciada(string strVersion, bool value) { base.set_ActualizacionIniciada(strVersion, value); }
        /// <summary>
        /// Explicit implementation of the COM indexer, exported as ActualizacionIniciada, mapping
        /// the version-keyed get and set onto get_/set_ActualizacionIniciada.
        /// </summary>
        bool _IntegracionMain.this[string strVersion] { get { return this.get_ActualizacionIniciada(strVersion); } set { this.set_ActualizacionIniciada(strVersion, value); } }
        public override bool HayActualizaciones { get { return base.HayActualizaciones; } set { base.HayActualizaciones = value; } }
        public override string PathActualizacion { get { return base.PathActualizacion; } set { base.PathActualizacion = value; } }
        public override string VersionDisponible { get { return base.VersionDisponible; } }
        public override string VersionLocal { get { return base.VersionLocal; } }
        public override string VersionRemota { get { return base.VersionRemota; } }
        public override string VersionServidor { get { return base.VersionServidor; } }

        public override bool EstaInstalado() { return base.EstaInstalado(); }
        /// <summary>
        /// DoBranchCheck runs only after a successful base check; a failed check returns false with
        /// the base's error message and skips it.
        /// </summary>
        public override bool ComprobarActualizaciones(ref string strMensajeError)
        {
            bool bResultado = base.ComprobarActualizaciones(ref strMensajeError);
            if (bResultado)
            {
                this.DoBranchCheck();
            }
            return bResultado;
        }
        /// <summary>
        /// Same order as the overload above, with the update data passed through to the base check.
        /// </summary>
        public override bool ComprobarActualizaciones(UpdateInfo updInfo, ref string strMensajeError)
        {
            bool bResultado = base.ComprobarActualizaciones(updInfo,ref strMensajeError);
            if (bResultado)
            {
                this.DoBranchCheck();
            }
            return bResultado;
        }
        public override string GetVersionInstalada() { return base.GetVersionInstalada(); }
        public override ResultDescargarEnum DescargarActualizaciones(UpdateInfo updInfo, ref string strMensajeError, ref string strMensaje) { return base.DescargarActualizaciones(updInfo, ref strMensajeError, ref strMensaje); }
        public override bool Actualizar(RestartCheckUpdatesEnum restartCheckUpdates, bool verySilent, ref string strMensajeError) { return base.Actualizar(restartCheckUpdates, verySilent, ref strMensajeError); }
        /// <summary>
        /// The server-directory path is the DigiIdentidad subfolder of the configured
        /// additional-files folder; updInfo is not read, so every call returns the same path.
        /// </summary>
        public override string this[UpdateInfo updInfo]
        {
            get
            {
            return Path.Combine(this._confUtl.CarpetaArchivosAdicionales,"DigiIdentidad");
            }
        }

        /// <summary>
        /// Routes the COM method get_PathDirectorioServidor to the indexer above.
        /// </summary>
        string _IntegracionMain.get_PathDirectorioServidor(UpdateInfo updInfo)
        {
            return this[updInfo];
        }
        /// <summary>
        /// Creates the DigiIdentidad configuration object by ProgID and reads three values of the
        /// NtnDocumentoIdentidadExternalProcessing section through late binding. The result is true
        /// only if file name, class name and Activated all match their expected text ignoring case,
        /// so Activated = "true" passes, while a different DLL name returns false before the others
        /// are compared.
        /// </summary>
        public bool IntegracionActivada
        {
            get
            {
                dynamic reg = Interaction.CreateObject("Lorvivex.DigiIdentidad.Core.ntnFactoria");
                dynamic confUtl = reg.CrearIConfiguracionCOM();
                string strFilenameWithoutPath = confUtl.LeerClavePersonalizada("NtnDocumentoIdentidadExternalProcessing", "FilenameWithoutPath");
                string strClassName = confUtl.LeerClavePersonalizada("NtnDocumentoIdentidadExternalProcessing", "ClassName");
                string strActivated = confUtl.LeerClavePersonalizada("NtnDocumentoIdentidadExternalProcessing", "Activated");
                bool bResult=true;
                if (string.Compare(strFilenameWithoutPath, "Lorvivex.DigiIdentidad.Integracion.EnlaceLorvivex.dll", true) != 0)
                {
                    bResult = false;
                }
                else if (string.Compare(strClassName, "Lorvivex.DigiIdentidad.Integracion.EnlaceLorvivex.NtnDocumentoIdentidadExternalProcessing", true) != 0)
                {
                    bResult = false;
                }
                else if (string.Compare(strActivated, "True", true) != 0)
                {
                    bResult = false;
                }
                else
                {
                    bResult = true;
                }
                return bResult;
            }
        }
        /// <summary>
        /// Looks for the uninstall entry first under the native registry path, then under
        /// Wow6432Node for 32-bit installs. With no entry in either it returns true, treating the
        /// product as gone. Otherwise it runs the stored UninstallString with /VERYSILENT in a
        /// hidden window and waits with no time limit for it to end; every path returns true.
        /// </summary>
        public bool Desinstalar()
        {
            string strUninstallKey = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" + this.UninstallKey;
            Microsoft.Win32.RegistryKey objRegUninstallKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strUninstallKey, false);
            if (objRegUninstallKey == null)
            {
                strUninstallKey = @"SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\" + this.UninstallKey;
                objRegUninstallKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strUninstallKey, false);
            }
            if (objRegUninstallKey == null)
            {
                return true;
            }
            string strUninstallString = Convert.ToString(objRegUninstallKey.GetValue("UninstallString",""));
            objRegUninstallKey.Close();
            Interaction.Shell(strUninstallString + " /VERYSILENT", AppWinStyle.Hide, true, -1);

            return true;
        }

        /// <summary>
        /// DispIds fix the dispatch identifiers that late-bound COM clients call by, so changing a
        /// number changes which member such a client reaches.
        /// </summary>
        [Guid(InterfaceId)]
        [ComVisible(true)]
        public interface _IntegracionMain
        {
            [DispId(1)]
            AccionSiNoInstaladoEnum AccionSiNoInstalado { [DispId(1)] get; [DispId(1)] set; }
            [DispId(2)]
            string ProductID { [DispId(2)] get; }
            [DispId(3)]
            string Branch { [DispId(3)] get; }
            [DispId(4)]
            string ProductFriendlyName { [DispId(4)] get; }
            [DispId(5)]
            string UninstallKey { [DispId(5)] get; }
            [DispId(6)]
            bool Requerido { [DispId(6)] get; }
            [DispId(7)]
            bool SoloDescargar { [DispId(7)] get; }
            [DispId(8)]
            bool ActualizacionDescargada { [DispId(8)] get; }
            /// <summary>
            /// IndexerName makes the indexer appear to COM as ActualizacionIniciada, keyed by a
            /// version string.
            /// </summary>
            [DispId(9), System.Runtime.CompilerServices.IndexerName("ActualizacionIniciada")]
            bool this[string strVersion] { [DispId(9)] get; [DispId(9)] set; }
            [DispId(10)]
            bool HayActualizaciones { [DispId(10)] get; [DispId(10)] set; }
            [DispId(11)]
            string PathActualizacion { [DispId(11)] get; [DispId(11)] set; }
            [DispId(12)]
            string VersionDisponible { [DispId(12)] get; }
            [DispId(13)]
            string VersionLocal { [DispId(13)] get; }
            [DispId(14)]
            string VersionRemota { [DispId(14)] get; }
            [DispId(15)]
            string VersionServidor { [DispId(15)] get; }
            [DispId(16)]
            bool EstaInstalado();
            [DispId(17)]
            bool ComprobarActualizaciones(ref string strMensajeError);
            [DispId(18)]
            bool ComprobarActualizaciones(UpdateInfo updInfo, ref string strMensajeError);
            [DispId(19)]
            string GetVersionInstalada();
            [DispId(20)]
            ResultDescargarEnum DescargarActualizaciones(UpdateInfo updInfo, ref string strMensajeError, ref string strMensaje);

            [DispId(21)]
            bool Actualizar(RestartCheckUpdatesEnum restartCheckUpdates, bool verySilent, ref string strMensajeError);
            [DispId(22)]
            string get_PathDirectorioServidor(UpdateInfo updInfo);
            [DispId(23)]
            bool IntegracionActivada { [DispId(23)] get; }
            [DispId(24)]
            bool Desinstalar();
        }
    }
}
