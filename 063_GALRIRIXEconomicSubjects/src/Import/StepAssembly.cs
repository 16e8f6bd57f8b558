/*
 * Specialises the generic import wizard for subjects by supplying the subject steps, importer and
 * conflict resolver, and it reroutes the end of the import when ShowMerger is set. SetHome must
 * run before the wizard is used, because assigning OrigHome wraps the original home in a
 * Smart.Home built with the settings' Checker. With the merger on, conflicts are read from the
 * importer's SubjectsImporterResolve. The wizard then finishes, returns to column parsing, or
 * moves to the Conflicts step; with the merger off, the base behaviour is kept.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Importers;
using GALRIRIX.Economic.IESObjects;
using GALRIRIX.Economic.Subjects.Importers;
using GALRIRIX.Economic.Subjects.Merger;
using GALRIRIX.Economic.Subjects.Smart;
using GALRIRIX.Economic.Subjects.UI;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class StepAssembly : StepAssemblyBase
    {
        private Settings m_Settings;
        /// <summary>
        /// Settings are created on first read. The setter stores null when the value is not a
        /// Settings instance, so the next read creates fresh settings.
        /// </summary>
        protected override SettingsBase Settings
        {
            get
            {
                if (m_Settings == null)
                    m_Settings = new Settings();
                return m_Settings;
            }
            set { m_Settings = value as Settings; }
        }

        public StepAssembly()
            : base()
        {
        }

        private ImportSettings m_settings;
        private ImportSettings Import_settings
        {
            get { return m_settings; }
            set { m_settings = value; }
        }

        public StepAssembly(ImportSettings import_settings)
            : base(import_settings)
        {
        }

        /// <summary>
        /// When NotShowOptUpdateContragents is set, the option list is rebuilt one element shorter,
        /// copying every option except the one with the fixed name tested here. The j &lt;
        /// opt.Length guard stops copying once the shorter array is full. The list is replaced on
        /// the shared Settings object, so later steps also see the shortened list.
        /// </summary>
        protected override Step_FileName Create_Step_FileName()
        {
            if ( ImportSettings.NotShowOptUpdateContragents )
            {
                Option[] opt = new Option[Settings.options.ListOptions.Length - 1];                
                int j = 0;
                for ( int i = 0 ; i < Settings.options.ListOptions.Length ; i++)
                {
                    if ( Settings.options.ListOptions[ i ].Name != "Обновлять контрагентов при импорте" && j < opt.Length )
                    {
                        opt[ j++ ] = Settings.options.ListOptions[i];
                    }
                }

                Settings.options.ListOptions = opt;
            }

            return new Step_FileName( Settings );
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
            return new Step_Conflicts();
        }

        /// <summary>
        /// The home is cast to IESHome, so a home of any other type throws an invalid cast here.
        /// </summary>
        protected override AbstractImporterBase Create_Importer(
            IHomeBase home,
            System.Collections.IEnumerable source,
            int count)
        {
            return new ImporterFromSubjects((IESHome)home, source, count);
        }

        private IResolver m_ConflictResolver;
        /// <summary>
        /// Falls back to Conflict.DefaultResover on first read when no resolver has been assigned.
        /// </summary>
        public override IResolver ConflictResolver
        {
            get
            {
                if (m_ConflictResolver == null)
                    m_ConflictResolver = new Conflict.DefaultResover();
                return m_ConflictResolver;
            }
            set { m_ConflictResolver = value; }
        }

        /// <summary>
        /// Applies the import's conflicts to the original home through ConflictResolver, passing
        /// the smart home's AddedItems alongside.
        /// </summary>
        protected override void ApplyConflicts()
        {
            Conflict.Apply(
                (IESHome)m_OrigHome,
                m_ImportProcess.m_Conflicts,
                ConflictResolver,
                             m_Home.AddedItems);
        }

        /// <summary>
        /// ImportSettings is stored first because the OrigHome setter reads ImportSettings.Checker.
        /// In the reverse order, the smart home would be built with the previous settings' checker.
        /// </summary>
        public void SetHome(IImportSettings import_settings)
        {
            base.ImportSettings = import_settings;
            OrigHome = import_settings.Home;
        }

        /// <summary>
        /// This property hides the base OrigHome with new. Assigning it through a base-typed
        /// reference bypasses this setter and leaves m_Home unrebuilt.
        /// </summary>
        public new IHomeBase OrigHome
        {
            get
            {
                return m_OrigHome;
            }
            set
            {
                m_OrigHome = value;
                m_Home = new Smart.Home( ( IESHome )m_OrigHome , ImportSettings.Checker );
            }
        }

        /// <summary>
        /// With the merger on and no conflicts, an unfinished parse only saves settings. A finished
        /// parse relabels Next as finish and saves with saved_line temporarily zeroed, then
        /// restores it; for example, 120 becomes 0 for the save and 120 again afterwards. When
        /// conflicts exist, the resolver's list is copied onto the import process so the Conflicts
        /// step can load it.
        /// </summary>
        protected override void ucImportProcess_m_StopEvent()
        {
            if ( ImportSettings.ShowMerger )
            {
                m_ButtonNext.Enabled = true;
                if ( ( m_ImportProcess.ImporterResolve as SubjectsImporterResolve ).m_Conflicts.Count == 0 )
                {
                    if ( !ParsingFinished )
                    {
                        base.FinalSaveSettings();
                        return;
                    }
                    m_ButtonNext.Text = FinishButtonText;
                    int j = Settings.saved_line;
                    Settings.saved_line = 0;
                    base.FinalSaveSettings();
                    Settings.saved_line = j;
                }
                else
                {
                    m_ImportProcess.m_Conflicts = ( m_ImportProcess.ImporterResolve as SubjectsImporterResolve ).m_Conflicts;
                }
            }
            else
            {
                base.ucImportProcess_m_StopEvent();
            }
        }

        /// <summary>
        /// With no conflicts, the wizard finishes if the session is complete and otherwise returns
        /// to column parsing. With conflicts, it hides Back, relabels Next, hooks Cancel, loads the
        /// conflicts with the source file name into the Conflicts step and moves there.
        /// </summary>
        protected override Step Next_ForFinishedImportProcess()
        {
            if ( ImportSettings.ShowMerger )
            {
                if ( ( m_ImportProcess.ImporterResolve as SubjectsImporterResolve ).m_Conflicts.Count == 0 )
                {
                    if ( base.CheckForFinishedImportSession() )
                    {
                        return Step.Finish;
                    }
                    else
                    {
                        return Next_ForChoosedColumnParsers();
                    }
                }
                else
                {
                    m_ImportProcess.m_Conflicts = ( m_ImportProcess.ImporterResolve as SubjectsImporterResolve ).m_Conflicts;
                    m_ButtonBack.Visible = false;
                    m_ButtonNext.Text = FinishButtonText;
                    m_ButtonCancel.Click += new EventHandler( m_ButtonCancel_Click );
                    step_Conflicts.DataLoad( m_ImportProcess.m_Conflicts , Settings.file_name );
                    return Step.Conflicts;
                }
            }
            else
            {
                return base.Next_ForFinishedImportProcess();
            }
        }

    }

}
