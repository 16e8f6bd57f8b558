/*
 * Runs an already-built importer inside a two-panel wizard: an import-progress page followed by a
 * conflicts page. The constructor wires the progress start and stop events, configures the panels,
 * builds the smart home around the given home and checker, and starts the wizard. GetNextStep maps
 * the integer step onto the Step enum. Start copies options and hands the process to the progress
 * control; a finished import either closes the wizard or loads conflicts; and the Conflicts step
 * applies them to the original home and closes.
 */
using System.Windows.Forms;
using OBVEVO.Common.CS.Common;
using OBVEVO.Common.CS.UI.Dialogs;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Importers;
using GALRIRIX.Economic.IESObjects;
using GALRIRIX.Economic.Subjects.Merger;
using GALRIRIX.Economic.Subjects.Smart;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class StepAssembly_ExternalProcess : WizardBase
    {
        /// <summary>
        /// Start is -1, so ImportProces is 0 and Conflicts is 1, matching the order of the panels
        /// passed to ConfigureWizard.
        /// </summary>
        protected enum Step
        {
            Start = -1,
            ImportProces,
            Conflicts,
            Close,
        };
        protected IESHome m_OrigHome;
        protected Smart.Home m_Home;
        public LengthFieldsChecker m_FieldsChecker; 
        protected AbstractImporterBase m_ImportProcess;

        Step_ImportProcess step_importProcess = new Step_ImportProcess();
        Step_Conflicts step_Conflicts = new Step_Conflicts();
        /// <summary>
        /// Default settings, replaced only when the constructor receives non-null settings.
        /// </summary>
        protected Settings m_Settings = new Settings();
        protected string NextButtonText = string.Format( "Далее {0}" , '→' );
        protected string FinishButtonText = "Завершить";

        public StepAssembly_ExternalProcess( AbstractImporterBase process, Settings settings, IESHome Home ,
                                             LengthFieldsChecker checker )
           
        {
            if ( settings != null )
            {
                m_Settings = settings;
            }
            m_ImportProcess = process;
           
            step_importProcess.ucImportProcess.m_StartEvent += new OBVEVO.Common.CS.UCProgress.StartHandler( ucImportProcess_m_StartEvent );
            step_importProcess.ucImportProcess.m_StopEvent += new OBVEVO.Common.CS.UCProgress.StopHandler( ucImportProcess_m_StopEvent );

            ConfigureWizard();

            // SetHome must precede StartWizard because the Start step reads both m_Home and
            // OrigHome.
            SetHome( Home , checker );

            m_ButtonCancel.Click += new System.EventHandler( m_ButtonCancel_Click );
            m_ButtonBack.Visible = false;
            StartWizard();
        }

        private void ConfigureWizard()
        {           
            WizardStep[] stepsForExternal =
            {
                new WizardStep( this.step_importProcess.pnl, "Импорт данных", "Процесс импорта данных", false, NextButtonText ),
                new WizardStep( this.step_Conflicts.pnl, "Обнаруженные конфликты импорта", "", false, FinishButtonText )
            };
            base.ConfigureWizard( stepsForExternal);

        }

        private Step GetNextStepExternal( Step currentStep )
        {
            switch ( currentStep )
            {
                case Step.Start:
                    return this.Next_ForExternal();
                case Step.ImportProces:
                    return this.Next_ForFinishedImportProcess();                
                case Step.Conflicts:
                    return this.ApplyResolvedConflicts();
                default:
                    return Step.Start;
            }
        }

        protected override int GetNextStep( int currentStep )
        {
            return ( int )this.GetNextStepExternal( (Step)currentStep );
        }

        /// <summary>
        /// Any move to a different step is allowed; a transition to the same step is refused.
        /// </summary>
        protected override bool ValidateTransition( int currentStep , int nextStep )
        {
            return currentStep != nextStep;
        }

        /// <summary>
        /// Duplicate checking is on unless OptDoNotCheckDuplicates is ticked, and the original home
        /// uses initial values for duplicates when that option is ticked. The options object must
        /// be an Options instance for the cast to succeed.
        /// </summary>
        private Step Next_ForExternal()
        {
            m_ButtonBack.Visible = false;
            m_ButtonNext.Text = NextButtonText;
            m_Home.CheckForDuplicates = !m_Settings.options.OptDoNotCheckDuplicates.Checked;
            OrigHome.UseInitialForDuplicates = ( m_Settings.options as Options ).OptUseInitialForDuplicates.Checked;
            step_importProcess.ucImportProcess.SetProcess( m_ImportProcess );
            step_importProcess.ucImportProcess.ShowInfoMessages = m_Settings.options.OptVerboseOutput.Checked;
            return Step.ImportProces;
        }

        /// <summary>
        /// With no conflicts, the wizard closes with OK at once. Otherwise the conflicts load into
        /// the Conflicts page with the settings' file name.
        /// </summary>
        protected Step Next_ForFinishedImportProcess()
        {
            if ( m_ImportProcess.m_Conflicts.Count == 0 )
            {
                base.CloseWizard(DialogResult.OK);
                return Step.Close;
            }

            m_ButtonBack.Visible = false;
            step_Conflicts.DataLoad( m_ImportProcess.m_Conflicts , m_Settings.file_name );
            return Step.Conflicts;
        }

        /// <summary>
        /// Takes the largest width and the largest height across the child panels independently,
        /// then adds margins; for example, panels of 400x300 and 500x200 give 510x450. The foreach
        /// casts every child control to Panel.
        /// </summary>
        public virtual System.Drawing.Size CalculateMaxSize()
        {
            int H = 0 , W = 0;
            foreach ( Panel pnl in this.Controls )
            {
                if ( W <= ( pnl as Panel ).Size.Width )
                {
                    W = ( pnl as Panel ).Size.Width;
                }
                if ( H <= ( pnl as Panel ).Size.Height )
                {
                    H = ( pnl as Panel ).Size.Height;
                }
            }
            return new System.Drawing.Size( W + 10 , H + 150 );
        }

        /// <summary>
        /// The checker is stored before OrigHome is assigned because that setter builds m_Home with
        /// m_FieldsChecker.
        /// </summary>
        public void SetHome(IESHome Home, LengthFieldsChecker checker)
        {
            m_FieldsChecker = checker;
            OrigHome = Home;
        }

        public IESHome OrigHome
        {
            get { return m_OrigHome; }
            set
            {
                m_OrigHome = value;
                m_Home = new Smart.Home( m_OrigHome , m_FieldsChecker );
            }
        }

        /// <summary>
        /// Closes the hosting form, not just the wizard panel.
        /// </summary>
        protected void m_ButtonCancel_Click( object sender , System.EventArgs e )
        {
            this.ParentForm.Close();
        }

        /// <summary>
        /// Blocks Next while the import is running.
        /// </summary>
        protected void ucImportProcess_m_StartEvent()
        {
            m_ButtonNext.Enabled = false;
            m_ButtonNext.Text = NextButtonText;
        }

        /// <summary>
        /// Re-enables Next when the import stops, and labels it as finish when no conflicts were
        /// found.
        /// </summary>
        protected virtual void ucImportProcess_m_StopEvent()
        {
            m_ButtonNext.Enabled = true;

            if ( m_ImportProcess.m_Conflicts.Count == 0 )
            {
                m_ButtonNext.Text = FinishButtonText;
            }
        }
        /// <summary>
        /// Applies the conflicts with a null resolver, passing the smart home's added items, then
        /// ends the wizard.
        /// </summary>
        protected Step ApplyResolvedConflicts()
        {
            Merger.Conflict.Apply( 
                (IESHome)m_OrigHome, 
                m_ImportProcess.m_Conflicts  ,
                null,
                m_Home.AddedItems );
            return Step.Close;
        }

    }

}
