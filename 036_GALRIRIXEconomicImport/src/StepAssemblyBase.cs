/*
 * Runs a multi-page import wizard: choose a source type and settings, choose a table, set column
 * formats, review parsed rows, run the import and resolve conflicts. WizardBase asks GetNextStep
 * and GetPreviousStep for the target page, and Next and Back dispatch on the current Step to
 * handlers. These handlers move data between the step panels, the shared Settings object and the
 * source batch, and show or hide the Back button. Rows are parsed and imported in blocks of
 * RowsPerBlock. Settings.saved_line records progress and is written to a settings file on step
 * changes, so an unfinished session can be offered for resumption. The source batch is built on a
 * worker thread while the UI thread keeps pumping messages.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using System.Drawing;
using System.IO;
using OBVEVO.Common;
using OBVEVO.Common.CS.UI.Dialogs;
using System.Threading;
using OBVEVO.Common.CS.Common;
using log4net;

namespace GALRIRIX.Economic.Import
{
    public abstract class StepAssemblyBase : WizardBase, IStepAssembly
    {
        public abstract IResolver ConflictResolver { get; set; }
        public IList ImportResults { get { return m_Home.AddedItems; } } 

        protected readonly ILog Log = LogManager.GetLogger(typeof(StepAssemblyBase));

        /// <summary>
        /// Home returns m_OrigHome, while importers created here receive m_Home.
        /// </summary>
        protected IHomeBase m_OrigHome;
        protected IHomeBase m_Home;
        protected IImportSettings m_ImportSettings;
        protected abstract SettingsBase Settings { get; set; }                

        /// <summary>
        /// Empty until a settings file is chosen or FinalSaveSettings creates one. Later saves then
        /// reuse this name.
        /// </summary>
        private string m_SettingsFileName = "";

        protected bool m_ShowBackButton = true;
        protected ISourceBatch m_SourceBatch;
        protected ISource m_Source;
        protected AbstractImporterBase m_ImportProcess;
        /// <summary>
        /// Set when column parsing begins and cleared by Next_ForStart. While it is false,
        /// ParsingFinished reports true.
        /// </summary>
        public bool m_ParsingStarted = false;

        protected bool m_SaveSettings = true;

        /// <summary>
        /// Number of rows parsed and imported per pass. After each unfinished pass, saved_line
        /// advances by this amount.
        /// </summary>
        public const int RowsPerBlock = 200;

        /// <summary>
        /// These three fields are shared with the worker thread in CreateSourceBatch. The flag is
        /// polled by the UI loop, the exception is handed back to it, and the specification is
        /// passed in.
        /// </summary>
        private bool m_CreatingSourceBatch;
        private Exception m_SourceBatchException;
        private TypeSpecification m_PendingSpecification;

        /// <summary>
        /// Each value equals the index of its page in the ConfigureWizard array. Start (-1) comes
        /// before the first page, and Close indexes the blank trailing page.
        /// </summary>
        public enum Step
        {
            Start = -1,
            ChooseType = 0,
            ChooseSource = 1,
            ChooseFormatForColumns = 2,
            ParseRows = 3,
            ImportProces = 4,
            Conflicts = 5,
            Close = 6,
        }

        protected string NextButtonText = String.Format("Далее {0}", '→');
        protected string FinishButtonText = "Завершить";

        public IHomeBase Home
        {
            get { return m_OrigHome; }
        }

        public bool ParsingStarted
        {
            get { return m_ParsingStarted; }
            set { m_ParsingStarted = value; }
        }

        public string PathToDirectoryWithRecentSettings;

        private Step_FileName step_FileName;
        private Step_ChooseTable step_ChooseTable;
        private Step_FormatForColumnsBase step_FormatForColumns;
        private Step_ParseRowsBase step_ParseRows;
        private Step_ImportProcess step_ImportProcess;        
        protected Step_ConflictsBase step_Conflicts;

        

        public IImportSettings ImportSettings
        {
            get { return m_ImportSettings; }
            set { m_ImportSettings = value; }
        }

        /// <summary>
        /// все ли найденные строки распарсины?
        /// </summary>
        protected bool ParsingFinished
        {
            get
            {
                if (!m_ParsingStarted)
                {
                    return true;
                }

                // Compares progress against the rows left after first_line. Example: first_line 1,
                // Count 501, saved_line 400 gives 600 >= 500, so finished; saved_line 200 gives
                // 400 >= 500, so not finished. Requires m_Source to be set once parsing has
                // started.
                return ((Settings.saved_line + RowsPerBlock) >= (m_Source.Count - Settings.first_line));
            }
        }

        public bool ShowMerger
        {
            get;
            set;
        }

        protected abstract Step_FileName Create_Step_FileName();
        protected abstract Step_ChooseTable Create_Step_ChooseTable();
        protected abstract Step_FormatForColumnsBase Create_Step_FormatForColumns();
        protected abstract Step_ParseRowsBase Create_Step_ParseRows();
        protected abstract Step_ImportProcess Create_Step_ImportProcess();
        protected abstract Step_ConflictsBase Create_Step_Conflicts();

        protected abstract AbstractImporterBase Create_Importer(IHomeBase home, IEnumerable source, int count);
        protected abstract void ApplyConflicts();

        public StepAssemblyBase()
        {
            // With a null path, StartObject falls back to the executable's directory, and
            // FirstPosition is not called.
            this.StartObject(null);
        }

        public StepAssemblyBase(ImportSettings import_settings)
        {
            this.ImportSettings = import_settings;

            this.StartObject(import_settings.PathToDirectoryWithRecentSettings);
            // Called after StartObject, because the step objects exist only from that point.
            step_FileName.FirstPosition();
        }

        /// <summary>
        /// The order matters: the steps are created, ChooseTable receives this assembly, and then
        /// events are wired and the wizard is started.
        /// </summary>
        private void StartObject(string PathToDirectoryWithRecentSettings)
        {
            InitStepsObjects();            

            step_ChooseTable.StepAssembly = this;

            m_SaveSettings = true;
            // An empty or nonexistent directory falls back to the folder of the running
            // executable.
            this.PathToDirectoryWithRecentSettings =
                !string.IsNullOrEmpty(PathToDirectoryWithRecentSettings) && Directory.Exists(PathToDirectoryWithRecentSettings) ?
                PathToDirectoryWithRecentSettings : Path.GetDirectoryName(Application.ExecutablePath);

            ConfigureStepAssembly();
        }

        private void InitStepsObjects()
        {
            step_FileName = Create_Step_FileName();
            step_ChooseTable = Create_Step_ChooseTable();
            step_FormatForColumns = Create_Step_FormatForColumns();
            step_ParseRows = Create_Step_ParseRows();
            step_ImportProcess = Create_Step_ImportProcess();
            step_Conflicts = Create_Step_Conflicts();
        }
        

        private void ConfigureStepAssembly()
        {
            // Hooked before the wizard starts, so every import run toggles the Next button and
            // saves progress when it stops.
            step_ImportProcess.ucImportProcess.m_StartEvent += new OBVEVO.Common.CS.UCProgress.StartHandler(ucImportProcess_m_StartEvent);
            step_ImportProcess.ucImportProcess.m_StopEvent += new OBVEVO.Common.CS.UCProgress.StopHandler(ucImportProcess_m_StopEvent);

            ConfigureWizard();

            m_ButtonCancel.Click += new EventHandler(m_ButtonCancel_Click);

            m_ButtonBack.Visible = false;
            StartWizard();
        }

        public void HideWaiter()
        {
            this.Cursor = Cursors.Arrow;
            this.Enabled = true;
        }

        /// <summary>
        /// Disabling the whole control blocks user input while the source batch is built and
        /// messages are still being pumped.
        /// </summary>
        public void ShowWaiter()
        {
            this.Cursor = Cursors.WaitCursor;
            this.Enabled = false;
        }

        private void ConfigureWizard()
        {
            // The array order must match the Step enum, because step values are used as page
            // indexes. The ParseRows page gets its own Next-button caption.
            this.ConfigureWizard(new WizardStep[] {
                new WizardStep(step_FileName.pnl, "Выбор источника данных", "Выберите источник данных, укажите настройки импорта", true, NextButtonText),
                new WizardStep(step_ChooseTable.pnl, "Источник данных", "Выберите источник данных из которого следует импортировать", true, NextButtonText),
                new WizardStep(step_FormatForColumns.pnl, "Формат столбцов", "Укажите форматы столбцов для распознавания", true, NextButtonText),
                new WizardStep(step_ParseRows.pnl, "Распознанные поля", "Отредактируйте если необходимо распознанные поля", true, "Импорт"),
                new WizardStep(step_ImportProcess.pnl, "Импорт данных", "Процесс импорта данных", false, NextButtonText),
                new WizardStep(step_Conflicts.pnl, "Обнаруженные конфликты импорта", "", false, NextButtonText),
                new WizardStep(new Panel(), "addition", "addition")
            });
        }

        /// <summary>
        /// Asks the handler for the current page which page comes next. If the handler throws, a
        /// message is shown and the wizard returns to the first page through Next_ForStart.
        /// </summary>
        private Step Next(Step step)
        {
            Step next_step = Step.Start;

            try
            {
                switch (step)
                {
                    case Step.Start:
                        next_step = Next_ForStart();
                        break;

                    case Step.ChooseType:                        
                        next_step = Next_ForChoosedSourceBatch();
                        break;

                    case Step.ChooseSource:
                        next_step = Next_ForChoosedSource();
                        break;

                    case Step.ImportProces:
                        next_step = Next_ForFinishedImportProcess();
                        break;

                    case Step.ChooseFormatForColumns:
                        next_step = Next_ForChoosedColumnParsers();
                        break;

                    case Step.ParseRows:
                        next_step = Next_ForParsedRows();
                        break;

                    case Step.Conflicts:
                        next_step = ApplyResolvedConflicts();
                        break;

                    default:
                        next_step = Step.Start;
                        break;
                }
            }
            catch (System.Reflection.TargetInvocationException exc)
            {
                Log.Error(exc);
                MessageBox.Show("Обнаружена проблема в импортируемом файле, для дальнейшего импорта, откройте файл в MS Excel и разрешите его редактирование");
                next_step = Next_ForStart();
            }
            catch (IOException exc)
            {
                Log.Error(exc);
                MessageBox.Show("Операция не может быть завершена, поскольку файл открыт в другой программе");
                next_step = Next_ForStart();
            }
            catch (Exception exc)
            {                
                Alert.ShowErrorBox(new Exception("Ошибка при открытии источника данных", exc), null);
                next_step = Next_ForStart();
            }
            finally
            {
                // Settings are saved only when the page actually changes. A handler that fails
                // validation and returns the same step does not save, and neither does leaving
                // Start.
                if (step != Step.Start && step != next_step)
                {
                    FinalSaveSettings();
                }    
            }
            return next_step;
        }

        /// <summary>
        /// Steps not listed here return themselves, which ValidateTransition rejects. Every call
        /// saves settings, whatever the outcome.
        /// </summary>
        private Step Back(Step step)
        {
            try
            {
                switch (step)
                {

                    case Step.ChooseSource:
                        return Back_ForChoosedSource();

                    case Step.ChooseFormatForColumns:
                        return Back_ForChoosedFormatForColumns();

                    case Step.ParseRows:
                        return Previous_ForParsedRows();

                    default:
                        return step;
                }
            }            
            finally
            {
                FinalSaveSettings();
            }
        }

        protected override int GetNextStep(int currentStep)
        {
            return (int)Next((Step)currentStep);
        }

        protected override int GetPreviousStep(int currentStep)
        {
            return (int)Back((Step)currentStep);
        }

        protected override bool ValidateTransition(int currentStep, int nextStep)
        {
            // Returning the current step from a handler keeps the user on that page; this check
            // makes that work.
            return (currentStep != nextStep);
        }

        /// <summary>
        /// Resets the parsing and Back-button state and reloads the recent-settings list from
        /// PathToDirectoryWithRecentSettings.
        /// </summary>
        private Step Next_ForStart()
        {
            m_ButtonBack.Visible = false;

            m_ParsingStarted = false;
            m_ShowBackButton = true;

            step_FileName.DataLoad(PathToDirectoryWithRecentSettings);

            return Step.ChooseType;
        }

        public void FinalSaveSettings()
        {
            if (m_SaveSettings)
            {
                // When there is no name yet, or only the bare ".import.settings.xml" name, a new
                // name is created and stored in m_SettingsFileName inside the condition. Later
                // saves then write to that same file.
                string s = (m_SettingsFileName == "" || Path.GetFileName(m_SettingsFileName) == ".import.settings.xml") ? (m_SettingsFileName = step_FileName.CreateNewSettingsFileName()) : m_SettingsFileName;
                Utils.Log.Info(s);
                Settings.Save(s);
            }
        }

        public Step Next_ForChoosedSourceBatch()
        {
            if (!step_FileName.ValidateNext())
            {
                m_ButtonBack.Visible = false;
                return Step.ChooseType;
            }

            SettingsBase settings = Settings;
            // The ref parameters let the panel replace the settings object, the settings file name
            // and the save flag together.
            step_FileName.SaveSettings(ref settings, ref m_SettingsFileName, ref m_SaveSettings);            
            Settings = settings;            

            TypeSpecification typeSpec = Settings.Specification;

            m_ImportProcess = typeSpec.CreateImporter(Settings, m_Home);

            // A specification that supplies its own importer skips the table, format and parse
            // pages and goes straight to the import page.
            if (m_ImportProcess != null)
            {
                step_ImportProcess.ucImportProcess.SetProcess(m_ImportProcess);
                step_ImportProcess.ucImportProcess.ShowInfoMessages = Settings.options.OptVerboseOutput.Checked;
                m_ButtonBack.Visible = false;
                return Step.ImportProces;
            }
                       
            // Any earlier batch is disposed first, so returning to this page does not leave the
            // previous source open.
            DisposeSourceBatch();

            CreateSourceBatch(typeSpec);

            step_ChooseTable.DataLoad(m_SourceBatch, Settings);            
            // The handler is removed before being added, so returning here several times keeps
            // a single double-click handler.
            step_ChooseTable.FirstLineDoubleClickEvent -= new Step_ChooseTable.FirstLineDoubleClickHandler(ClickNextStep);
            step_ChooseTable.FirstLineDoubleClickEvent += new Step_ChooseTable.FirstLineDoubleClickHandler(ClickNextStep);

            // When the user resumes an unfinished session, the ChooseSource page is skipped and
            // the flow jumps ahead to parsing.
            if (FindSavedSettings())
            {
                return Next_ForChoosedColumnParsers();
            }

            return Step.ChooseSource;
        }

        /// <summary>
        /// Runs on the worker thread. The finally block clears m_CreatingSourceBatch even on
        /// failure, so the waiting loop in CreateSourceBatch always ends.
        /// </summary>
        private void CreateSourceBatchWorker()
        {
            try
            {
                m_SourceBatch = m_PendingSpecification.CreateSourceBatch(Settings);
            }
            catch (Exception exc)
            {
                m_SourceBatchException = exc;
            }
            finally
            {
                m_CreatingSourceBatch = false;
                m_PendingSpecification = null;
            }
        }

        private void CreateSourceBatch(TypeSpecification typeSpec)
        {
            ShowWaiter();

            m_CreatingSourceBatch = true;
            m_SourceBatchException = null;
            m_PendingSpecification = typeSpec;

            Thread thread = new Thread(new ThreadStart(CreateSourceBatchWorker));
            thread.Start();

            // Polls every 10 ms and calls DoEvents so the window keeps repainting while the batch
            // is built.
            while (m_CreatingSourceBatch)
            {
                Thread.Sleep(10);
                Application.DoEvents();
            }

            HideWaiter();

            if (m_SourceBatchException != null)
            {
                // Rethrown on the UI thread so the catch blocks in Next can handle it.
                throw m_SourceBatchException;
            }
        }

        public Step Next_ForChoosedSource()
        {            
            // The page's choices are saved into Settings first, because GetSource reads
            // Settings.start_page.
            step_ChooseTable.DataSave(Settings);
            
            m_Source = m_SourceBatch.GetSource(Settings.start_page);

            m_SourceBatch.PrepareColumnParsersByDefault(m_Source, Settings);

            step_FormatForColumns.DataLoad(m_Source, Settings);

            m_ButtonBack.Visible = true;

            return Step.ChooseFormatForColumns;
        }

        private Step Back_ForChoosedSource()
        {
            m_ButtonBack.Visible = false;
            step_ChooseTable.DataSave(Settings);
            return Step.ChooseType;
        }        
        
        /// <summary>
        /// Also runs again for every further block after an import pass. Continuing requires at
        /// least one column with a parser. If Settings.columns is empty, the loop does not run and
        /// IsValid stays true from DataSave.
        /// </summary>
        protected Step Next_ForChoosedColumnParsers()
        {
            m_ParsingStarted = true;

            m_ButtonBack.Visible = true;

            bool IsValid = false;
            step_FormatForColumns.DataSave(ref IsValid);

            if (!IsValid)
                return Step.ChooseFormatForColumns;

            foreach (ColumnFormatBase colformat in Settings.columns)
            {
                IsValid = colformat.Parsers.Count > 0;

                if (IsValid)
                    break;
            }

            if (!IsValid)
            {
                Alert.Warning(this, "Не были выбраны форматы столбцов для распознавания. Переход на следующий шаг невозможен.");
                return Step.ChooseFormatForColumns;
            }            

            step_ParseRows.DataLoad(Settings, m_Source, RowsPerBlock); 

            return Step.ParseRows; 
        }

        private Step Back_ForChoosedFormatForColumns()
        {
            m_ButtonBack.Visible = m_ShowBackButton;
            return Step.ChooseSource;
        }        

        private Step Next_ForParsedRows()
        {
            // If no row was accepted, the user is asked. Yes accepts every row and re-reads the
            // list and count; No stays on the page.
            IEnumerable list = step_ParseRows.ParsedSubjects;
            int count = step_ParseRows.ParsedSubjects_Count;

            if (step_ParseRows.ResolvedSubjects_Count == 0)
            {
                if (MessageBox.Show("Вы не приняли ни одного поля для импорта.\r\n Желаете импортировать все автоматически?", "Внимание", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    step_ParseRows.DoOkAll();
                    list = step_ParseRows.ParsedSubjects;
                    count = step_ParseRows.ParsedSubjects_Count;

                } else {
                    return Step.ParseRows;
                }
            }

            // The Back button stays hidden from the start of the import onward.
            m_ShowBackButton = false;
            m_ButtonBack.Visible = false;

            m_ImportProcess = Create_Importer(this.m_Home, list, count);
            // True unless "do not note" is checked while the absolute-path option is unchecked.
            // Example: DoNotNote true with AbsPath false gives false; DoNotNote true with AbsPath
            // true gives true.
            m_ImportProcess.WriteImportSourceToNote = !Settings.options.OptDoNotNoteImportSource.Checked || Settings.options.OptWriteAbsolutePathForFile.Checked;

            step_ImportProcess.ucImportProcess.SetProcess(m_ImportProcess);

            // WasLoaded is a one-time flag. When it is set, this pass only clears it instead of
            // starting the process.
            if (step_ImportProcess.WasLoaded)
            {
                step_ImportProcess.WasLoaded = false;
            }
            else
            {
                step_ImportProcess.ucImportProcess.StartProcess();
            }

            return Step.ImportProces;
        }

        protected Step Previous_ForParsedRows()
        {
            m_ButtonBack.Visible = m_ShowBackButton;
            return Step.ChooseFormatForColumns;
        }        

        /// <summary>
        /// Without conflicts, the wizard either closes or moves on to the next block. With
        /// conflicts, it shows the conflicts page and the Next button reads as the finish caption.
        /// </summary>
        protected virtual Step Next_ForFinishedImportProcess()
        {
            if (m_ImportProcess.m_Conflicts.Count == 0)
            {
                if (CheckForFinishedImportSession())
                {
                    return Step.Close;
                }
                else
                {
                    return Next_ForChoosedColumnParsers();
                }
            }

            m_ButtonBack.Visible = false;
            m_ButtonNext.Text = FinishButtonText;
            m_ButtonCancel.Click += new EventHandler(m_ButtonCancel_Click);

            step_Conflicts.DataLoad(m_ImportProcess.m_Conflicts, Settings.file_name);

            return Step.Conflicts;
        }

        /// <summary>
        /// Takes the largest width and height among the child controls and pads them by 10 and 150.
        /// Every child must be a Panel, or the cast in foreach throws.
        /// </summary>
        public virtual Size CalculateMaxSize()
        {
            int height = 0, width = 0;
            foreach (Panel p in Controls)
            {
                if (p.Size.Width > width)
                {
                    width = p.Size.Width;
                }
                if (p.Size.Height > height)
                {
                    height = p.Size.Height;
                }
            }
            return new Size(width + 10, height + 150);
        }

        protected void m_ButtonCancel_Click(object sender, EventArgs e)
        {
            this.ParentForm.Close();
        }

        public delegate void VoidDelegate();

        protected void ucImportProcess_m_StartEvent()
        {
            // The start event can arrive on another thread, so the method re-invokes itself on the
            // UI thread before touching the buttons.
            if (this.InvokeRequired)
            {
                VoidDelegate vd = new VoidDelegate(ucImportProcess_m_StartEvent);
                this.Invoke(vd);
                return;
            }
            
            m_ButtonNext.Enabled = false;
            m_ButtonNext.Text = NextButtonText;
        }

        protected virtual void ucImportProcess_m_StopEvent()
        {
            m_ButtonNext.Enabled = true;

            // Progress is saved only when there are no conflicts. When all rows are done, the file
            // is saved with saved_line 0 so the stored session counts as complete. The in-memory
            // value (for example 400) is then restored for CheckForFinishedImportSession.
            if (m_ImportProcess.m_Conflicts.Count == 0)
            {
                if (!ParsingFinished)
                {
                    FinalSaveSettings();
                }
                else
                {
                    m_ButtonNext.Text = FinishButtonText;
                    int temp = Settings.saved_line;

                    Settings.saved_line = 0;
                    FinalSaveSettings();

                    Settings.saved_line = temp;
                }
            }
        }

        protected Step ApplyResolvedConflicts()
        {            
            // Conflicts are applied first; then the same close-or-continue decision as for an
            // import without conflicts is made.
            ApplyConflicts();

            if (CheckForFinishedImportSession())
            {
                return Step.Close;
            }
            else
            {
                return Next_ForChoosedColumnParsers();
            }
        }

        protected bool CheckForFinishedImportSession()
        {
            // When all rows are done, saved_line is reset to 0, saved, and the wizard closes with
            // OK.
            if (ParsingFinished)
            {
                Settings.saved_line = 0;
                FinalSaveSettings();
                CloseWizard(DialogResult.OK);
                return true;
            }

            // The save happens before the increment, so the file holds the offset of the block
            // just imported, while memory moves on. Example: 200 is saved and the value becomes
            // 400.
            FinalSaveSettings();
            Settings.saved_line += RowsPerBlock;
            return false;
        }

        public void SetNextButtonText()
        {
            if (ParsingFinished)
                m_ButtonNext.Text = FinishButtonText;
        }

        public void ClickNextStep()
        {
            // Also used as the first-line double-click handler of the table page.
            m_ButtonNext.PerformClick();
        }

        /// <summary>
        /// Ищем сохраненные настройки
        /// </summary>        
        private bool FindSavedSettings()
        {
            // A nonzero saved_line means an earlier session stopped partway through. Yes loads the
            // source and formats, and the caller then continues to parsing; No resets the offset
            // to 0.
            if (Settings.saved_line != 0)
            {
                if (MessageBox.Show("Выбранный сеанс импорта не был закончен.\r\nВосстановить предыдущую сессию?", "Внимание", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    m_ShowBackButton = false;
                    Next_ForChoosedSource();
                    return true;
                                    
                }
                else
                {
                    Settings.saved_line = 0;
                    m_ButtonBack.Visible = true;
                    return false;
                }
            }

            m_ButtonBack.Visible = true;
            return false;
        }

        private void DisposeSourceBatch()
        {
            if (m_SourceBatch != null)
            {
                m_SourceBatch.Dispose();
                // Cleared after disposal, so a second call does nothing.
                m_SourceBatch = null;
            }
        }

        public void Dispose()
        {            
            // Releases only the source batch.
            DisposeSourceBatch();
        }
    }
}
