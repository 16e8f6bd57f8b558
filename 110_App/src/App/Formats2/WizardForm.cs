/*
 * A multi-step wizard page that takes a parsing document from settings selection through loading,
 * rule setup, paging, background processing and review. The derived class supplies each step's
 * editor panel through the abstract factories and owns the current Document2 through GetDocument
 * and SetDocument. The base wizard calls GetNextStep and ResolvePreviousStep with a step index;
 * RunStep and StepBack cast that index to WizardState and pick the handler, which returns the next
 * state. Large sources are handled page by page: Deferred grows by PageSize until GetCancelButton
 * reports the remainder fits. The project file is saved after each state change that succeeds.
 */
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using AmaCore;
using App.Core2;
using App.CreditorDemands;
using App.Import2;
using App.Processing;
using App.Resources;
using App.Schema;
using PersonalPropertyReports;

namespace App.Formats2
{
    public abstract class WizardForm : WizardPage, IEditorSession
    {       
        /// <summary>
        /// Returned by Layout().
        /// </summary>
        protected IRegistryCatalog ActiveData;

        /// <summary>
        /// Column source whose codes GetNextButton returns; Selection and StartProcessing also pass
        /// it when building Output.
        /// </summary>
        protected IRegistryCatalog ItemSource;

        /// <summary>
        /// Settings object read and written through the Editor overloads.
        /// </summary>
        protected IConfigurationSettings Project;

        /// <summary>
        /// Шаблоны для выбора
        /// </summary>
        protected ISession Reader;

        /// <summary>
        /// Current batch of items from Reader.ItemAt, sized by the document's BatchSize; its
        /// Count() bounds the paging in GetCancelButton.
        /// </summary>
        protected IItemSet Batch;

        /// <summary>
        /// Processor whose items decide, in ShowResults and RefreshStatus, whether the review step
        /// is shown.
        /// </summary>
        protected ProcessorBase Output;

        /// <summary>
        /// Количество строк для загрузки
        /// </summary>
        public const int PageSize = 200;

        /// <summary>
        /// Режим построчной загрузки
        /// </summary>
        public bool IsBusy = false;

        /// <summary>
        /// Folder that Restart passes to the settings editor; InitializeState sets it to the given
        /// folder or to the executable's folder.
        /// </summary>
        public string StartDirectory;

        /// <summary>
        /// Поставщик базовых свойств схемы парсинга
        /// </summary>
        private SettingsEditor settingsEditor;

        /// <summary>
        /// Поставщик правил парсинга
        /// </summary>
        private RecordBrowser recordBrowser;

        /// <summary>
        /// Step panel from CreateTracker: previews the loaded batch and gates ProcessRecords
        /// through SetAllowed.
        /// </summary>
        private ResultsView resultsView;

        /// <summary>
        /// Step panel from CreatePager: holds the paged rows that StartProcessing hands to
        /// BuildOutput.
        /// </summary>
        private PagedGridPanel gridPanel;

        /// <summary>
        /// Step panel from CreateAssembler: its ScrollView runs the bound IWorkTask and raises
        /// Aborted and Completed.
        /// </summary>
        private ScrollHostView scrollHost;
             
        /// <summary>
        /// Step panel from CreateViewer: shows Output's items in the review step.
        /// </summary>
        protected ExportPanel viewer;

        /// <summary>
        /// Only read and written through CurrentStep and SetRefreshPending.
        /// </summary>
        private bool isRefreshPending = false;

        /// <summary>
        /// Признак работы фонового потока
        /// </summary>
        private volatile bool isWorking = false;

        /// <summary>
        /// Сообщение об ошибке
        /// </summary>
        private volatile Exception workerError;

        /// <summary>
        /// Объект для передачи фоновому потоку
        /// </summary>
        private volatile ReportFormat workerFormat;

        protected abstract SettingsEditor CreateSelector();

        protected abstract RecordBrowser CreateNavigator();

        protected abstract ResultsView CreateTracker();

        protected abstract PagedGridPanel CreatePager();

        protected abstract ScrollHostView CreateAssembler();

        protected abstract ExportPanel CreateViewer();

        protected abstract ProcessorBase BuildOutput(IRegistryCatalog p0, IEnumerable p1, int p2);

        public abstract IRecordMapper Document();

        public abstract void Document(IRecordMapper p0);

        protected abstract Document2 GetDocument();

        protected abstract void SetDocument(Document2 p0);

        protected abstract void Initialize();

        /// <summary>
        /// Получает текущий список колонок
        /// </summary>
        public IList GetNextButton()
        {
            // Comes straight from ItemSource, so ItemSource must be set before this is called.
            return ItemSource.GetCodes();
        }

        /// <summary>
        /// Получает таблицу данных с последними результатами анализа
        /// </summary>
        public IRegistryCatalog Layout()
        {
            return ActiveData;
        }

        /// <summary>
        /// Отвечает за то, что начался построчный парсинг данных
        /// </summary>
        public bool IsDirty()
        {
            return IsBusy;
        }

        /// <summary>
        /// Отвечает за то, что начался построчный парсинг данных
        /// </summary>
        public void IsDirty(bool aa)
        {
            IsBusy = aa;
        }

        /// <summary>
        /// Получает схему правил парсинга
        /// </summary>
        public IConfigurationSettings Editor()
        {
            return Project;
        }

        /// <summary>
        /// Устанавливает схему правил парсинга
        /// </summary>
        /// <param name="aa"></param>
        public void Editor(IConfigurationSettings aa)
        {
            Project = aa;
        }

        /// <summary>
        /// Получает значение, которое описывает возможность быстрого парсинга по частям
        /// </summary>
        protected bool GetCancelButton()
        {
            if (!IsBusy)
                return true;
            // Reports whether the remaining rows fit in one more page. If not busy, it always
            // returns true. Example: Deferred 400, Offset 0, Batch.Count() 650 gives 600 >= 650,
            // false, so another pass is needed. At Deferred 600 it gives 800 >= 650, true. The
            // literal 200 equals PageSize.
            return (GetDocument().Deferred + 200 >= Batch.Count() - GetDocument().Offset);
        }

        protected readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(WizardForm));

        /// <summary>
        /// Path of the saved project. While it still equals its initial value, HookStepVisibility
        /// asks the settings editor for a new path.
        /// </summary>
        private string projectPath = StringTable.ao();

        /// <summary>
        /// Требуется ли преобразование заголовка
        /// </summary>
        protected bool isFirstRun = true;

        // Признак необходимости сохранения проекта
        protected bool isSaveRequired = true;

        // Подпись кнопки перехода
        protected string arrowText = string.Format(StringTable.dMu(), '→'.ToString());
        // Подпись финишной кнопки
        protected string completeText = StringTable.CachedString886();

        public WizardForm()
        {
            // No settings are given, so StartDirectory falls back to the executable's folder.
            InitializeState(null);
        }

        public bool CurrentStep()
        {
            return isRefreshPending;
        }

        public void SetRefreshPending(bool aa)
        {
            isRefreshPending = aa;
        }

        public WizardForm(ReportSettings aa)
        {
            Editor(aa);
            // The title is tried as a folder; InitializeState uses it only if that directory
            // exists.
            InitializeState(aa.Title());
            settingsEditor.UpdateRevealLink();
        }

        /// <summary>
        /// Инициализует первоначальное состояние класса конвертирования
        /// </summary>
        /// <param name="aa"></param>
        private void InitializeState(string aa)
        {
            // The step providers must exist before the host is wired and before CreateSteps reads
            // their panels.
            CreateProviders();
            recordBrowser.Host(this);
            isSaveRequired = true;
            StartDirectory = !string.IsNullOrEmpty(aa) && Directory.Exists(aa)
                ? aa
                : Path.GetDirectoryName(Application.ExecutablePath);
            AttachHandlers();
        }

        /// <summary>
        /// Получает необходимые ресурсы, которые предоставляют способы для загрузки исходных файлов, получения значений для парсинга и ...
        /// </summary>
        private void CreateProviders()
        {
            settingsEditor = CreateSelector();
            recordBrowser = CreateNavigator();
            resultsView = CreateTracker();
            gridPanel = CreatePager();
            scrollHost = CreateAssembler();
            viewer = CreateViewer();
        }

        /// <summary>
        /// Инициализует обработчики событий для управления обработкой и переключением интерфейса
        /// </summary>
        private void AttachHandlers()
        {
            // Aborted and Completed can fire from the worker thread. UpdateStatusText marshals
            // itself to the UI thread, and so does RefreshStatus.
            scrollHost.ScrollView.Aborted += new ProgressForm.AbortedHandler(UpdateStatusText);
            // Completed fires when processing ends; RefreshStatus then decides whether the finish
            // caption applies or another page is due.
            scrollHost.ScrollView.Completed += new ProgressForm.CompletedHandler(RefreshStatus);

            // The steps are added in the same order as the WizardState values 0 to 6, so a state's
            // number is also its page index.
            CreateSteps();

            // Cancel closes the parent form.
            CancelButton.Click += OnCancelClicked;
            // Back stays hidden until a step that allows going back shows it again.
            BackButton.Visible = false;

            // Этот код должен стоять после всех методов инициализации.
            base.ResetWizard();
        }

        /// <summary>
        /// Вовзращает пользователю возможность активно взаимодействовать
        /// </summary>
        public void EnableInput()
        {
            base.Cursor = Cursors.Arrow;
            Enabled = true;
        }

        /// <summary>
        /// Переводит форму в состояние длительного выполнения операции и отказывает в доступе к результатам предыдущих действий
        /// </summary>
        public void Cursor()
        {
            base.Cursor = Cursors.WaitCursor;
            Enabled = false;
        }

        /// <summary>
        /// Инициализует шаги мастера
        /// </summary>
        private void CreateSteps()
        {
            // Each FocusTarget pairs a step panel with its captions, a flag and a Next button
            // caption. The paging step uses its own caption; the last entry is an empty panel for
            // the Completed state.
            InitializeComponents(new FocusTarget[]
                {
                    new FocusTarget(settingsEditor.ContentPanel, StringTable.dMV(), StringTable.dMv(), true, arrowText),
                    new FocusTarget(recordBrowser.ContentPanel, StringTable.cHI(), StringTable.dMW(), true, arrowText),
                    new FocusTarget(resultsView.MainPanel, StringTable.dMw(), StringTable.dMX(), true, arrowText),
                    new FocusTarget(gridPanel.contentPanel, StringTable.dMx(), StringTable.dMY(), true, StringTable.dMy()),
                    new FocusTarget(scrollHost.ContentPanel, StringTable.dMZ(), StringTable.dMz(), false, arrowText),
                    new FocusTarget(viewer.hostPanel, StringTable.dmA(), StringTable.ao(), false, arrowText),
                    new FocusTarget(new Panel(), StringTable.dma(), StringTable.dma())
                });
        }

        /// <summary>
        /// Выполняет переход вперед из указанного состояния
        /// </summary>
        private WizardState RunStep(WizardState aa)
        {
            WizardState ab = WizardState.Failed;
            try
            {
                // Each case runs the handler for leaving that state. Loading runs ValidatePage,
                // Loaded runs ProcessRecords, Processing runs StartProcessing, Processed runs
                // ShowResults and Reviewing runs FinishStep. Failed restarts.
                switch (aa)
                {
                    case WizardState.Failed:
                        return ab = Restart();
                    case WizardState.Ready:
                        return ab = Selection();
                    case WizardState.Loading:
                        return ab = ValidatePage();
                    case WizardState.Processed:
                        return ab = ShowResults();
                    case WizardState.Loaded:
                        return ab = ProcessRecords();
                    case WizardState.Processing:
                        return ab = StartProcessing();
                    case WizardState.Reviewing:
                        return ab = FinishStep();
                    default:
                        return ab = WizardState.Failed;
                }
            }
            catch (TargetInvocationException ad)
            {
                log.Error(ad);
                MessageBox.Show(StringTable.dmB());
                return ab = Restart();
            }
            catch (IOException ae)
            {
                log.Error(ae);
                MessageBox.Show(StringTable.dmb());
                return ab = Restart();
            }
            catch (Exception af)
            {
                MessageDisplay.ShowExceptionMessage(new Exception(StringTable.dmC(), af), null);
                return ab = Restart();
            }
            finally
            {
                // The project is saved only when the state changed and the wizard is not leaving
                // Failed. A step that stays put, such as a refused confirmation, does not save.
                if (aa != WizardState.Failed && aa != ab)
                    HookStepVisibility();
            }
        }

        /// <summary>
        /// Выполняет переход назад из указанного состояния
        /// </summary>
        private WizardState StepBack(WizardState aa)
        {
            try
            {
                // Only Loading, Loaded and Processing have a way back; any other state returns
                // itself, so CanLeaveStep blocks the move.
                switch (aa)
                {
                    case WizardState.Loading:
                        return ReturnToStart();
                    case WizardState.Loaded:
                        return ReturnToLoading();
                    case WizardState.Processing:
                        return Wait();
                    default:
                        return aa;
                }
            }
            finally
            {
                // Going back always saves, even when the state does not change.
                HookStepVisibility();
            }
        }

        protected override int GetNextStep(int aa)
        {
            return (int)RunStep((WizardState)aa);
        }

        protected override int ResolvePreviousStep(int aa)
        {
            return (int)StepBack((WizardState)aa);
        }

        protected override bool CanLeaveStep(int aa, int ab)
        {
            // A move happens only when the handler chose a different state; returning the same
            // state keeps the user on the page.
            return aa != ab;
        }

        private WizardState Restart()
        {
            BackButton.Visible = false;
            IsBusy = false;
            isFirstRun = true;
            // Returns the settings step to the starting folder and clears the paging flags so the
            // next run starts from the first page.
            settingsEditor.SetFolder(StartDirectory);
            return WizardState.Ready;
        }

        /// <summary>
        /// Сохраняет проект
        /// </summary>
        public void HookStepVisibility()
        {
            if (isSaveRequired)
            {
                string ab;
                // The stored path is reused unless it is still the initial value or its file name
                // matches the reserved name; otherwise a new path is requested and stored, so
                // later saves go to the same file.
                if (projectPath != StringTable.ao() && Path.GetFileName(projectPath) != StringTable.Bsd())
                    ab = projectPath;
                else
                    ab = projectPath = settingsEditor.GetNewEntryPath();
                ViewFactory.Log.Info(ab);
                GetDocument().Save(ab);
            }
        }

        public WizardState Selection()
        {
            // An invalid path keeps the wizard on Ready.
            if (!settingsEditor.ValidatePath())
            {
                BackButton.Visible = false;
                return WizardState.Ready;
            }
            Document2 aa = GetDocument();
            // FillProfile can replace the document and update projectPath and isSaveRequired by
            // ref, so SetDocument must follow before GetDocument is read again.
            settingsEditor.FillProfile(ref aa, ref projectPath, ref isSaveRequired);
            SetDocument(aa);
            ReportFormat ab = GetDocument().Format;
            // A format that can build a processor straight from the document skips the rule steps
            // and goes to Processed with the task bound. A null result means the source needs the
            // record reader path.
            Output = ab.Render(GetDocument(), ItemSource);
            if (Output != null)
            {
                scrollHost.ScrollView.BindTask((IWorkTask)Output);
                scrollHost.ScrollView.LogEnabled = GetDocument().Options.Secondary.GetEnabled();
                BackButton.Visible = false;
                return WizardState.Processed;
            }
            // Any reader from an earlier pass is disposed before a new one is built for this
            // format.
            DisposeReader();
            LoadReader(ab);
            recordBrowser.BindProvider(Reader, GetDocument());
            // Close clicks Next, so changing the selection in the browser moves the wizard
            // forward.
            recordBrowser.SelectionChanged(new RecordBrowser.SelectionHandler(Close));
            // A saved project that resumes from a later page can jump straight to processing.
            if (ConfirmSkipHeader())
                return ProcessRecords();
            return WizardState.Loading;
        }

        private void BuildReader()
        {
            try
            {
                // Runs on the worker thread. Any exception is kept for the UI thread to rethrow.
                // Clearing isWorking in finally ends LoadReader's wait loop even on failure.
                Reader = workerFormat.Render(GetDocument());
            }
            catch (Exception aa)
            {
                workerError = aa;
            }
            finally
            {
                isWorking = false;
                workerFormat = null;
            }
        }

        private void LoadReader(ReportFormat aa)
        {
            // The form is disabled while the reader is built, so the pumped messages cannot start
            // a second step.
            Cursor();
            isWorking = true;
            workerError = null;
            workerFormat = aa;
            Thread ab = new Thread(new ThreadStart(BuildReader));
            ab.Start();
            // Polls every 10 ms and pumps messages so the UI keeps painting while the worker runs.
            // The volatile flag lets the worker's write be seen.
            while (isWorking)
            {
                Thread.Sleep(10);
                Application.DoEvents();
            }
            EnableInput();
            // The worker's exception is rethrown here on the UI thread, so RunStep's handlers
            // catch it.
            if (workerError != null)
                throw workerError;
        }

        private bool ConfirmSkipHeader()
        {
            // Deferred is 0 on a fresh run, so the wizard stays on the loading step.
            if (GetDocument().Deferred == 0)
            {
                BackButton.Visible = true;
                return false;
            }
            if (MessageBox.Show(StringTable.dmc(), StringTable.Cjq(), MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
            {
                // If the user declines, Deferred is reset to 0 and the run starts over from the
                // first page.
                GetDocument().Deferred = 0;
                BackButton.Visible = true;
                return false;
            }
            isFirstRun = false;
            // If the user accepts, the batch is loaded now, since the jump to ProcessRecords skips
            // the Loading step.
            ValidatePage();
            return true;
        }

        public WizardState ValidatePage()
        {
            // Browser settings are copied into the document before the batch is read with them.
            recordBrowser.ApplyStateFromControls(GetDocument());
            // Reads BatchSize items and attaches them to the document, so the preview and paging
            // see the same batch.
            Batch = Reader.ItemAt(GetDocument().BatchSize);
            Reader.Attach(Batch, GetDocument());
            resultsView.LoadReport(Batch, GetDocument());
            BackButton.Visible = true;
            return WizardState.Loaded;
        }

        private WizardState ReturnToStart()
        {
            BackButton.Visible = false;
            recordBrowser.ApplyStateFromControls(GetDocument());
            return WizardState.Ready;
        }

        protected WizardState ProcessRecords()
        {
            IsBusy = true;
            BackButton.Visible = true;
            bool aa = false;
            // resultsView can veto moving on by leaving the flag false; the wizard then stays on
            // Loaded.
            resultsView.SetAllowed(ref aa);
            if (!aa)
                return WizardState.Loaded;
            // At least one rule group must have elements; otherwise a warning is shown and the
            // wizard stays on Loaded.
            foreach (Rule ad in GetDocument().Groups)
            {
                aa = ad.Elements.Count > 0;
                if (aa)
                    break;
            }
            if (!aa)
            {
                MessageDisplay.ShowWarning(this, StringTable.dmD());
                return WizardState.Loaded;
            }
            // Fills the grid with PageSize rows per page for the processing step.
            gridPanel.Load(GetDocument(), Batch, PageSize);
            return WizardState.Processing;
        }

        private WizardState ReturnToLoading()
        {
            // Back is shown only while still on the first run.
            BackButton.Visible = isFirstRun;
            return WizardState.Loading;
        }

        private WizardState StartProcessing()
        {
            IEnumerable aa = gridPanel.Items();
            int ab = gridPanel.IncludedCount();
            // If no rows were changed, the user is asked whether to reload the grid. Answering no
            // keeps the wizard on the paging step.
            if (gridPanel.ModifiedCount() == 0)
            {
                if (MessageBox.Show(StringTable.dmd(), StringTable.Cjq(), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    gridPanel.Reload();
                    aa = gridPanel.Items();
                    ab = gridPanel.IncludedCount();
                }
                else
                    return WizardState.Processing;
            }
            isFirstRun = false;
            BackButton.Visible = false;
            Output = BuildOutput(ItemSource, aa, ab);
            // Output is enabled unless the Tertiary option is on without Quaternary. Example:
            // Tertiary on and Quaternary off gives false; Tertiary off gives true.
            Output.IsEnabled = !GetDocument().Options.Tertiary.GetEnabled() || GetDocument().Options.Quaternary.GetEnabled();
            scrollHost.ScrollView.BindTask((IWorkTask)Output);
            // If editing is allowed, it is switched off and the worker is not started here;
            // otherwise the worker starts at once. Its Completed event is handled by
            // RefreshStatus.
            if (scrollHost.AllowEditing)
                scrollHost.AllowEditing = false;
            else
                scrollHost.ScrollView.StartWorker();
            return WizardState.Processed;
        }

        protected WizardState Wait()
        {
            BackButton.Visible = isFirstRun;
            return WizardState.Loaded;
        }

        protected virtual WizardState ShowResults()
        {
            // No items to review: either finish or start another page through ProcessRecords.
            if (Output.items.Count == 0)
            {
                if (!TryCompleteOrDefer())
                    return ProcessRecords();
                return WizardState.Completed;
            }
            BackButton.Visible = false;
            NextButton.Text = completeText;
            // The review step turns Next into the finish button.
            CancelButton.Click += new EventHandler(OnCancelClicked);
            viewer.SetSource(Output.items, GetDocument().FilePath);
            return WizardState.Reviewing;
        }

        public virtual Size ComputePreferredSize()
        {
            int aa = 0;
            int ab = 0;
            // Takes the largest width and the largest height over the panels, which may come from
            // different panels. Example: panels of 400×300 and 500×250 give 510×450.
            foreach (Panel ad in Controls)
            {
                if (ad.Size.Width > ab)
                    ab = ad.Size.Width;
                if (ad.Size.Height > aa)
                    aa = ad.Size.Height;
            }
            return new Size(ab + 10, aa + 150);
        }

        protected void OnCancelClicked(object aa, EventArgs ab)
        {
            ParentForm.Close();
        }

        protected void UpdateStatusText()
        {
            // Runs on the UI thread; a call from the worker is sent back here through Invoke.
            if (!InvokeRequired)
            {
                NextButton.Enabled = false;
                NextButton.Text = arrowText;
                return;
            }
            UpdateStatusTextDelegate aa = new UpdateStatusTextDelegate(UpdateStatusText);
            Invoke(aa, new object[0]);
        }

        protected virtual void RefreshStatus()
        {
            if (InvokeRequired)
            {
                Invoke(new MethodInvoker(RefreshStatus));
                return;
            }
            // Next is enabled again after the worker finishes.
            NextButton.Enabled = true;
            if (Output.items.Count == 0)
            {
                // More pages remain: the project is saved with the current Deferred, so reopening
                // it resumes from this page.
                if (!GetCancelButton())
                {
                    HookStepVisibility();
                    return;
                }
                NextButton.Text = completeText;
                // On the last page the project is saved with Deferred 0, so reopening it starts
                // from the beginning. The in-memory value is then restored, because
                // TryCompleteOrDefer still needs it.
                int aa = GetDocument().Deferred;
                GetDocument().Deferred = 0;
                HookStepVisibility();
                GetDocument().Deferred = aa;
            }
        }

        protected WizardState FinishStep()
        {
            // The derived class runs its finishing step before paging is checked.
            Initialize();
            if (!TryCompleteOrDefer())
                return ProcessRecords();
            return WizardState.Completed;
        }

        protected bool TryCompleteOrDefer()
        {
            // On the last page, Deferred is reset, the project saved and the dialog closed with
            // OK. Otherwise the project is saved first and then Deferred moves forward one page,
            // so the saved file keeps the page just processed.
            if (GetCancelButton())
            {
                GetDocument().Deferred = 0;
                HookStepVisibility();
                SetDialogResult(DialogResult.OK);
                return true;
            }
            HookStepVisibility();
            GetDocument().Deferred += PageSize;
            return false;
        }

        public void Reset()
        {
            // Only relabels Next as the finish button when the remaining rows fit in one page.
            if (GetCancelButton())
                NextButton.Text = completeText;
        }

        public void Close()
        {
            // Lets a selection callback move the wizard forward as if Next was clicked.
            NextButton.PerformClick();
        }

        private void DisposeReader()
        {
            // Clearing the field lets Selection dispose and rebuild the reader more than once.
            if (Reader != null)
            {
                Reader.Dispose();
                Reader = null;
            }
        }

        public void ReleaseReader()
        {
            DisposeReader();
        }

        /// <summary>
        /// The values are the step indices the base wizard passes around. They must stay in the
        /// same order as the FocusTarget list in CreateSteps, and Failed at -1 is not a page.
        /// </summary>
        public enum WizardState : int
        {
            Failed = -1,
            Ready = 0,
            Loading = 1,
            Loaded = 2,
            Processing = 3,
            Processed = 4,
            Reviewing = 5,
            Completed = 6,
        }

        /// <summary>
        /// Signature used to marshal UpdateStatusText onto the UI thread.
        /// </summary>
        public delegate void UpdateStatusTextDelegate();
    }
}
