/*
 * Exposes the DigiIdentidad to Escan Identidad integration to COM update clients as one product of
 * an updater. It gives fixed product identity values and picks a release branch from the installed
 * DigiIdentidad version. Most update state and actions go straight to LibreriaBaseMain. COM
 * callers reach everything through the _IntegracionMain dispatch interface, and the version
 * indexer and get_PathDirectorioServidor map onto the base accessors and the class indexer.
 * IntegracionActivada reads DigiIdentidad's own configuration through late-bound COM to tell
 * whether this integration is the one registered and switched on. Desinstalar runs the registered
 * uninstaller silently.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Lorvivex.Actualizar.LibreriaBase;
using Lorvivex.DigiIdentidad;
using System;
using System.IO;
using System.Runtime.InteropServices;


namespace Lorvivex.Integracion.DigiIdentidad.EscanIdentidad
{
    /// <summary>
    /// ClassInterfaceType.None stops a class interface from being generated, so COM clients see the
    /// members only through _IntegracionMain, while ComClass ties the class to the three GUIDs
    /// below.
    /// </summary>
    [Guid(IntegracionMain.ClassId), ClassInterface(ClassInterfaceType.None), ComClass(IntegracionMain.ClassId, IntegracionMain.InterfaceId, IntegracionMain.EventsId)]
    public class IntegracionMain: LibreriaBaseMain, IntegracionMain._IntegracionMain
    {
        /// <summary>
        /// These GUIDs are the COM identities of the class, its interface and its events, so
        /// changing any of them breaks clients registered against the old values.
        /// </summary>
        public const string ClassId = "4F3A253A-26A6-491E-BE4B-3EE1DB9FD5D6";
        public const string InterfaceId = "270C35EA-7196-46E3-8FFF-984C34D4026B";
        public const string EventsId = "CBDE31F2-E78A-443F-AB76-EC11A79281C6";

        #region Metodos

        /// <summary>
        /// The DigiIdentidad installation that Branch queries; it is set once in the constructor
        /// and never replaced.
        /// </summary>
        private DigiIdentidadMain _digiIdentidad;

        /// <summary>
        /// Lets callers supply the DigiIdentidadMain instance; the parameterless COM constructor
        /// builds one with a null argument.
        /// </summary>
        public IntegracionMain(DigiIdentidadMain digiIdentidad)
        {
            this._digiIdentidad = digiIdentidad;
        }

        /// <summary>
        /// For COM clients, which create the class through its ClassId or ProgID with no arguments.
        /// Branch only asks DigiIdentidad whether it is installed and its version, which needs no
        /// update list.
        /// </summary>
        public IntegracionMain() : this(new DigiIdentidadMain(null))
        {
        }

        /// <summary>
        /// Static, so the product name can be read without an instance; ProductID returns the same
        /// value.
        /// </summary>
        public static string NombreProductoShared
        {
            get
            {
                return "lorvivex.integracion.digiidentidad.escanidentidad";
            }
        }
        public override string ProductID
        {
            get
            {
                return NombreProductoShared;
            }
        }
        /// <summary>
        /// Chooses the integration's release line for the installed DigiIdentidad. When
        /// DigiIdentidad is not installed it defaults to 3x, the same line as for major version 3
        /// or higher.
        /// </summary>
        public override string Branch
        {
            get
            {
                string strRet;
                if (!this._digiIdentidad.EstaInstalado())
                    strRet = "3x";
                else
                {
                    // Only the major part is compared, as a number when it parses, otherwise as
                    // text.
                    string strVersion = this._digiIdentidad.GetVersionInstalada().Split('.')[0];
                    // For an installed version 2.5.1 the split yields "2", and when the comparer
                    // reports it below "3" the older 1x-2x line is chosen; 3.0 keeps 3x.
                    if (this._versionComparer.MenorQue(strVersion, "3"))
                        strRet = "1x-2x";
                    else
                        strRet = "3x";
                }
                return strRet;
            }
        }
        public override string ProductFriendlyName
        {
            get
            {
                return "Integración DigiIdentidad-Escan Identidad";
            }
        }
        /// <summary>
        /// Name of the installer's entry under the Windows Uninstall registry key; Desinstalar
        /// builds its registry path from this value.
        /// </summary>
        public override string UninstallKey
        {
            get
            {
                return "Lorvivex.DigiIdentidad.Integracion.EscanIdentidad_is1";
            }
        }
        /// <summary>
        /// Marks the integration as optional and as something to install, not only download.
        /// </summary>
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

        /// <summary>
        /// This override and the others down to Actualizar add no behaviour: they pass straight to
        /// LibreriaBaseMain, which holds the update state and does the checking, downloading and
        /// installing.
        /// </summary>
        public override bool ActualizacionDescargada
        {
            get
            {
                return base.ActualizacionDescargada;
            }
        }

        public override bool get_ActualizacionIniciada(string strVersion)
        {
            return base.get_ActualizacionIniciada(strVersion);            
        }

        public override void set_ActualizacionIniciada(string strVersion, bool value)
        {
            base.set_ActualizacionIniciada(strVersion, value);
        }

        /// <summary>
        /// Explicit implementation of the COM indexer, exposed under the name
        /// ActualizacionIniciada, that routes reads and writes to the per-version get_ and set_
        /// accessors above.
        /// </summary>
        bool _IntegracionMain.this[string strVersion]
        {
            get
            {
                return get_ActualizacionIniciada(strVersion);
            }
            set
            {
                set_ActualizacionIniciada(strVersion, value);
            }
        }

        public override bool HayActualizaciones
        {
            get
            {
                return base.HayActualizaciones;
            }
            set
            {
                base.HayActualizaciones = value;
            }
        }

        public override string PathActualizacion
        {
            get
            {
                return base.PathActualizacion;
            }
            set
            {
                base.PathActualizacion = value;
            }
        }

        public override string VersionDisponible
        {
            get
            {
                return base.VersionDisponible;
            }
        }

        public override string VersionLocal
        {
            get
            {
                return base.VersionLocal;
            }
        }

        public override string VersionRemota
        {
            get
            {
                return base.VersionRemota;
            }
        }

        public override string VersionServidor
        {
            get
            {
                return base.VersionServidor;
            }
        }

        public override bool EstaInstalado()
        {
            return base.EstaInstalado();
        }

        public override bool ComprobarActualizaciones(ref string strMensajeError)
        {
            return base.ComprobarActualizaciones(ref strMensajeError);
        }

        public override string GetVersionInstalada()
        {
            return base.GetVersionInstalada();
        }

        public override ResultDescargarEnum DescargarActualizaciones(UpdateInfo updInfo, ref string strMensajeError, ref string strMensaje)
        {
            return base.DescargarActualizaciones(updInfo, ref strMensajeError, ref strMensaje);
        }

        public override bool Actualizar(RestartCheckUpdatesEnum restartCheckUpdates, bool verySilent, ref string strMensajeError)
        {
            return base.Actualizar(restartCheckUpdates, verySilent, ref strMensajeError);
        }

        /// <summary>
        /// Ignores updInfo and returns the DigiIdentidad subfolder of the base configuration's
        /// additional-files folder.
        /// </summary>
        public override string this[UpdateInfo updInfo]
        {
            get
            {
            return Path.Combine(this._confUtl.CarpetaArchivosAdicionales, "DigiIdentidad");
            }
        }

        /// <summary>
        /// Gives dispatch clients a method-style name for the indexer above, taking the same
        /// UpdateInfo.
        /// </summary>
        string _IntegracionMain.get_PathDirectorioServidor(UpdateInfo updInfo)
        {
            return this[updInfo];
        }

        /// <summary>
        /// True only when DigiIdentidad's configuration names this integration's DLL and class as
        /// its external identity-document processor and also marks it activated.
        /// </summary>
        public bool IntegracionActivada
        {
            get
            {
                // Creates DigiIdentidad's factory by ProgID and asks it for a configuration
                // object, all by late binding, so no type from that library is referenced here.
                object oConfiguracion = NewLateBinding.LateGet(Interaction.CreateObject("Lorvivex.DigiIdentidad.Core.ntnFactoria", ""), null, "CrearIConfiguracionCOM", new object[0], null, null, null);
                // All three values come from the same custom section and are converted to strings
                // for the comparisons below.
                string strFilenameWithoutPath = Conversions.ToString(NewLateBinding.LateGet(oConfiguracion, null, "LeerClavePersonalizada", new object[] { "NtnDocumentoIdentidadExternalProcessing", "FilenameWithoutPath" }, null, null, null));
                string strProgID = Conversions.ToString(NewLateBinding.LateGet(oConfiguracion, null, "LeerClavePersonalizada", new object[] { "NtnDocumentoIdentidadExternalProcessing", "ClassName" }, null, null, null));
                string strActivado = Conversions.ToString(NewLateBinding.LateGet(oConfiguracion, null, "LeerClavePersonalizada", new object[] { "NtnDocumentoIdentidadExternalProcessing", "Activated" }, null, null, null));

                 bool bRet = true;
                // Each check compares as text and ignores case, so "true" or "TRUE" in Activated
                // still counts. The first mismatch, in the order file name, class name, flag,
                // decides false.
                if (Strings.StrComp(strFilenameWithoutPath, "Lorvivex.DigiIdentidad.Integracion.EscanIdentidad.dll", Microsoft.VisualBasic.CompareMethod.Text) != 0)
                    bRet = false;
                else if (Strings.StrComp(strProgID, "Lorvivex.DigiIdentidad.Integracion.EscanIdentidad.NtnDocumentoIdentidadExternalProcessing", Microsoft.VisualBasic.CompareMethod.Text) != 0)
                    bRet = false;
                else if (Strings.StrComp(strActivado, "True", Microsoft.VisualBasic.CompareMethod.Text) != 0)
                    bRet = false;
                else
                    bRet = true;
                return bRet;
            }
        }

        /// <summary>
        /// Finds the uninstaller registered under UninstallKey and runs it with /VERYSILENT,
        /// waiting for it to finish.
        /// </summary>
        public bool Desinstalar()
        {
            string strKey = "SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Uninstall\\" + UninstallKey;
            Microsoft.Win32.RegistryKey hk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strKey, false);
            // Falls back to the 32-bit registry view on 64-bit Windows when the entry is not in
            // the native view.
            if (hk == null)
            {
                strKey = "SOFTWARE\\Wow6432Node\\Microsoft\\Windows\\CurrentVersion\\Uninstall\\" + UninstallKey;
                hk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strKey, false);
            }

            // With no uninstall entry in either view there is nothing to remove, and that is
            // reported as success.
            if (hk == null)
                return true;

            string strLocalUninstallString = Conversions.ToString(hk.GetValue("UninstallString", ""));
            // The key is closed before the uninstaller starts, so no registry handle is held while
            // it runs.
            hk.Close();

            // Runs hidden and waits with a timeout of -1, meaning no limit, so the call blocks
            // until the uninstaller exits.
            Interaction.Shell(strLocalUninstallString + " /VERYSILENT", AppWinStyle.Hide, true, -1);

            return true;
        }
        #endregion

        /// <summary>
        /// Dispatch interface that COM clients call. Late-bound callers rely on the DispId values
        /// as member numbers, so they must not be renumbered or reused.
        /// </summary>
        [Guid(InterfaceId), ComVisible(true)]
        public interface _IntegracionMain
        {

            #region Metodos

            [DispId(1)]
            string ProductID
            {
                [DispId(1)]
                get;
            }

            [DispId(2)]
            string Branch
            {
                [DispId(2)]
                get;
            }

            [DispId(3)]
            string ProductFriendlyName
            {
                [DispId(3)]
                get;
            }

            [DispId(4)]
            string UninstallKey
            {
                [DispId(4)]
                get;
            }

            [DispId(5)]
            bool Requerido
            {
                [DispId(5)]
                get;
            }

            [DispId(6)]
            bool SoloDescargar
            {
                [DispId(6)]
                get;
            }

            [DispId(7)]
            bool ActualizacionDescargada
            {
                [DispId(7)]
                get;
            }

            /// <summary>
            /// IndexerName makes the indexer appear to COM as a property named
            /// ActualizacionIniciada that takes the version string.
            /// </summary>
            [System.Runtime.CompilerServices.IndexerName("ActualizacionIniciada")]
            [DispId(8)]
            bool this[string strVersion]
            {
                [DispId(8)]
                get;

                [DispId(8)]
                set;
            }
            [DispId(9)]
            bool HayActualizaciones
            {
                [DispId(9)]
                get;
                [DispId(9)]
                set;
            }

            [DispId(10)]
            string PathActualizacion
            {
                [DispId(10)]
                get;
                [DispId(10)]
                set;
            }
            [DispId(11)]
            string VersionDisponible
            {
                [DispId(11)]
                get;
            }
            [DispId(12)]
            string VersionLocal
            {
                [DispId(12)]
                get;
            }
            [DispId(13)]
            string VersionRemota
            {
                [DispId(13)]
                get;
            }
            [DispId(14)]
            string VersionServidor
            {
                [DispId(14)]
                get;
            }
            [DispId(15)]
            bool EstaInstalado();
            [DispId(16)]
            bool ComprobarActualizaciones(ref string strMensajeError);
            [DispId(17)]
            string GetVersionInstalada();
            [DispId(18)]
            ResultDescargarEnum DescargarActualizaciones(UpdateInfo updInfo, ref string strMensajeError, ref string strMensaje);
            [DispId(19)]
            bool Actualizar(RestartCheckUpdatesEnum restartCheckUpdates, bool verySilent, ref string strMensajeError);

            [DispId(20)]
            string get_PathDirectorioServidor(UpdateInfo updInfo); 


            [DispId(21)]
            bool IntegracionActivada { [DispId(21)]get; }
            [DispId(22)]
            bool Desinstalar();

            #endregion
        }
    }
}
