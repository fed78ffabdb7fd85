/*
 * Works out which update branch the DigiIdentidad product should move to, and gives the shared
 * update library the product's fixed settings. The installed branch is compared with this
 * product's update entries. A different branch is offered only when a license agent is healthy and
 * grants permission. Every other path returns the installed branch.
 */
using System;
using System.Linq;
using Lorvivex.Actualizar.LibreriaBase;

namespace Lorvivex.DigiIdentidad
{
	public class DigiIdentidadMain : LibreriaBaseMain
	{
		private IHashUpdateInfo _objWithUpdatesInfo;

		public DigiIdentidadMain(IHashUpdateInfo objWithUpdatesInfo)
		{
			_objWithUpdatesInfo = objWithUpdatesInfo;
		}

		public override string Branch
		{
			get { return getBranchDisponible(); }
		}

		public override string InstalledBranch
		{
			get { return GetBranch_of_local_version(); }
		}

		private string getBranchDisponible()
		{
			var mibranchInstalado = GetBranch_of_local_version();

			// Entries match on ProductID ordinally, with null on either side treated as empty.
			var availableBranches = _objWithUpdatesInfo.UpdatesInfo.Where(x => string.CompareOrdinal(x.Product ?? string.Empty, ProductID ?? string.Empty) == 0);
			// The lowest numeric branch not below the installed one is offered, so an installed line
			// never jumps past the next available one. Convert.ToInt32 throws on a non-numeric branch.
			int ramaInstalada;
			bool ramaInstaladaNumerica = int.TryParse(mibranchInstalado, out ramaInstalada);
			// Example: installed "3" with entries 2, 4 and 5 keeps 4 and 5 and picks 4. If the
			// installed branch is not an integer, no entry is filtered out and the lowest is
			// picked.
			var branchDisponibleMenor = availableBranches.Where(x => !ramaInstaladaNumerica || Convert.ToInt32(x.Branch) >= ramaInstalada).OrderBy(x => Convert.ToInt32(x.Branch)).FirstOrDefault();

			if (branchDisponibleMenor is null)
				return mibranchInstalado;

			// Offering the installed branch again means no move, so the agent is never consulted.
			if (string.CompareOrdinal(mibranchInstalado ?? string.Empty, branchDisponibleMenor.Branch ?? string.Empty) == 0)
				return mibranchInstalado;

			var agente = new Lorvivex.Actualizar.LibreriaBase.Agente.ClsAgente();
			if (agente.State != Lorvivex.Actualizar.LibreriaBase.Agente.AgentStateEnum.Todo_chill_en_el_agente)
			{
				SimpleLog.Log("El agente de licencias presenta problemas: " + (int)agente.State);
				return mibranchInstalado;
			}

			// Only a positive Response lets the newer branch through.
			var respuesta = agente.CanIUpdate(ProductFriendlyName, Convert.ToInt16(mibranchInstalado), Lorvivex.Actualizar.LibreriaBase.Agente.EnumProductMode.Standard);

			if (respuesta.Response)
				return branchDisponibleMenor.Branch;
			else
			{
				SimpleLog.Log("El Cliente no tiene permisos para actualizarse: " + (int)agente.State);
				return mibranchInstalado;
			}
		}

		/// <summary>
		/// Every update entry yields an empty string, and the attribute only names the indexer
		/// member PathDirectorioServidor.
		/// </summary>
		[System.Runtime.CompilerServices.IndexerName("PathDirectorioServidor")]
		public override string this[UpdateInfo updInfo]
		{
			get { return string.Empty; }
		}

		public override string ProductFriendlyName
		{
			get { return "DigiIdentidad"; }
		}

		public override string ProductID
		{
			get { return "DigiIdentidad"; }
		}

		public override bool Requerido
		{
			get { return false; }
		}

		public override bool SoloDescargar
		{
			get { return false; }
		}

		public override string UninstallKey
		{
			get { return "LorvivexDigiIdentidadFull_is1"; }
		}

		protected override string GetBranch_of_local_version()
		{
			// Example: version "4.2.1" gives branch "4", and a version without dots is returned
			// whole.
			var loVersion = GetVersionInstalada();
			var laRama = loVersion.Split('.').FirstOrDefault();
			return laRama;
		}
	}
}
