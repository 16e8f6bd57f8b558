/*
 * Wizard step assembly for the Massa import. It keeps a Settings instance behind the typed base
 * property. It creates the Massa-specific steps for file name, table choice, column formats, row
 * parsing, the import process and conflicts. It also builds an ImporterFromObjects over the given
 * source. SetHome stores the import settings before setting OrigHome, whose setter wraps the
 * original home in a Smart.Home built with ImportSettings.Checker. ImportSettings must therefore
 * be assigned before OrigHome.
 */
using System.Collections;
using System.Collections.Generic;
using OBVEVO.Common.CS.UI.Dialogs;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Import;
using GALRIRIX.Economic.Objects;
using System.Windows.Forms;
using GALRIRIX.Economic.Objects.UInterface;
using GALRIRIX.Economic.Objects.Import.Massa;
using GALRIRIX.Economic.Objects.Smart;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class StepAssembly : StepAssemblyBase
    {
        Settings settings = new Settings();
        IResolver conflictResolver;

        /// <summary>
        /// The setter uses "as", so a value that is not a Massa Settings leaves the field null.
        /// </summary>
        protected override SettingsBase Settings { get { return settings; } set { settings = value as Settings; } }


        public StepAssembly() : base() { }
        public StepAssembly(ImportSettings import_settings) : base(import_settings) { }



        protected override Step_FileName Create_Step_FileName() { return new Step_FileName(settings); }
        protected override Step_ChooseTable Create_Step_ChooseTable() { return new Step_ChooseTable(); }
        protected override Step_FormatForColumnsBase Create_Step_FormatForColumns() { return new Step_FormatForColumns(); }
        protected override Step_ParseRowsBase Create_Step_ParseRows() { return new Step_ParseRows(); }
        protected override Step_ImportProcess Create_Step_ImportProcess() { return new Step_ImportProcess(); }
        protected override Step_ConflictsBase Create_Step_Conflicts() { return new Step_ConflictsBase(); }
        /// <summary>
        /// The home passed in is cast to IEOHome for the importer.
        /// </summary>
        protected override AbstractImporterBase Create_Importer(IHomeBase home, IEnumerable source, int count) { return new ImporterFromObjects((IEOHome)home, source, count); }

        /// <summary>
        /// Only stored here for the base class to read.
        /// </summary>
        public override IResolver ConflictResolver { get { return conflictResolver; } set { conflictResolver = value; } }


        protected override void ApplyConflicts()
        {
        }



        public void SetHome(IImportSettings import_settings)
        {
            // Must run before the OrigHome assignment below, which reads ImportSettings.Checker.
            ImportSettings = import_settings;
            OrigHome = import_settings.Home;
        }

        public IHomeBase OrigHome
        {
            get { return m_OrigHome; }
            set
            {
                m_OrigHome = value;
                m_Home = new GALRIRIX.Economic.Objects.Smart.Home((GALRIRIX.Economic.Import.IEOHome)m_OrigHome, ImportSettings.Checker);
            }
        }
    }
}
