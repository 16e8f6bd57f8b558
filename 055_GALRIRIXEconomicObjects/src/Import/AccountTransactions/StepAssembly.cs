/*
 * Assembles the import wizard for account transactions by supplying this import's version of each
 * step to StepAssemblyBase. It also supplies an importer that writes into an IEOHome. SetHome has
 * to run after ImportSettings exists, because setting OrigHome builds the wrapped home from
 * ImportSettings.Checker.
 */
using System.Collections;

using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class StepAssembly : StepAssemblyBase
    {
        /// <summary>
        /// The setter uses an as-cast, so assigning any SettingsBase that is not a Settings leaves
        /// m_settings null.
        /// </summary>
        protected override SettingsBase Settings { get => m_settings; set => m_settings = value as Settings; }
        private Settings m_settings = new Settings();

        public StepAssembly() { }
        public StepAssembly(ImportSettings import_settings) : base(import_settings) { }

        protected override Step_FileName Create_Step_FileName() => new Step_FileName(m_settings);
        protected override Step_ChooseTable Create_Step_ChooseTable() => new Step_ChooseTable();
        protected override Step_FormatForColumnsBase Create_Step_FormatForColumns() => new Step_FormatForColumns();
        protected override Step_ParseRowsBase Create_Step_ParseRows() => new Step_ParseRows();
        protected override Step_ImportProcess Create_Step_ImportProcess() => new Step_ImportProcess();

        protected override Step_ConflictsBase Create_Step_Conflicts() => new Step_ConflictsBase();
        /// <summary>
        /// The home is cast to IEOHome, so a home of any other type throws InvalidCastException
        /// here.
        /// </summary>
        protected override AbstractImporterBase Create_Importer(IHomeBase home, IEnumerable source, int count) => new ImporterFromObjects((IEOHome)home, source, count);

        public override IResolver ConflictResolver { get => m_ConflictResolver; set => m_ConflictResolver = value; }
        private IResolver m_ConflictResolver;

        protected override void ApplyConflicts()
        {
        }

        /// <summary>
        /// ImportSettings must be assigned before OrigHome. The OrigHome setter reads
        /// ImportSettings.Checker while it wraps the home.
        /// </summary>
        public void SetHome(IImportSettings import_settings)
        {
            ImportSettings = import_settings;
            OrigHome = import_settings.Home;
        }

        /// <summary>
        /// Each assignment replaces m_Home with a new Smart.Home around the given home. This
        /// happens even when the same home is set again.
        /// </summary>
        public IHomeBase OrigHome { get => m_OrigHome; set { m_OrigHome = value; m_Home = new Objects.Smart.Home((IEOHome)m_OrigHome, ImportSettings.Checker); } }
    }
}
