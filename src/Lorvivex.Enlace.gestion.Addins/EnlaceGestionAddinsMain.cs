/*
 * Exposes one product's update and uninstall operations to COM on top of the shared update
 * library. Most members forward to the LibreriaBaseMain base unchanged, while constants supply the
 * product identity and registry uninstall key. The EnlaceMain instance passed to the constructor
 * is used only by Branch, so the update branch follows another product's installed version. Both
 * update-check overloads call DoBranchCheck only after the base check succeeds. Desinstalar
 * locates the uninstall command in the registry and runs it in silent mode.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.Win32;
using Lorvivex.Actualizar.LibreriaBase;
using Lorvivex.Enlace.Actualizar;
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Lorvivex.Enlace.gestion.Addins
{
	/// <summary>
	/// COM-visible class; the GUIDs and DispIds form the COM contract and must stay fixed for
	/// existing clients.
	/// </summary>
	[Guid(EnlaceGestionAddinsMain.ClassId)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComClass(EnlaceGestionAddinsMain.ClassId, EnlaceGestionAddinsMain.InterfaceId, EnlaceGestionAddinsMain.EventsId)]
	public class EnlaceGestionAddinsMain : LibreriaBaseMain, EnlaceGestionAddinsMain._EnlaceGestionAddinsMain
	{
		/// <summary>
		/// Accessors carry the same DispId as their property, so every member maps to one dispatch
		/// id.
		/// </summary>
		[Guid(EnlaceGestionAddinsMain.InterfaceId)]
		[ComVisible(true)]
		public interface _EnlaceGestionAddinsMain
		{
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
			/// Exposed to COM as the indexed property ActualizacionIniciada; the class implements
			/// it through get_/set_ActualizacionIniciada.
			/// </summary>
			[DispId(8)]
			[IndexerName("ActualizacionIniciada")]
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
			bool ComprobarActualizaciones(UpdateInfo updInfo, ref string strMensajeError);

			[DispId(18)]
			string GetVersionInstalada();

			[DispId(19)]
			ResultDescargarEnum DescargarActualizaciones(UpdateInfo updInfo, ref string strMensajeError, ref string strMensaje);

			[DispId(20)]
			bool Actualizar(RestartCheckUpdatesEnum restartCheckUpdates, bool verySilent, ref string strMensajeError);

			/// <summary>
			/// SpecialName makes COM see this as the getter of an indexed property; the class
			/// implements it explicitly further down, through its own indexer.
			/// </summary>
			[SpecialName]
			[DispId(21)]
			string get_PathDirectorioServidor(UpdateInfo updInfo);

			[DispId(22)]
			bool Desinstalar();
		}

		/// <summary>
		/// These identifiers must be compile-time constants because the attributes on the class and
		/// interface reference them.
		/// </summary>
		public const string ClassId = "0E4EECAE-B0E3-4AE8-BA1F-BD7C1B6E7151";

		public const string InterfaceId = "5B39ACBE-83A6-42D0-B80A-C1FCF7827BE5";

		public const string EventsId = "FBF81B61-87E0-4122-8AFE-169DAE8459CA";

		/// <summary>
		/// Assigned only in the constructor and not checked for null; Branch dereferences it, so a
		/// null instance throws when Branch is read.
		/// </summary>
		private EnlaceMain _enlace;

		/// <summary>
		/// Static so that callers can get the product id without an instance; ProductID returns
		/// this same value.
		/// </summary>
		public static string NombreProductoShared
		{
			get
			{
				return "lorvivex.enlace.gestion.addins";
			}
		}

		public EnlaceGestionAddinsMain(EnlaceMain enlace)
		{
			this._enlace = enlace;
		}

		public override string ProductID
		{
			get
			{
				return EnlaceGestionAddinsMain.NombreProductoShared;
			}
		}

		/// <summary>
		/// Picks the update branch from the companion product: "net4" when it is not installed, has
		/// no version, or is 2016.09.01 or later; an empty string otherwise.
		/// </summary>
		public override string Branch
		{
			get
			{
				string result;
				// An uninstalled companion product short-circuits to "net4" before any version is
				// read.
				if (!this._enlace.EstaInstalado())
				{
					result = "net4";
				}
				else
				{
					string versionInstalada = this._enlace.GetVersionInstalada();
					// A blank version string also falls back to "net4" instead of reaching the
					// comparison.
					if (string.IsNullOrWhiteSpace(versionInstalada))
					{
						result = "net4";
					}
					else if (new ClsVersionString().MayorIgualQue(versionInstalada, "2016.09.01"))
					{
						result = "net4";
					}
					else
					{
						// The empty branch is returned only when the companion product is
						// installed, reports a non-blank version, and fails the comparison.
						result = string.Empty;
					}
				}
				return result;
			}
		}

		public override string ProductFriendlyName
		{
			get
			{
				return "Complementos de gestión";
			}
		}

		public override string UninstallKey
		{
			get
			{
				return "LorvivexGestionAddins_is1";
			}
		}

		/// <summary>
		/// A constant true marks this product as mandatory, and SoloDescargar's constant false
		/// marks it as installed rather than only downloaded.
		/// </summary>
		public override bool Requerido
		{
			get
			{
				return true;
			}
		}

		public override bool SoloDescargar
		{
			get
			{
				return false;
			}
		}

		public override bool ActualizacionDescargada
		{
			get
			{
				return base.ActualizacionDescargada;
			}
		}

		/// <summary>
		/// Overridden only to forward; the explicit interface indexer below routes through this
		/// method.
		/// </summary>
		[SpecialName]
		public override bool get_ActualizacionIniciada(string strVersion)
		{
			return base.get_ActualizacionIniciada(strVersion);
		}

		[SpecialName]
		public override void set_ActualizacionIniciada(string strVersion, bool value)
		{
			base.set_ActualizacionIniciada(strVersion, value);
		}

		/// <summary>
		/// The COM indexer calls the overridable get_/set_ methods, so any further override of them
		/// also applies to COM callers.
		/// </summary>
		bool _EnlaceGestionAddinsMain.this[string strVersion]
		{
			get
			{
				return this.get_ActualizacionIniciada(strVersion);
			}
			set
			{
				this.set_ActualizacionIniciada(strVersion, value);
			}
		}

		/// <summary>
		/// A plain pass-through to the base state; the setter writes straight into the base class.
		/// </summary>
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

		/// <summary>
		/// The DoBranchCheck call runs after the base has filled in the update state, so it sees
		/// the result of this check.
		/// </summary>
		public override bool ComprobarActualizaciones(ref string strMensajeError)
		{
			bool result;
			// The branch check runs only after the base check succeeds; a failed check returns
			// false without it.
			if (!base.ComprobarActualizaciones(ref strMensajeError))
			{
				result = false;
			}
			else
			{
				this.DoBranchCheck();
				result = true;
			}
			return result;
		}

		/// <summary>
		/// Same sequence as the overload above, but the base check receives the supplied updInfo.
		/// </summary>
		public override bool ComprobarActualizaciones(UpdateInfo updInfo, ref string strMensajeError)
		{
			bool result;
			if (!base.ComprobarActualizaciones(updInfo, ref strMensajeError))
			{
				result = false;
			}
			else
			{
				this.DoBranchCheck();
				result = true;
			}
			return result;
		}

		public override string GetVersionInstalada()
		{
			return base.GetVersionInstalada();
		}

		public override ResultDescargarEnum DescargarActualizaciones(UpdateInfo updInfo, ref string strMensajeError, ref string strMensaje)
		{
			return base.DescargarActualizaciones(updInfo, ref strMensajeError, ref strMensaje);
		}

		/// <summary>
		/// Restart and silent-mode handling are left entirely to the base implementation.
		/// </summary>
		public override bool Actualizar(RestartCheckUpdatesEnum restartCheckUpdates, bool verySilent, ref string strMensajeError)
		{
			return base.Actualizar(restartCheckUpdates, verySilent, ref strMensajeError);
		}

		/// <summary>
		/// _confUtl comes from the base class; for example, a configured folder C:\Extra yields
		/// C:\Extra\LorvivexGestionAddins.
		/// </summary>
		public override string this[UpdateInfo updInfo]
		{
		    get
		    {
			// Updates are looked up in a fixed subfolder of the configured additional-files
			// folder; updInfo is not used.
			return Path.Combine(this._confUtl.CarpetaArchivosAdicionales, "LorvivexGestionAddins");
		    }
		}

		/// <summary>
		/// Serves COM calls for dispatch id 21 by delegating to the indexer, so both paths return
		/// the same folder.
		/// </summary>
		string _EnlaceGestionAddinsMain.get_PathDirectorioServidor(UpdateInfo updInfo)
		{
		    return this[updInfo];
		}

		/// <summary>
		/// Silent uninstall driven by the product's uninstall registry entry; always returns true.
		/// </summary>
		public bool Desinstalar()
		{
			// UninstallKey supplies the final segment, giving
			// "...\Uninstall\LorvivexGestionAddins_is1".
			string uninstallKeyPath = "SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Uninstall\\" + this.UninstallKey;
			// Tries the native uninstall view first, then the 32-bit view under Wow6432Node.
			RegistryKey registryKey = Registry.LocalMachine.OpenSubKey(uninstallKeyPath, false);
			if (registryKey == null)
			{
				uninstallKeyPath = "SOFTWARE\\Wow6432Node\\Microsoft\\Windows\\CurrentVersion\\Uninstall\\" + this.UninstallKey;
				// The Wow6432Node path is tried only when the first lookup returns null.
				registryKey = Registry.LocalMachine.OpenSubKey(uninstallKeyPath, false);
			}
			bool result;
			if (registryKey == null)
			{
				// No uninstall entry is treated as already uninstalled.
				result = true;
			}
			else
			{
				// When the value is missing, the default argument yields an empty string.
				string uninstallString = Conversions.ToString(registryKey.GetValue("UninstallString", ""));
				// The key is closed before the uninstaller starts, so the handle is not held
				// during the unbounded wait.
				registryKey.Close();
				// Runs the stored uninstall command hidden and waits without a time limit for it
				// to finish.
				Interaction.Shell(uninstallString + " /VERYSILENT", AppWinStyle.Hide, true, -1);
				result = true;
			}
			return result;
		}
	}
}
