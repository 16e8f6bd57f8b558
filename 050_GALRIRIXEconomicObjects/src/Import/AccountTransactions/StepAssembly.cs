/*
 * Configures the shared import wizard for account transactions. It supplies the transaction
 * settings, the column-format step and the parse-rows step; the file-name, table-choice,
 * import-process and conflict steps are the shared base classes. The importer is built on the home
 * cast to IEOHome. Call order matters: ImportSettings must be set before OrigHome, because the
 * OrigHome setter wraps the home in a Smart.Home that reads ImportSettings.Checker.
 */
using System.Collections;
using System.Collections.Generic;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions {
	public class StepAssembly : StepAssemblyBase {
		#region constructors

		public StepAssembly() {
		}

		public StepAssembly(ImportSettings import_settings)
			: base(import_settings) {
		}

		#endregion constructors

		#region Assembly settings

		private AccountTransactions.Settings settings = new GALRIRIX.Economic.Objects.Import.AccountTransactions.Settings();

		protected override GALRIRIX.Economic.Import.SettingsBase Settings {
			get { return settings; }
			// The as cast turns a settings object of another SettingsBase type into null instead
			// of throwing.
			set { settings = value as GALRIRIX.Economic.Objects.Import.AccountTransactions.Settings; }
		}

		protected override GALRIRIX.Economic.Import.Step_FileName Create_Step_FileName() {
			// The file-name step receives this same settings instance, so changes it makes are
			// visible to the later steps.
			return new GALRIRIX.Economic.Import.Step_FileName(settings);
		}

		protected override GALRIRIX.Economic.Import.Step_ChooseTable Create_Step_ChooseTable() {
			return new GALRIRIX.Economic.Import.Step_ChooseTable();
		}

		protected override GALRIRIX.Economic.Import.Step_FormatForColumnsBase Create_Step_FormatForColumns() {
			return new Step_FormatForColumns();
		} //	Create_Step_FormatForColumns

		protected override Step_ParseRowsBase Create_Step_ParseRows() {
			return new Step_ParseRows();
		} //	Create_Step_ParseRows

		protected override GALRIRIX.Economic.Import.Step_ImportProcess Create_Step_ImportProcess() {
			return new GALRIRIX.Economic.Import.Step_ImportProcess();
		} //	Create_Step_ImportProcess

		protected override GALRIRIX.Economic.Import.Step_ConflictsBase Create_Step_Conflicts() {
			return new GALRIRIX.Economic.Import.Step_ConflictsBase();
		} //	Create_Step_Conflicts


		protected override AbstractImporterBase Create_Importer(GALRIRIX.Economic.Import.IHomeBase home, IEnumerable source, int count) {
			// The cast throws InvalidCastException when the home does not implement IEOHome.
			return new ImporterFromObjects((Economic.Objects.IEOHome)home, source, count);
		} //	Create_Step_Importer

		#endregion Assembly settings

		#region conflict resolver optional, may be null

		/// <summary>
		/// Stays null unless a caller assigns the property; no code here creates a resolver.
		/// </summary>
		private IResolver conflict_resolver;

		public override IResolver ConflictResolver {
			get { return conflict_resolver; }
			set { conflict_resolver = value; }
		} //	ConflictResolver


		// Conflicts settings
		protected override void ApplyConflicts() {
		} //	ApplyConflicts

		#endregion conflict resolver optional, may be null

		#region step wizard interface

		/// <summary>
		/// Set created by user specific home and import_settings
		/// for specific wizards
		/// </summary>
		/// <param name="import_settings"></param>
		public void SetHome(IImportSettings import_settings) {
			// Must come first, because the OrigHome setter below reads ImportSettings.Checker.
			ImportSettings = import_settings;

			OrigHome = import_settings.Home;
		} // SetHome

		public IHomeBase OrigHome {
			get { return this.m_OrigHome; }
			set {
				this.m_OrigHome = value;
				// Every assignment replaces m_Home with a new Smart.Home around the original home;
				// a home that is not an IEOHome throws here.
				this.m_Home = new Smart.Home((IEOHome)m_OrigHome, ImportSettings.Checker);
			} //	Home
		} //	OrigHome

		#endregion step wizard interface
	} //	StepAssembly
} //	GALRIRIX.Economic.Objects.Import.AccountTransactions
