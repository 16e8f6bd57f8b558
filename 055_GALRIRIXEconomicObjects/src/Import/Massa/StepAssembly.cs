/*
 * Wizard assembly for Massa import. It overrides the StepAssemblyBase factories to supply the
 * Massa steps, the base conflict step and an ImporterFromObjects, and it keeps its own Settings
 * instance. After construction, SetHome must be called, as WizardForm does, before the home is
 * used.
 */
using System.Collections.Generic;
using System.Collections;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class StepAssembly : StepAssemblyBase
    {
        #region Settings
        private Settings _Settings = new Settings();
        /// <summary>
        /// The setter uses as, so assigning a SettingsBase that is not this namespace's Settings
        /// stores null.
        /// </summary>
        protected override SettingsBase Settings
        {
            get
            {
                return _Settings;
            }
            set
            {
                _Settings = value as Settings;
            }
        }
        #endregion
        #region Constructors
        //Обязательное объявление
        public StepAssembly() { }

        public StepAssembly(ImportSettings import_settings)
            : base(import_settings) { }
        #endregion

        #region Steps
        protected override Step_FileName Create_Step_FileName()
        {
            // The file-name step is given the same Settings instance this assembly holds.
            return new Step_FileName(_Settings);
        }

        protected override Step_ChooseTable Create_Step_ChooseTable()
        {
            return new Step_ChooseTable();
        }

        protected override Step_FormatForColumnsBase Create_Step_FormatForColumns()
        {
            return new Step_FormatForColumns();
        }

        protected override Step_ParseRowsBase Create_Step_ParseRows()
        {
            return new Step_ParseRows();
        }

        protected override Step_ImportProcess Create_Step_ImportProcess()
        {
            return new Step_ImportProcess();
        }

        protected override Step_ConflictsBase Create_Step_Conflicts()
        {
            // The conflict step is the base type itself, not a Massa subclass.
            return new Step_ConflictsBase();
        }
        #endregion

        #region Importer
        protected override AbstractImporterBase Create_Importer(IHomeBase home, IEnumerable source, int count)
        {
            // home is cast to IEOHome, so the home passed in must implement that interface.
            return new ImporterFromObjects((IEOHome)home, source, count);
        }

        #endregion
        #region ConflictResolver
        private IResolver _ConflictResolver;

        public override IResolver ConflictResolver
        {
            get { return _ConflictResolver; }
            set { _ConflictResolver = value; }
        }
        #endregion
        #region ApplyConflicts
        protected override void ApplyConflicts()
        {
          
        }
        #endregion

        /// <summary>
        /// ImportSettings is assigned before OrigHome because the OrigHome setter reads
        /// ImportSettings.Checker.
        /// </summary>
        public void SetHome(IImportSettings import_settings)
        {
            ImportSettings = import_settings;
            OrigHome = import_settings.Home;
        }

        public IHomeBase OrigHome
        {
            get
            {
                return m_OrigHome;
            }
            set
            {
                m_OrigHome = value;
                // Each assignment builds a new Smart.Home around the original home, using the
                // checker from the current ImportSettings.
                m_Home = new Smart.Home((IEOHome)m_OrigHome, ImportSettings.Checker);
            }
        }
    }
}
