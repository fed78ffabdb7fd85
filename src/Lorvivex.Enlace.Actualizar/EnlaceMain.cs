/*
 * Implements the update component for Enlace Lorvivex on top of LibreriaBaseMain and exposes it to
 * COM through the nested _EnlaceMain interface. The product counts as installed only when the
 * configured data and protocol folders and notario.mdb all exist. The installed version is read
 * from that database by trying provider, account and workgroup combinations in turn. Both the
 * local and the server branch come from Configuraciongeneral.ini. Before an update's install date,
 * setups download into a per-version subfolder, and each ComprobarActualizaciones(updInfo) call
 * moves a staged setup into place once that date is reached.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Lorvivex.Actualizar.LibreriaBase;
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Lorvivex.Enlace.Actualizar
{
	/// <summary>
	/// ClassInterfaceType.None stops COM from generating a class interface, so late-bound clients
	/// see the members through _EnlaceMain, registered under the three GUID constants below.
	/// </summary>
	[Guid(EnlaceMain.ClassId), ClassInterface(ClassInterfaceType.None), ComClass(EnlaceMain.ClassId, EnlaceMain.InterfaceId, EnlaceMain.EventsId)]
	public class EnlaceMain : LibreriaBaseMain, EnlaceMain._EnlaceMain
	{

		public const string ClassId = "d869cfd1-dfbb-4d78-879e-66492c04f3d2";

		public const string InterfaceId = "1169ce42-e6f6-41d6-8b2c-30888c2fce25";

		public const string EventsId = "9fc39ef7-e0a4-48cf-a11e-87a77a91f2d8";

		/// <summary>
		/// Hides the base's static ProductIdShared with `new`, and ProductID returns this value, so
		/// both report the same identifier.
		/// </summary>
		public static new string ProductIdShared
		{
			get
			{
				return "lorvivex.enlace";
			}
		}

		public EnlaceMain()
		{
		}

		/// <summary>
		/// Branch and GetBranch_of_local_version both call GetServerBranch, so the reported branch
		/// and the local-version branch always match.
		/// </summary>
		public override string Branch
		{
			get
			{
				return this.GetServerBranch();
			}
		}

		protected override string GetBranch_of_local_version()
		{
			return this.GetServerBranch();
		}

		/// <summary>
		/// Returns the empty string when the data folder or the ini file is missing, or when the
		/// entry has no value; otherwise it returns the trimmed value of rama-actualizaciones in
		/// section Configuracion.
		/// </summary>
		private string GetServerBranch()
		{
			string rama = string.Empty;
			if (Directory.Exists(this._confUtl.CarpetaDatos))
			{
				string rutaIni = Path.Combine(this._confUtl.CarpetaDatos, "Configuraciongeneral.ini");
				if (File.Exists(rutaIni))
				{
					rama = (new ClsIni(rutaIni)).ReadEntry("Configuracion", "rama-actualizaciones", string.Empty).Trim();
				}
			}
			return rama;
		}

		public override string ProductFriendlyName
		{
			get
			{
				return "Enlace Lorvivex";
			}
		}

		public override string ProductID
		{
			get
			{
				return EnlaceMain.ProductIdShared;
			}
		}

		/// <summary>
		/// The product is optional (Requerido false) and is only downloaded (SoloDescargar true);
		/// it has no uninstall key.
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
				return true;
			}
		}

		public override string UninstallKey
		{
			get
			{
				return "";
			}
		}

		/// <summary>
		/// These overrides only delegate to the base, which keeps them as members of this class
		/// that the COM interface maps to.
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

		public override bool ActualizacionDescargada
		{
			get
			{
				return base.ActualizacionDescargada;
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

		/// <summary>
		/// The three paths are logged before any check. The checks run in a fixed order and the
		/// first failure logs its reason and returns false, so the log names only the earliest
		/// problem. The result is true only when all three values are non-empty, both folders exist
		/// and the mdb file exists.
		/// </summary>
		public override bool EstaInstalado()
		{
			bool flag;
			string carpetaDatos = this._confUtl.CarpetaDatos;
			string carpetaProtocolos = this._confUtl.CarpetaProtocolos;
			string archivoNotarioMdb = this._confUtl.ArchivoNotarioMdb;
			SimpleLog.Log(string.Concat("Directorio de datos = ", carpetaDatos));
			SimpleLog.Log(string.Concat("Directorio de protocolos = ", carpetaProtocolos));
			SimpleLog.Log(string.Concat("Path notario = ", archivoNotarioMdb));
			if (string.IsNullOrEmpty(carpetaDatos))
			{
				SimpleLog.Log("El directorio de datos no está configurado");
				flag = false;
			}
			else if (string.IsNullOrEmpty(carpetaProtocolos))
			{
				SimpleLog.Log("El directorio de protocolos no está configurado");
				flag = false;
			}
			else if (string.IsNullOrEmpty(archivoNotarioMdb))
			{
				SimpleLog.Log("La ruta de 'notario.mdb' es la cadena vacía");
				flag = false;
			}
			else if (!Directory.Exists(carpetaDatos))
			{
				SimpleLog.Log("El directorio de datos no existe o no es accesible");
				flag = false;
			}
			else if (!Directory.Exists(carpetaProtocolos))
			{
				SimpleLog.Log("El directorio de protocolos no existe o no es accesible");
				flag = false;
			}
			else if (File.Exists(archivoNotarioMdb))
			{
				flag = true;
			}
			else
			{
				SimpleLog.Log("El archivo 'notario.mdb' no existe o no es accesible");
				flag = false;
			}
			return flag;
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

		public override ResultDescargarEnum DescargarActualizaciones(UpdateInfo updInfo, ref string strMensajeError, ref string strMensaje)
		{
			return base.DescargarActualizaciones(updInfo, ref strMensajeError, ref strMensaje);
		}

		/// <summary>
		/// Reconciles a setup staged in the version subfolder once the install date has arrived. If
		/// no final setup exists, the staged one is moved into place. If a final setup exists with
		/// a wrong SHA-1, the staged copy replaces it when its own hash matches, and is deleted
		/// otherwise. If the final setup already matches, the staged copy is deleted. Exceptions
		/// are logged and swallowed so the base update check still runs.
		/// </summary>
		private void ProcesarDescargaAdelantada(UpdateInfo updInfo)
		{
			try
			{
				string pathDirectorioServidor = this[updInfo];
				string rutaSetup = Path.Combine(pathDirectorioServidor, Path.GetFileName(updInfo.SetupUrl));
				string carpetaVersion = Path.Combine(pathDirectorioServidor, updInfo.Version);
				string rutaSetupVersion = Path.Combine(carpetaVersion, Path.GetFileName(Path.GetFileName(updInfo.SetupUrl)));
				DateTime date = DateAndTime.Today;
				DateTime? installOnDate = updInfo.InstallOnDate;
				// On or after the install date PathDirectorioServidor returns the plain
				// download folder, so rutaSetup is the final location and carpetaVersion the staging subfolder.
				if (installOnDate.HasValue && !(date < installOnDate.GetValueOrDefault()))
				{
					if (Directory.Exists(carpetaVersion))
					{
						if (File.Exists(rutaSetupVersion))
						{
							if (!File.Exists(rutaSetup))
							{
								File.Move(rutaSetupVersion, rutaSetup);
							}
							else if (Operators.CompareString(this._hashUtl.ComputeSha1(rutaSetup), updInfo.Hash, true) != 0)
							{
								if (Operators.CompareString(this._hashUtl.ComputeSha1(rutaSetupVersion), updInfo.Hash, true) == 0)
								{
									File.Delete(rutaSetup);
									File.Move(rutaSetupVersion, rutaSetup);
									this.BorrarDirectorioSiVacio(carpetaVersion);
								}
								else
								{
									File.Delete(rutaSetupVersion);
									this.BorrarDirectorioSiVacio(carpetaVersion);
								}
							}
							else
							{
								File.Delete(rutaSetupVersion);
								this.BorrarDirectorioSiVacio(carpetaVersion);
							}
						}
					}
				}
			}
			catch (Exception exception1)
			{
				ProjectData.SetProjectError(exception1);
				SimpleLog.Log(exception1.Message);
				SimpleLog.Log(exception1.ToString());
				ProjectData.ClearProjectError();
			}
		}

		/// <summary>
		/// Counts only files, so an empty folder is removed. Directory.Delete without recursion
		/// throws if subfolders remain, and the caller's catch logs that.
		/// </summary>
		private void BorrarDirectorioSiVacio(string directoryPath)
		{
			if (Directory.GetFiles(directoryPath).Length == 0)
			{
				Directory.Delete(directoryPath);
			}
		}

		public override bool ComprobarActualizaciones(ref string strMensajeError)
		{
			return base.ComprobarActualizaciones(ref strMensajeError);
		}

		/// <summary>
		/// Staged setups must be reconciled before the base check, so the base sees the promoted
		/// setup in the plain download folder.
		/// </summary>
		public override bool ComprobarActualizaciones(UpdateInfo updInfo, ref string strMensajeError)
		{
			this.ProcesarDescargaAdelantada(updInfo);
			return base.ComprobarActualizaciones(updInfo, ref strMensajeError);
		}

		/// <summary>
		/// The restartCheckUpdates argument is ignored; RestartCheckUpdatesEnum.Yes is always
		/// passed on.
		/// </summary>
		public override bool Actualizar(RestartCheckUpdatesEnum restartCheckUpdates, bool verySilent, ref string strMensajeError)
		{
			return base.Actualizar(RestartCheckUpdatesEnum.Yes, verySilent, ref strMensajeError);
		}

		/// <summary>
		/// Returns empty when EstaInstalado fails. Otherwise it builds every provider × account ×
		/// workgroup combination, with the provider in the outer loop and the workgroup in the
		/// inner loop. With the extra mdw present that gives 2 × 2 × 2 = 8 attempts, beginning with
		/// Jet, Admin and the configured workgroup file.
		/// </summary>
		public override string GetVersionInstalada()
		{
			string versionInstalada;
			if (!this.EstaInstalado())
			{
				versionInstalada = string.Empty;
			}
			else
			{
				List<string> strsListProveedores = new List<string>()
				{
					"Microsoft.Jet.OLEDB.4.0",
					"Microsoft.ACE.OLEDB.12.0"
				};
				List<KeyValuePair<string, string>> keyValuePairs = new List<KeyValuePair<string, string>>()
				{
					new KeyValuePair<string, string>("Admin", ""),
					new KeyValuePair<string, string>("AdminLorvivex", "<password>")
				};
				// The configured workgroup file is always tried first; the Lorvivex.mdw in the
				// security folder is added only if it exists.
				List<string> gruposTrabajo = new List<string>()
				{
					this._confUtl.ArchivoMdw
				};
				if (Directory.Exists(this._confUtl.CarpetaSeguridad))
				{
					string mdwSeguridad = Path.Combine(this._confUtl.CarpetaSeguridad, "Lorvivex.mdw");
					if (File.Exists(mdwSeguridad))
					{
						gruposTrabajo.Add(mdwSeguridad);
					}
				}
				List<EnlaceMain.ConnectionData> connectionDatas = new List<EnlaceMain.ConnectionData>();
				string versionLeida = string.Empty;
				foreach (string strsListProveedor in strsListProveedores)
				{
					foreach (KeyValuePair<string, string> keyValuePair in keyValuePairs)
					{
						foreach (string grupoTrabajo in gruposTrabajo)
						{
							EnlaceMain.ConnectionData connectionDatum = new EnlaceMain.ConnectionData()
							{
								Proveedor = strsListProveedor,
								Cuenta = keyValuePair,
								GrupoTrabajo = grupoTrabajo
							};
							connectionDatas.Add(connectionDatum);
						}
					}
				}
				// Stops at the first connection that yields a non-empty version; if all fail,
				// versionLeida stays empty.
				foreach (EnlaceMain.ConnectionData connectionDatum1 in connectionDatas)
				{
					versionLeida = this.GetVersionData(connectionDatum1);
					if (!string.IsNullOrEmpty(versionLeida))
					{
						break;
					}
				}
				// Only a 12-character value is reformatted into groups of 4.2.2.2.2, e.g.
				// "123456789012" becomes "1234.56.78.90.12". Any other length, including empty, is
				// returned as read.
				if (versionLeida.Length != 12)
				{
					versionInstalada = versionLeida;
				}
				else
				{
					versionInstalada = string.Concat(Strings.Mid(versionLeida, 1, 4), ".", Strings.Mid(versionLeida, 5, 2), ".", Strings.Mid(versionLeida, 7, 2), ".", Strings.Mid(versionLeida, 9, 2), ".", Strings.Mid(versionLeida, 11, 2));
				}
			}
			return versionInstalada;
		}

		/// <summary>
		/// Opens notario.mdb with the given provider, credentials and workgroup, then reads the
		/// highest VersionFinal from Versiones_Historial. Returns empty when the table has no rows.
		/// Any exception, such as a provider not installed, credentials rejected, or a null value
		/// that GetString cannot read, is logged as "Conexión fallida" and also yields empty.
		/// </summary>
		private string GetVersionData(EnlaceMain.ConnectionData conData)
		{
			string version = string.Empty;
			try
			{
				string cadenaConexion = string.Concat(new string[] { "Provider=", conData.Proveedor, ";Data Source=", this._confUtl.ArchivoNotarioMdb, ";User Id=", conData.Cuenta.Key, ";Password=", conData.Cuenta.Value, ";Jet OLEDB:System Database=", conData.GrupoTrabajo, ";Persist Security Info=False" });
				using (OleDbConnection oleDbConnection = new OleDbConnection())
				{
					oleDbConnection.ConnectionString = cadenaConexion;
					oleDbConnection.Open();
					SimpleLog.Log(string.Concat("Conexión abierta. Recuperando datos de ", this._confUtl.ArchivoNotarioMdb, " ..."));
					// ORDER BY ... DESC follows the column's own type; for a text column the
					// highest value is chosen by comparing strings.
					string consulta = "SELECT TOP 1 Versiones_Historial.VersionFinal FROM Versiones_Historial ORDER BY Versiones_Historial.VersionFinal DESC;";
					SimpleLog.Log(consulta);
					using (OleDbCommand oleDbCommand = new OleDbCommand(consulta, oleDbConnection))
					{
						using (OleDbDataReader oleDbDataReader = oleDbCommand.ExecuteReader())
						{
							if (oleDbDataReader.HasRows)
							{
								oleDbDataReader.Read();
								version = oleDbDataReader.GetString(0).Trim();
								SimpleLog.Log(string.Concat("Datos recuperados. Versión Enlace Lorvivex = ", version));
								return version;
							}
						}
					}
				}
			}
			catch (Exception exception1)
			{
				ProjectData.SetProjectError(exception1);
				SimpleLog.Log("Conexión fallida");
				ProjectData.ClearProjectError();
			}
			return string.Empty;
		}

		/// <summary>
		/// Returns the FTP download folder. When updInfo has an InstallOnDate later than today, it
		/// returns a subfolder named after updInfo.Version instead, e.g. folder\Version. A null
		/// updInfo or a missing date gives the plain folder.
		/// </summary>
		public override string this[UpdateInfo updInfo]
		{
			get
			{
				string carpetaDescargaFTP = this._confUtl.CarpetaDescargaFTP;
				if (updInfo != null)
				{
					DateTime? installOnDate = updInfo.InstallOnDate;
					if (installOnDate.HasValue)
					{
						DateTime today = DateAndTime.Today;
						installOnDate = updInfo.InstallOnDate;
						// The non-short-circuit & evaluates both operands; HasValue is already
						// known to be true here.
						if (today < installOnDate.GetValueOrDefault() & installOnDate.HasValue)
						{
							carpetaDescargaFTP = Path.Combine(carpetaDescargaFTP, updInfo.Version);
						}
					}
				}
				return carpetaDescargaFTP;
			}
		}

		/// <summary>
		/// This explicit implementation forwards to the public indexer, so COM callers reach the
		/// same logic under the name PathDirectorioServidor.
		/// </summary>
		string EnlaceMain._EnlaceMain.this[UpdateInfo updInfo]
		{
			get
			{
				return this[updInfo];
			}
		}

		/// <summary>
		/// Sets the base's UseIsxdl option to false before delegating, so every local download of
		/// this product runs with it off.
		/// </summary>
		protected override bool DescargarLocal(UpdateInfo updInfo, string downloadedSetupPath, ref string strMensajeError)
		{
			base.UseIsxdl = false;
			return base.DescargarLocal(updInfo, downloadedSetupPath, ref strMensajeError);
		}
		/// <summary>
		/// Late-bound COM callers address members by these DispIds, so changing or reusing a number
		/// changes which member an existing client calls.
		/// </summary>
		[ComVisible(true), Guid(InterfaceId)]
		public interface _EnlaceMain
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
			bool HayActualizaciones
			{
				[DispId(7)]
				get;
				[DispId(7)]
				set;
			}

			[DispId(8)]
			string VersionLocal
			{
				[DispId(8)]
				get;
			}

			[DispId(9)]
			string VersionDisponible
			{
				[DispId(9)]
				get;
			}

			[DispId(10)]
			bool ActualizacionDescargada
			{
				[DispId(10)]
				get;
			}

			[DispId(11)]
			string PathActualizacion
			{
				[DispId(11)]
				get;
				[DispId(11)]
				set;
			}

			[DispId(12)]
			bool EstaInstalado();

			[DispId(13)]
			ResultDescargarEnum DescargarActualizaciones(UpdateInfo updInfo, ref string strMensajeError, ref string strMensaje);

			[DispId(14)]
			bool ComprobarActualizaciones(ref string strMensajeError);

			[DispId(15)]
			bool ComprobarActualizaciones(UpdateInfo updInfo, ref string strMensajeError);

			[DispId(16)]
			bool Actualizar(RestartCheckUpdatesEnum restartCheckUpdates, bool verySilent, ref string strMensajeError);

			[DispId(17)]
			string GetVersionInstalada();

			/// <summary>
			/// IndexerName sets the indexer's metadata name to PathDirectorioServidor in place of
			/// the default Item.
			/// </summary>
			[IndexerName("PathDirectorioServidor")]
			[DispId(18)]
			string this[UpdateInfo updInfo]
			{
				[DispId(18)]
				get;
			}
		}
		/// <summary>
		/// Holds one connection attempt: the OLE DB provider, the account as user (Key) and
		/// password (Value), and the workgroup file path.
		/// </summary>
		private class ConnectionData
		{
			private string _Proveedor;

			private KeyValuePair<string, string> _Cuenta;

			private string _GrupoTrabajo;

			/// <summary>
			/// Starts with empty strings and a default pair, whose Key and Value are null until
			/// Cuenta is assigned.
			/// </summary>
			public ConnectionData()
			{
				this.Proveedor = string.Empty;
				this.Cuenta = default(KeyValuePair<string, string>);
				this.GrupoTrabajo = string.Empty;
			}

			public KeyValuePair<string, string> Cuenta
			{
				get
				{
					return this._Cuenta;
				}
				set
				{
					this._Cuenta = value;
				}
			}

			public string GrupoTrabajo
			{
				get
				{
					return this._GrupoTrabajo;
				}
				set
				{
					this._GrupoTrabajo = value;
				}
			}

			public string Proveedor
			{
				get
				{
					return this._Proveedor;
				}
				set
				{
					this._Proveedor = value;
				}
			}
		}
	}
}
