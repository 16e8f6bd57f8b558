/*
 * A wizard user control imports subjects (legal and natural persons) from an XML or CSV file, runs
 * the import on a progress page and lets the user resolve conflicts with records already stored. A
 * Conflict class then writes the user's decisions to the store. The control tracks its own logical
 * phase in curStep and moves it forward each time the base wizard calls GetNextStep, so the page
 * order and the phase must stay in step. SetHome must be called before a file is chosen, because
 * the importer is built on the wrapped home. In the mode without a source page, SetProcess must
 * also be called before the wizard runs.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.IO;

using OBVEVO.Common.CS;
using OBVEVO.Common.CS.UI;
using OBVEVO.Common.CS.UI.Dialogs;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Smart;
using GALRIRIX.Economic.Subjects.Mock;

using GALRIRIX.Merger;

namespace GALRIRIX.Economic.Subjects.Merger
{
    /// <summary> Summary description for ImportWizard. </summary>
    public class ImportWizardUC : WizardBase
    {
        /// <summary>
        /// The three panels are the wizard's pages: source choice, import progress and the conflict
        /// list. The step lists pass them to ConfigureWizard in that order.
        /// </summary>
        protected System.Windows.Forms.Panel pnlSelectFile;
        protected System.Windows.Forms.Panel pnlLoadProgress;
        protected System.Windows.Forms.Panel pnlConflictsMerge;

        protected GALRIRIX.Merger.ImportSource ucImportSource;
        protected OBVEVO.Common.CS.UCProgress ucImportProcess;
        protected GALRIRIX.Merger.ConflictsUC ucConflicts;

        /// <summary>
        /// Created in code rather than in InitializeComponent and placed inside the source control,
        /// this checkbox mirrors and edits the home's UseInitialForDuplicates flag.
        /// </summary>
        private System.Windows.Forms.CheckBox cbUseInitialForDuplicates;
        private System.Windows.Forms.Button bSaveConflict;
        #region Инициализация

        private void InitializeComponent()
        {
            this.pnlSelectFile = new System.Windows.Forms.Panel();
            this.ucImportSource = new GALRIRIX.Merger.ImportSource();
            this.pnlLoadProgress = new System.Windows.Forms.Panel();
            this.ucImportProcess = new OBVEVO.Common.CS.UCProgress();
            this.pnlConflictsMerge = new System.Windows.Forms.Panel();
            this.bSaveConflict = new System.Windows.Forms.Button();
            this.ucConflicts = new GALRIRIX.Merger.ConflictsUC();
            this.pnlSelectFile.SuspendLayout();
            this.pnlLoadProgress.SuspendLayout();
            this.pnlConflictsMerge.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlSelectFile
            // 
            this.pnlSelectFile.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right));
            this.pnlSelectFile.Controls.Add(this.ucImportSource);
            this.pnlSelectFile.Location = new System.Drawing.Point(8, 8);
            this.pnlSelectFile.Name = "pnlSelectFile";
            this.pnlSelectFile.Size = new System.Drawing.Size(512, 296);
            this.pnlSelectFile.TabIndex = 0;
            // 
            // ucImportSource
            // 
            this.ucImportSource.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.ucImportSource.Location = new System.Drawing.Point(8, 8);
            this.ucImportSource.Name = "ucImportSource";
            this.ucImportSource.Size = new System.Drawing.Size(496, 280);
            this.ucImportSource.TabIndex = 0;
            // 
            // pnlLoadProgress
            // 
            this.pnlLoadProgress.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right));
            this.pnlLoadProgress.Controls.Add(this.ucImportProcess);
            this.pnlLoadProgress.Location = new System.Drawing.Point(8, 288);
            this.pnlLoadProgress.Name = "pnlLoadProgress";
            this.pnlLoadProgress.Size = new System.Drawing.Size(512, 296);
            this.pnlLoadProgress.TabIndex = 1;
            // 
            // ucImportProcess
            // 
            this.ucImportProcess.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right));
            this.ucImportProcess.AutoScroll = true;
            this.ucImportProcess.AutoScrollMinSize = new System.Drawing.Size(502, 192);
            this.ucImportProcess.Location = new System.Drawing.Point(0, 16);
            this.ucImportProcess.Name = "ucImportProcess";
            this.ucImportProcess.Size = new System.Drawing.Size(504, 272);
            this.ucImportProcess.TabIndex = 0;
            // 
            // pnlConflictsMerge
            // 
            this.pnlConflictsMerge.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right));
            this.pnlConflictsMerge.Controls.Add(this.bSaveConflict);
            this.pnlConflictsMerge.Controls.Add(this.ucConflicts);
            this.pnlConflictsMerge.Location = new System.Drawing.Point(8, 568);
            this.pnlConflictsMerge.Name = "pnlConflictsMerge";
            this.pnlConflictsMerge.Size = new System.Drawing.Size(512, 296);
            this.pnlConflictsMerge.TabIndex = 1;
            // 
            // bSaveConflict
            // 
            this.bSaveConflict.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.bSaveConflict.Location = new System.Drawing.Point(8, 267);
            this.bSaveConflict.Name = "bSaveConflict";
            this.bSaveConflict.Size = new System.Drawing.Size(264, 23);
            this.bSaveConflict.TabIndex = 1;
            this.bSaveConflict.Text = "Сохранить конфликтующих контрагентов";
            this.bSaveConflict.Click += new System.EventHandler(this.bSaveConflict_Click);
            // 
            // ucConflicts
            // 
            this.ucConflicts.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right));
            this.ucConflicts.AutoScroll = true;
            this.ucConflicts.AutoScrollMinSize = new System.Drawing.Size(384, 168);
            this.ucConflicts.Location = new System.Drawing.Point(8, 8);
            this.ucConflicts.Name = "ucConflicts";
            this.ucConflicts.Size = new System.Drawing.Size(496, 256);
            this.ucConflicts.TabIndex = 0;
            // 
            // WizardOfImportContragetns
            // 
            this.Controls.Add(this.pnlSelectFile);
            this.Controls.Add(this.pnlLoadProgress);
            this.Controls.Add(this.pnlConflictsMerge);
            this.Name = "WizardOfImportContragetns";
            this.Size = new System.Drawing.Size(576, 872);
            this.pnlSelectFile.ResumeLayout(false);
            this.pnlLoadProgress.ResumeLayout(false);
            this.pnlConflictsMerge.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        /// <summary>
        /// Shared constructor body. m_ImportHistory is set first because InitSteps and GetNextStep
        /// branch on it, and the step list has to be configured before StartWizard runs. Back is
        /// hidden, so the wizard only moves forward.
        /// </summary>
        private void InitilaizeComponent(bool withoutChoosingSource)
        {
            m_ImportHistory = withoutChoosingSource;
            this.InitializeComponent();
            cbUseInitialForDuplicates = new CheckBox();
            cbUseInitialForDuplicates.Location = new System.Drawing.Point(40, 168);
            cbUseInitialForDuplicates.Name = "cbUseInitialForDuplicates";
            cbUseInitialForDuplicates.Size = new System.Drawing.Size(312, 24);
            cbUseInitialForDuplicates.TabIndex = 22;
            cbUseInitialForDuplicates.Text = "Проверять совпадение по инициалам";
            cbUseInitialForDuplicates.CheckedChanged += new EventHandler(cbUseInitialForDuplicates_CheckedChanged);
            ucImportSource.Controls.Add(cbUseInitialForDuplicates);
            // The progress control's start and stop events disable and re-enable Next, so the user
            // cannot leave the import page while the import runs.
            ucImportProcess.m_StartEvent += new UCProgress.StartHandler(ucImportProcess_m_StartEvent);
            ucImportProcess.m_StopEvent += new UCProgress.StopHandler(ucImportProcess_m_StopEvent);

            InitSteps();

            m_ButtonCancel.Click += new EventHandler(m_ButtonCancel_Click);
            m_ButtonBack.Visible = false;

            StartWizard();
        }
        /// <summary>
        /// Caption given to Next when the import ends with no conflicts, because the next press
        /// then closes the wizard.
        /// </summary>
        protected string FinishButtonText = "Завершить";
        /// <summary>
        /// True when the wizard was made by CreateWithoutChoosingSource. The source page is then
        /// skipped and the process must come from SetProcess.
        /// </summary>
        bool m_ImportHistory = false;
        #endregion
        #region Шаги мастера
        protected enum Step
        {
            Start = 0,
            ChooseImportSource,
            ImportProcess,
            Conflicts
        }
        /// <summary>
        /// The logical phase, kept apart from the base class's integer page index. Both GetNextStep
        /// walkers switch on it and move it forward.
        /// </summary>
        protected Step curStep;
        #endregion
        #region Данные
        /// <summary>
        /// m_OrigHome is the store that conflicts are applied to. m_Home is a Smart.Home built over
        /// it with m_Checker, and the file importers are given m_Home.
        /// </summary>
        protected IESHome m_OrigHome;
        protected GALRIRIX.Economic.Subjects.Smart.Home m_Home;
        protected GALRIRIX.Economic.Import.AbstractImporterBase m_Process;
        public GALRIRIX.Economic.Subjects.Smart.LengthFieldsChecker m_Checker;
        #endregion
        public ImportWizardUC()
            : base()
        {     
            this.InitilaizeComponent(false);
        }
        /// <summary>
        /// Private, so the source-less mode can only be reached through
        /// CreateWithoutChoosingSource.
        /// </summary>
        private ImportWizardUC(bool withoutChoosingSource)
            : base()
        {     
            this.InitilaizeComponent(withoutChoosingSource);
            
        }

        public static ImportWizardUC CreateWithoutChoosingSource()
        {
            return new ImportWizardUC(true);
        }
        public IESHome OrigHome
        {
            get { return m_OrigHome; }
            // Setting Checked can raise CheckedChanged, which writes the same value back to the
            // home. Each assignment builds a new Smart.Home using the checker current at that
            // moment.
            set
            {
                m_OrigHome = value;
                cbUseInitialForDuplicates.Checked = m_OrigHome.UseInitialForDuplicates;
                m_Home = new GALRIRIX.Economic.Subjects.Smart.Home(m_OrigHome, m_Checker);
            }
        }
        public void SetHome(IESHome Home, GALRIRIX.Economic.Subjects.Smart.LengthFieldsChecker checker)
        {
            // The checker is stored first because the OrigHome setter passes it into the new
            // Smart.Home. Swapping these lines would build the wrapper with the previous checker.
            m_Checker = checker;
            OrigHome = Home;
        }
        public void SetProcess(GALRIRIX.Economic.Import.AbstractImporterBase process)
        {
            m_Process = process;
            ucImportProcess.SetProcess(process);
        }
        private void cbUseInitialForDuplicates_CheckedChanged(object sender, EventArgs e)
        {
            OrigHome.UseInitialForDuplicates = cbUseInitialForDuplicates.Checked;
        }
        #region Выравнивание размеров
        /// <summary>
        /// Takes the largest width and the largest height over the child controls, each cast to
        /// Panel, and adds 10 and 150 for the frame. With the three 512x296 pages the result is
        /// 522x446.
        /// </summary>
        public virtual Size CalculateMaxSize()
        {
            int m_Height = 0;
            int m_Width = 0;
            foreach (Panel p in Controls)
            {
                if (p.Size.Width > m_Width) m_Width = p.Size.Width;
                if (p.Size.Height > m_Height) m_Height = p.Size.Height;
            }

            return new Size(m_Width + 10, m_Height + 150);
        }
        #endregion
        #region Обработчики событий
        private void bSaveConflict_Click(object sender, EventArgs e)
        {
            SaveFileDialog DlgFileSaveDuplicates = new SaveFileDialog();
            DlgFileSaveDuplicates.Filter = "Файлы XML (*.xml)|*.xml";
            DlgFileSaveDuplicates.Title = "Сохранение конфликтующих контрагентов";
            // The default name is the executable's folder, then the source file's title with
            // spaces turned to underscores plus "_", then "conflicted.xml". For a source "My
            // list.csv" and an app in C:\App this gives C:\App\My_list_conflicted.xml. With no
            // existing source file it gives C:\App\conflicted.xml.
            DlgFileSaveDuplicates.FileName = Path.GetDirectoryName(Application.ExecutablePath) + "\\";
            string fileName = ucImportSource.FileName;
            if (fileName != null && File.Exists(fileName))
            {
                string fileTitle = Path.GetFileNameWithoutExtension(fileName).Trim().Replace(' ', '_');
                DlgFileSaveDuplicates.FileName = DlgFileSaveDuplicates.FileName + fileTitle + "_";
            }
            DlgFileSaveDuplicates.FileName += "conflicted.xml";
            if (DlgFileSaveDuplicates.ShowDialog() == DialogResult.OK)
            {
                // Only the incoming side (m_New) of each conflict is exported, so the file holds
                // the imported records that clashed, not the stored ones.
                ArrayList conflicted = new ArrayList();
                foreach (Conflict conflict in m_Process.m_Conflicts)
                {
                    conflicted.Add(conflict.m_New);
                }
                new ExporterToXMLFile(conflicted, DlgFileSaveDuplicates.FileName).Do();
            }
        }
        protected void m_ButtonCancel_Click(object sender, EventArgs e)
        {
            this.ParentForm.Close();
        }
        protected void ucImportProcess_m_StartEvent()
        {
            m_ButtonNext.Enabled = false;
        }

        protected bool IsConflictListEmpty()
        {
            return m_Process.m_Conflicts.Count == 0;
        }

        /// <summary>
        /// Next is re-enabled once the import stops. With no conflicts its caption becomes the
        /// finish text, because OnImportProcessFinish will close the wizard on the next press.
        /// </summary>
        protected virtual void ucImportProcess_m_StopEvent()
        {
            m_ButtonNext.Enabled = true;
            if (IsConflictListEmpty()) m_ButtonNext.Text = FinishButtonText;
        }

        protected void ApplyResolvedConflicts()
        {
            // Decisions are written to the original home, not to the Smart.Home wrapper.
            Conflict.Apply(m_OrigHome, m_Process.m_Conflicts);
        }

        /// <summary>
        /// Runs on the Next press that leaves the import page. With no conflicts the wizard closes
        /// with OK. Otherwise the conflicts are loaded into the list control and the phase becomes
        /// Conflicts.
        /// </summary>
        protected void OnImportProcessFinish()
        {
            if (IsConflictListEmpty())
            {
                CloseWizard(DialogResult.OK);
            }
            else
            {
                m_ButtonCancel.Click += new EventHandler(m_ButtonCancel_Click);
                ucConflicts.DataLoad(m_Process.m_Conflicts);
                curStep = Step.Conflicts;
            }
        }
        #endregion

        /// <summary>
        /// Besides checking the path, this copies the duplicate-check option into m_Home and
        /// replaces m_Process, so m_Home must already be set. The extension is compared
        /// upper-cased, so "a.Xml" picks the XML importer. Any other extension, a null path or a
        /// missing file clears m_Process and returns false.
        /// </summary>
        public bool IsCorrectFilePath()
        {
            string path = ucImportSource.FileName;
            m_Home.CheckForDuplicates = !ucImportSource.DoNotCheckDuplicates;
            if (path != null && File.Exists(path))
            {
                string pathUpper = Path.GetExtension(path).ToUpper();
                switch (pathUpper)
                {
                    case ".XML":
                        ImporterFromXMLFile xmlImporter = new ImporterFromXMLFile(m_Home, path, false);

                        // Writing the import source to the note is the inverse of the source
                        // control's DoNotNoteImportSource flag; the CSV branch does the same.
                        xmlImporter.WriteImportSourceToNote = !ucImportSource.DoNotNoteImportSource;
                        m_Process = xmlImporter;
                        return true;

                    case ".CSV":
                        ImporterFromCSV csvImporter = new ImporterFromCSV(m_Home, path);
                        csvImporter.WriteImportSourceToNote = !ucImportSource.DoNotNoteImportSource;
                        m_Process = csvImporter;
                        return true;
                }
            }
            m_Process = null;
            return false;
        }
        /// <summary>
        /// On success the chosen importer is bound to the progress control and the phase moves to
        /// ImportProcess. On failure a message asks for a file and the phase stays
        /// ChooseImportSource.
        /// </summary>
        protected bool OnChooseSource_FileExists()
        {
            if (IsCorrectFilePath())
            {
                ucImportProcess.SetProcess(m_Process);
                ucImportProcess.ShowInfoMessages = ucImportSource.VerboseOutput;
                curStep = Step.ImportProcess;
                return true;
            }
            else
            {
                MessageBox.Show("Выберите файл!", "Некорректное имя файла",
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
        }




        #region InitSteps Source Import Conflicts
        protected void InitSteps_Source_Import_Conflicts()
        {
            ConfigureWizard(new[]
                {
                    new WizardStep(pnlSelectFile,"Шаг 1:","Выберите источник данных",true),
                    new WizardStep(pnlLoadProgress,"Шаг 2:","Импорт данных",true),
                    new WizardStep(pnlConflictsMerge,"Шаг 3:","Обнаруженные конфликты импорта",true,"Сохранить")
                });
        }
        /// <summary>
        /// Runs the action for the phase being left, then asks the base for the next page. The
        /// parameter currentStep is the base page index, while the switch uses curStep.
        /// </summary>
        protected int GetNextStep_Source_Import_Conflicts(int currentStep)
        {
            bool IsMovingToNextStep = true;
            switch (curStep)
            {
                case Step.Start:
                    curStep = Step.ChooseImportSource;
                    break;
                case Step.ChooseImportSource:
                    IsMovingToNextStep = OnChooseSource_FileExists();
                    break;
                case Step.ImportProcess:
                    OnImportProcessFinish();
                    break;
                case Step.Conflicts:
                    ApplyResolvedConflicts();
                    break;
            }
            // When no valid file was chosen, the base is asked with currentStep - 1 instead, so
            // the wizard is not moved off the source page.
            if (IsMovingToNextStep)
                return base.GetNextStep(currentStep);
            else return base.GetNextStep(currentStep - 1);
        }
        #endregion

        #region InitSteps Import Conflicts
        protected void InitSteps_Import_Conflicts()
        {
            ConfigureWizard(new[]
                {
                    new WizardStep(pnlLoadProgress,"Шаг 1:","Импорт данных",true),
                    new WizardStep(pnlConflictsMerge,"Шаг 2:","Обнаруженные конфликты импорта",true,"Сохранить")
                });
        }
        /// <summary>
        /// The same phase walk without the source page. There is no failure path, so the progress
        /// page runs whatever process SetProcess supplied.
        /// </summary>
        protected int GetNextStep_Import_Conflicts(int currentStep)
        {
            switch (curStep)
            {
                case Step.Start:
                    curStep = Step.ImportProcess;
                    break;
                case Step.ImportProcess:
                    OnImportProcessFinish();
                    break;
                case Step.Conflicts:
                    ApplyResolvedConflicts();
                    break;
            }
            return base.GetNextStep(currentStep);
        }
        #endregion
        /// <summary>
        /// Chooses one of the two step sets. GetNextStep below must pick the matching walker, and
        /// both decisions read m_ImportHistory.
        /// </summary>
        protected virtual void InitSteps()
        {
            if (m_ImportHistory)
            {
                InitSteps_Import_Conflicts();
            }
            else
            {
                InitSteps_Source_Import_Conflicts();
            }
        }
        protected override int GetNextStep(int currentStep)
        {
            if (m_ImportHistory)
            {
                return GetNextStep_Import_Conflicts(currentStep);
            }
            else
            {
                return GetNextStep_Source_Import_Conflicts(currentStep);
            }
        }
    }
    #region Конфликт (заготовка)

    /// <summary>
    /// A conflict between a stored subject (m_Old) and an imported one (m_New), with a merged copy
    /// the user edits. The properties below cast the base class's objects to ISubject.
    /// </summary>
    public class Conflict : GALRIRIX.Merger.Conflict
    {
        /// <summary>
        /// The merged object is a fresh LegalPerson or NaturalPerson, chosen from the old record's
        /// runtime type.
        /// </summary>
        public Conflict(ISubject Old, ISubject New)
            : this(Old, New, CreateByType(Old.GetType())) { }

        /// <summary>
        /// The merged object starts as a copy based on the old record. Identical records are marked
        /// Equal automatically; all others stay Conflicted until the user decides.
        /// </summary>
        public Conflict(ISubject Old, ISubject New, ISubject Merged)
            : base(Old, New, Merged, SubjectMergeSpecifiers.GetMergeSpecifiers(Old))
        {
            MergeBasedOnOld();
            Decision = CalculateDecisionByComparing();
        }


        /// <summary>
        /// Works like the three-argument constructor, but the caller supplies the field list and
        /// the merged object is created from the old record's type.
        /// </summary>
        public Conflict(ISubject Old, ISubject New, IFieldSpecifier[] fieldSpecifiers)
            : base(Old, New, CreateByType(Old.GetType()), fieldSpecifiers)
        {
            MergeBasedOnOld();
            Decision = CalculateDecisionByComparing();
        }

        public ISubject m_Old
        {
            get { return (ISubject)base.m_Old; }

        }

        public ISubject m_New
        {
            get { return (ISubject)base.m_New; }
            set { base.m_New = value; }

        }

        public ISubject m_Merged
        {

            // Every read rewrites the merged record's Note in place, replacing "Импортировано"
            // with "Обновлено", before returning it. Any code that reads m_Merged, Apply included,
            // therefore sees the changed note.
            get
            {
                ((ISubject)base.m_Merged).Note = ((ISubject)base.m_Merged).Note.Replace("Импортировано", "Обновлено");
                return (ISubject)base.m_Merged;
            }
            set
            {
                base.m_Merged = value;
            }
        }
        public override string NameForList(object o)
        {
            ISubject sbj = (ISubject)o;
            return SubjectUtil.NameForList(sbj);
        }


		/// <summary> Метод, сравнивает содержимое полей. </summary>
		/// <remarks>Если поля равны, решение ConflictDecision.Equal, иначе ConflictDecision.Conflicted</remarks>
		public ConflictDecision CalculateDecisionByComparing()
		{
			// AreEqual takes its field list from SubjectMergeSpecifiers for m_Old, not from
			// specifiers passed to a constructor.
			return AreEqual(m_Old, m_New) ? ConflictDecision.Equal : ConflictDecision.Conflicted;
		}
        /// <summary> Метод проверки сходства двух объектов </summary>
        /// <remarks>Объекты равны, если все поля, указанные SubjectMergeSpecifiers.GetMergeSpecifiers(em1), равны </remarks>
        /// <param name="em1">Эталон для сравнения</param>
        /// <param name="em2">Проверяемый объект</param>
        /// <returns> true - если содержание полей равно, иначе false</returns>
        public static bool AreEqual(ISubject em1, ISubject em2)
        {
            // Values are compared as strings with ordinal equality, and null equals only null. An
            // empty field list makes any two objects equal.
            foreach (IFieldSpecifier currentField in SubjectMergeSpecifiers.GetMergeSpecifiers(em1))
            {
                string em1FldVal = currentField.GetValue(em1);
                string em2FldVal = currentField.GetValue(em2);
                if (em1FldVal != em2FldVal) return false;
            }
            return true;
        }

		/// <summary> Метод создания объекта Contragent, в соответствии с типом type </summary> 
        public static ISubject CreateByType(Type type)
        {
            // Any type assignable to ILegalPerson gives a LegalPerson. Every other type, including
            // unrelated ones, gives a NaturalPerson.
            ISubject res;
            if (typeof(ILegalPerson).IsAssignableFrom(type))
                res = new LegalPerson();
            else
                res = new NaturalPerson();
            return res;
        }
        
        /// <summary>
        /// The old record is edited in place: StartEdit ties it to transaction t, the fields of
        /// merged are copied over it, and the same instance is returned.
        /// </summary>
        public static ISubject ResolveMerge(OBVEVO.Common.CS.BLL.ITransaction t, ISubject old, ISubject merged)
        {
            old.StartEdit(t);
            SubjectUtil.CopyFromTo(merged, old);
            return old;
        }

        public static void MergeBasedOnNew(IEnumerable<Conflict> conflicts)
        {
            foreach (Conflict conflict in conflicts)
            {
                conflict.MergeBasedOnNew();
            }
        }
        public static void MergeBasedOnNewAndApply(IESHome home, IEnumerable<Conflict> conflicts)
        {
            MergeBasedOnNewAndApply(home, conflicts, null, null);
        }

        public static void MergeBasedOnNewAndApply(IESHome home, IEnumerable<Conflict> conflicts, IResolver cresolver)
        {
            MergeBasedOnNewAndApply(home, conflicts, cresolver, null);
        }

        public static void MergeBasedOnNewAndApply(IESHome home, IEnumerable<Conflict> conflicts, IResolver cresolver, IList added)
        {
            // Each conflict's merged record is rebuilt from the new side before Apply reads
            // m_Merged.
            MergeBasedOnNew(conflicts);
            Apply(home, conflicts, cresolver, added);
        }

        public static void Apply(IESHome home, IEnumerable conflicts)
        {
            Apply(home, conflicts, null, null);
        }

        public static void Apply(IESHome home, IEnumerable conflicts, IResolver cresolver)
        {
            Apply(home, conflicts, cresolver, null);
        }
        public class DefaultResover : IResolver
        {
            public IEconomicItem ResolveMerge(OBVEVO.Common.CS.BLL.ITransaction t, IEconomicItem old, IEconomicItem merged)
            {
                return Conflict.ResolveMerge(t, (ISubject)old, (ISubject)merged);
            }

            /// <summary>
            /// Created on the first access to Instance and reused after that.
            /// </summary>
            private static IResolver m_Instance;
            public static IResolver Instance
            {
                get
                {
                    if (m_Instance == null)
                        m_Instance = new DefaultResover();
                    return m_Instance;
                }
            }
        }

        /// <summary>
        /// One transaction covers the whole list and is committed once, after the loop. Add creates
        /// a new subject of the old record's kind and copies m_Merged into it. Merge hands the old
        /// and merged records to the resolver, or to the default one when cresolver is null. Any
        /// other decision leaves Res null, so nothing is written or listed. When added is given,
        /// each non-null result is appended to it.
        /// </summary>
        public static void Apply(IESHome home, IEnumerable conflicts, IResolver cresolver, IList added)
        {
            OBVEVO.Common.CS.BLL.ITransaction t = home.StartTransaction();
            foreach (Conflict conflict in conflicts)
            {
                ISubject Res = null;
                switch (conflict.Decision)
                {
                    case ConflictDecision.Add:
                        #region Создать новый объект и занести в него инф-и из m_Merged
                        // The kind comes from the old record's Type, not the merged one. Reading
                        // m_Merged here triggers its Note rewrite before the copy.
                        if (typeof(ILegalPerson).IsAssignableFrom(conflict.m_Old.Type))
                        {
                            Res = home.AddLegalPerson(t);
                            Res.StartEdit(t);
                            LegalPersonUtil.CopyFromTo((ILegalPerson)conflict.m_Merged, (ILegalPerson)Res);
                            TransactionWriter.PrepareCustomFields((Res as ICustomFields), home);
                        }
                        else
                        {
                            Res = home.AddNaturalPerson(t);
                            Res.StartEdit(t);
                            NaturalPersonUtil.CopyFromTo((INaturalPerson)conflict.m_Merged, (INaturalPerson)Res);
                            TransactionWriter.PrepareCustomFields((Res as ICustomFields), home);
                        }
                        break;
                    #endregion
                    case ConflictDecision.Merge:
                        IResolver resolver;
                        if (cresolver != null) resolver = cresolver;
                        else resolver = DefaultResover.Instance;
                        // Merge passes m_Merged to the resolver, so the default
                        // resolver copies the merged record over the old one.
                        Res = (ISubject)resolver.ResolveMerge(t, conflict.m_Old, conflict.m_Merged);
                        break;
                }
                if (Res != null && added != null) added.Add(Res);
            }
            //применить все изменения
            t.Commit();
        }
    }

    #endregion


}
