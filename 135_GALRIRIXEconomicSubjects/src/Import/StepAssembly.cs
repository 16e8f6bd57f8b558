/*
 * Builds the subject-import wizard. StepAssembly gives StepAssemblyBase the subject-specific
 * steps, settings, importer and conflict resolver. When ImportSettings.ShowMerger is set, it takes
 * over the end of the import: with no conflicts it saves settings and closes or continues,
 * otherwise it loads the conflict step. StepAssembly_ExternalProcess is a separate two-page wizard
 * (import progress, then conflicts) that runs an importer created by the caller; its constructor
 * wires events, builds pages, sets the home and starts right away. Step_Conflicts exports the new
 * side of each conflict to an XML file.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using OBVEVO.Common;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.Common;
using OBVEVO.Common.CS.UI;
using OBVEVO.Common.CS.UI.Dialogs;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.UI;
using GALRIRIX.Economic.Subjects.Smart;
using GALRIRIX.Economic.Subjects.Merger;

namespace GALRIRIX.Economic.Subjects.Import
{
    /// <summary>
    /// Сборка всех шагов
    /// </summary>
    public class StepAssembly : StepAssemblyBase
    {
        /// <summary>
        /// Backing field for the Settings override, created on first read.
        /// </summary>
        private Settings m_Settings;
        private IResolver m_Resolver;

        #region overrides

        /// <summary>
        /// Настройки
        /// </summary>
        protected override SettingsBase Settings
        {
            // The setter stores the value through "as", so assigning a SettingsBase that is not a
            // Settings leaves null, and the next read builds a fresh default Settings.
            get
            {
                if (m_Settings == null)
                    m_Settings = new Settings();

                return m_Settings;
            }
            set
            {
                m_Settings = value as Settings;
            }
        }
        #endregion


        #region конструкторы
        /// <summary>
        /// Конструктор
        /// </summary>
        public StepAssembly()
        {
        }
        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="import_settings">Основные настройки процесса импорта</param>
        public StepAssembly(ImportSettings import_settings)
            : base(import_settings)
        {
        }

        /// <summary>
        /// Основные настройки процесса импорта
        /// </summary>
        private ImportSettings Import_settings { get; set; }
        #endregion
        #region overrides


        /// <summary>
        /// When NotShowOptUpdateContragents is set, rebuilds ListOptions without any option whose
        /// display Name is exactly "Обновлять контрагентов при импорте" (five options with that one
        /// become four). The shared Settings object is changed in place, so later steps see the
        /// shortened list too.
        /// </summary>
        protected override Step_FileName Create_Step_FileName()
        {
            if (ImportSettings.NotShowOptUpdateContragents)
            {
                List<Option> options = new List<Option>();
                for (int i = 0; i < this.Settings.options.ListOptions.Length; i++)
                {
                    if(this.Settings.options.ListOptions[i].Name!= "Обновлять контрагентов при импорте")
                    {
                        options.Add(this.Settings.options.ListOptions[i]);
                    }

                }
                this.Settings.options.ListOptions = options.ToArray();
            }
           return new Step_FileName(this.Settings);
        }
        /// <summary>
        /// Each factory returns the subject-specific version of its wizard step for the base class
        /// to use.
        /// </summary>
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
        /// Home is cast to IESHome, so the importer needs a subject home, not just any IHomeBase.
        /// </summary>
        protected override AbstractImporterBase Create_Importer(IHomeBase home, System.Collections.IEnumerable source, int count)
        {
            return new ImporterFromSubjects((IESHome)home, source, count);
        }
        /// <summary>
        /// Falls back to a new DefaultResover when no resolver was assigned; assigning null brings
        /// the default back on the next read.
        /// </summary>
        public override IResolver ConflictResolver
        {
            get
            {
                if (m_Resolver == null)
                    m_Resolver = new GALRIRIX.Economic.Subjects.Merger.Conflict.DefaultResover();
                return m_Resolver;
            }
            set
            {
                m_Resolver = value;
            }
        }
        protected override void ApplyConflicts()
        {
            // Writes the resolved conflicts into the original home, passing the resolver and the
            // items the Smart.Home wrapper recorded as added during the import.
            GALRIRIX.Economic.Subjects.Merger.Conflict.Apply((IESHome)m_OrigHome, m_ImportProcess.m_Conflicts, ConflictResolver, m_Home.AddedItems);
        }

        #endregion


        /// <summary>
        /// ImportSettings must be assigned before OrigHome, because the OrigHome setter reads
        /// ImportSettings.Checker to build the wrapper.
        /// </summary>
        public void SetHome(IImportSettings import_settings)
        {
            ImportSettings = import_settings;
            OrigHome = import_settings.Home;
        }


        /// <summary>
        /// Доступ к оригинальному дому
        /// </summary>
        public IHomeBase OrigHome
        {
            get
            {
                return m_OrigHome;
            }
            // Each assignment builds a new Smart.Home wrapper, so whatever the previous m_Home
            // recorded in AddedItems is no longer reachable from ApplyConflicts.
            set
            {
                m_OrigHome = value;
                m_Home = new GALRIRIX.Economic.Subjects.Smart.Home((IESHome)m_OrigHome, this.ImportSettings.Checker);
            }
        }

        /// <summary>
        /// Called when the progress control stops. With ShowMerger, it reads conflicts from the
        /// SubjectsImporterResolve. If there are none, it saves settings; if there are some, it
        /// copies them to m_ImportProcess.m_Conflicts so the Next step and ApplyConflicts use the
        /// same list. Without ShowMerger, the base behaviour runs.
        /// </summary>
        protected override void ucImportProcess_m_StopEvent()
        {
            if (ImportSettings.ShowMerger)
            {
                m_ButtonNext.Enabled = true;
                if ((m_ImportProcess.ImporterResolve as SubjectsImporterResolve).m_Conflicts.Count == 0)
                {
                    if (!ParsingFinished)
                    {
                        FinalSaveSettings();
                    }
                    else
                    {
                        m_ButtonNext.Text = FinishButtonText;
                        //	Проверим, не настал ли момент полного окончания импорта
                        //	для этого установим признак окончания, сохраним окончательные данные,
                        //	и вернем признак

                        int saved_line = Settings.saved_line;
                        // saved_line is zeroed only for this save, so the stored settings mark the
                        // file as fully processed; the in-memory value is then restored. Example:
                        // 120 is saved as 0, then set back to 120.
                        Settings.saved_line = 0;

                        FinalSaveSettings();

                        Settings.saved_line = saved_line;
                    }

                }
                else
                {
                    m_ImportProcess.m_Conflicts = (m_ImportProcess.ImporterResolve as SubjectsImporterResolve).m_Conflicts;
                }
            }
            else
                base.ucImportProcess_m_StopEvent();
        }

        /// <summary>
        /// Decides where Next goes after the import finishes. With no conflicts, it closes if the
        /// session is finished, otherwise it returns to the column-parser step for the next
        /// portion. With conflicts, it hides Back, labels Next as finish, hooks Cancel and loads
        /// the conflict grid.
        /// </summary>
        protected override StepAssemblyBase.Step Next_ForFinishedImportProcess()
        {
            if (ImportSettings.ShowMerger)
            {
                // если нет конфликтов то уведомляем о конце обработки и возвращаем Финиш
                if ((m_ImportProcess.ImporterResolve as SubjectsImporterResolve).m_Conflicts.Count == 0)
                {
                    return (CheckForFinishedImportSession()) ? Step.Close : Next_ForChoosedColumnParsers();
                }
                else //если есть конфликты обработки то выводим в шаг на корректировку записей
                {
                    m_ImportProcess.m_Conflicts = (m_ImportProcess.ImporterResolve as SubjectsImporterResolve).m_Conflicts;
                    m_ButtonBack.Visible = false;
                    m_ButtonNext.Text = FinishButtonText;
                    m_ButtonCancel.Click += new EventHandler(m_ButtonCancel_Click);

                    // The file name goes with the conflicts so Step_Conflicts can export them next
                    // to the source.
                    step_Conflicts.DataLoad(m_ImportProcess.m_Conflicts, Settings.file_name);
                    return Step.Conflicts;
                }

            }
            else
                return base.Next_ForFinishedImportProcess();
        }

    }


    /// <summary>
    /// A wizard that only shows the import run and the conflict page for an importer the caller has
    /// already built and configured.
    /// </summary>
    public class StepAssembly_ExternalProcess : WizardBase
    {

        #region Настройки и параметры
        /// <summary>
        /// Оригинальный субъект в который грузятся данные при импорте
        /// </summary>
        protected IESHome m_OrigHome;
        /// <summary>
        /// Объект для обработки сущностей при объединении и проверке
        /// </summary>
        protected GALRIRIX.Economic.Subjects.Smart.Home m_Home;
        /// <summary>
        /// Passed into each Smart.Home built by the OrigHome setter, so it must be set before
        /// OrigHome; SetHome keeps that order.
        /// </summary>
        public GALRIRIX.Economic.Subjects.Smart.LengthFieldsChecker m_FieldsChecker;
        /// <summary>
        /// настройки для 3,2,7,8 шага
        /// </summary>
        protected GALRIRIX.Economic.Import.AbstractImporterBase m_ImportProcess;

        /// <summary>
        /// настройки для 1 шага мастера
        /// </summary>
        protected Settings m_Settings = new Settings();
        
        //	Надписи на кнопке Далее в 3-й и конечный шаги
        protected string NextButtonText = string.Format("Далее {0}", '→');
        /// <summary>
        /// Shown on Next at the last page, and after an import that ends with no conflicts.
        /// </summary>
        protected string FinishButtonText = "Завершить";

        /// <summary>
        /// шаг 7 - окончательный процесс импорта
        /// </summary>
        private GALRIRIX.Economic.Import.Step_ImportProcess step_ImportProcess
            = new Step_ImportProcess();

        /// <summary>
        /// шаг 8 - конфликты
        /// </summary>
        private Step_Conflicts step_Conflicts = new Step_Conflicts();
        #endregion

        #region конструктор, создание шагов и инициализации шагов

        /// <summary>
        /// Конструктор шагов.
        /// </summary>
        public StepAssembly_ExternalProcess(GALRIRIX.Economic.Import.AbstractImporterBase process, Settings settings, IESHome Home, Smart.LengthFieldsChecker checker)
        {
            // A null settings argument keeps the default Settings created in the field
            // initializer.
            if (settings != null)
            {
                m_Settings = settings;
            }

            m_ImportProcess = process;

            // Subscribed before StartWizard so the first run's start and stop notifications reach
            // this wizard.
            step_ImportProcess.ucImportProcess.m_StartEvent += new UCProgress.StartHandler(ucImportProcess_m_StartEvent);
            step_ImportProcess.ucImportProcess.m_StopEvent += new UCProgress.StopHandler(ucImportProcess_m_StopEvent);

            // Order matters: pages are configured first, SetHome builds the m_Home that
            // Step_ImportProcess writes options into, and StartWizard runs last.
            CreateSteps();
            SetHome(Home, checker);
            m_ButtonCancel.Click += new EventHandler(m_ButtonCancel_Click);
            m_ButtonBack.Visible = false;

            StartWizard();
        }


        /// <summary>
        /// Создание шагов
        /// </summary>
        private void CreateSteps()
        {

            // Page indices 0 and 1 match Step.ImportProces and Step.Conflicts, which GetNextStep
            // returns as ints.
            ConfigureWizard
                (new WizardStep[]
                     {
                         new WizardStep(step_ImportProcess.pnl, "Импорт данных", "Процесс импорта данных", false, NextButtonText),
                         new WizardStep(step_Conflicts.pnl, "Обнаруженные конфликты импорта", "", false, FinishButtonText)
                     }
                );
        }

        /// <summary>
        /// Maps the current page to the next: Start (-1) prepares the import and goes to page 0,
        /// ImportProces goes to the conflict check, and Conflicts applies the resolutions and
        /// returns Close (2). Any other value restarts.
        /// </summary>
        private Step TranslateStep(Step step)
        {
            switch (step)
            {
                case Step.Start:
                    return Step_ImportProcess();

                case Step.ImportProces:
                    return Next_ForFinishedImportProcess();

                case Step.Conflicts:
                    return ApplyResolvedConflicts();
                default:
                    return Step.Start;
            }
        }

        /// <summary>
        /// Перевод в следующий шаг
        /// </summary>
        /// <param name="currentStep">Текущий шаг</param>
        protected override int GetNextStep(int currentStep)
        {
            return (int)TranslateStep((Step)currentStep);
        }
        /// <summary>
        /// Проверка возмжности перехода в следующий шаг
        /// </summary>
        protected override bool ValidateTransition(int currentStep, int nextStep)
        {
            // Blocks only a move onto the same page, for example when the conflict check leaves
            // the wizard where it is.
            return !(currentStep == nextStep);
        }
        #endregion


        #region переходы в шаги
        /// <summary>
        /// Copies the first-step options into the wrapper and the original home before handing the
        /// process to the progress control, so the run sees them. The cast to Options expects
        /// m_Settings.options to be an Options instance.
        /// </summary>
        private Step Step_ImportProcess()
        {

            m_ButtonBack.Visible = false;
            m_ButtonNext.Text = NextButtonText;



            // The wrapper checks duplicates unless the "do not check duplicates" option is ticked.
            m_Home.CheckForDuplicates = !m_Settings.options.OptDoNotCheckDuplicates.Checked;
            OrigHome.UseInitialForDuplicates = (m_Settings.options as Options).OptUseInitialForDuplicates.Checked;


            step_ImportProcess.ucImportProcess.SetProcess(m_ImportProcess);
            step_ImportProcess.ucImportProcess.ShowInfoMessages = m_Settings.options.OptVerboseOutput.Checked;


            return Step.ImportProces;
        }
        /// <summary>
        /// переход в шаг 8
        /// Анализ конфликтов
        /// </summary>
        protected Step Next_ForFinishedImportProcess()
        {
            // выбор без конфликтов - Финиш
            if (m_ImportProcess.m_Conflicts.Count == 0)
            {
                // With no conflicts, the wizard closes with OK and the conflict page is never
                // shown.
                CloseWizard(DialogResult.OK);
                return Step.Close;
            }
            // выбор с конфликтами(показать их)
            {
                // This plain block is reached only when conflicts exist, because the branch above
                // returns.
                m_ButtonBack.Visible = false;
                step_Conflicts.DataLoad(m_ImportProcess.m_Conflicts, m_Settings.file_name);
                return Step.Conflicts;
            }
        }

        /// <summary>
        /// Метод расчитывает размер окна для изменения размера окна
        /// </summary>
        /// <returns>расчитаные размеры</returns>
        public virtual Size CalculateMaxSize()
        {
            // Takes the largest width and height over all child panels and adds room for borders
            // and buttons. Example: panels of 400×300 and 500×250 give 510×450.
            int height = 0;
            int width = 0;
            foreach (Panel item in Controls)
            {
                if (item.Size.Width > width)
                    width = item.Size.Width;
                if (item.Size.Height > height)
                    height = item.Size.Height;
            }

            return new Size(width + 10, height + 150);
        }
        #endregion


        /// <summary>
        /// The checker is stored first because the OrigHome setter reads m_FieldsChecker.
        /// </summary>
        public void SetHome(IESHome Home, GALRIRIX.Economic.Subjects.Smart.LengthFieldsChecker checker)
        {
            m_FieldsChecker = checker;
            OrigHome = Home;
        }

        /// <summary>
        /// Доступ к оригинальному дому
        /// </summary>
        public IESHome OrigHome
        {
            get
            {
                return m_OrigHome;
            }
            set
            {
                m_OrigHome = value;
                m_Home = new GALRIRIX.Economic.Subjects.Smart.Home(m_OrigHome, m_FieldsChecker);
            }
        }
        #region Методы обработчики событий
        /// <summary>
        /// Закрываем форму
        /// </summary>
        protected void m_ButtonCancel_Click(object sender, EventArgs e)
        {
            // Closes the hosting form, not just this wizard control.
            this.ParentForm.Close();
        }


        /// <summary>
        /// процесс был запущен - блокируем кнопку Next до окончания обработки
        /// </summary>
        protected void ucImportProcess_m_StartEvent()
        {
            // Next stays disabled while the import runs, so the user cannot leave the progress
            // page mid-run.
            m_ButtonNext.Enabled = false;
            m_ButtonNext.Text = NextButtonText;
        }
        /// <summary>
        /// Обработка процесса закончена, с результатами каждый их которых можно вывести на выбор
        /// </summary>
        protected virtual void ucImportProcess_m_StopEvent()
        {
            // Next is enabled again; it shows the finish text only when there are no conflicts,
            // otherwise it keeps NextButtonText and leads to the conflict page.
            m_ButtonNext.Enabled = true;
            if (m_ImportProcess.m_Conflicts.Count == 0)
            {
                m_ButtonNext.Text = FinishButtonText;
            }
        }
        protected Step ApplyResolvedConflicts()
        {
            // Passes a null resolver, unlike StepAssembly, which passes its ConflictResolver.
            GALRIRIX.Economic.Subjects.Merger.Conflict.Apply(m_OrigHome, m_ImportProcess.m_Conflicts, null, m_Home.AddedItems);
            return Step.Close;
        }
        #endregion

        /// <summary>
        /// The values double as wizard page indices: Start (-1) has no page, and Close (2) lies
        /// past the last page.
        /// </summary>
        protected enum Step
        {
            /// <summary>
            /// восстановление с 4-го шага
            /// </summary>
            Start = -1,

            /// <summary>
            ///шаг 7 - окончательный процесс импорта
            /// </summary>
            ImportProces = 0,

            /// <summary>
            ///шаг 8 - конфликты
            /// </summary>
            Conflicts,
            /// <summary>
            ///шаг 8 - закрыть форму
            /// </summary>
            Close
        }

    }

    public class Step_Conflicts : Step_ConflictsBase
    {
        /// <summary>
        /// Only the m_New side of each conflict is collected and written to the XML file.
        /// </summary>
        protected override void ExporterToXMLFile(ArrayList m_Conflicts, string file_name)
        {
            ArrayList m_Reg = new ArrayList();
            foreach (Conflict item in m_Conflicts)
            {
                m_Reg.Add(item.m_New);
            }
            new ExporterToXMLFile(m_Reg, file_name).Do();
        }
        
    }

}
