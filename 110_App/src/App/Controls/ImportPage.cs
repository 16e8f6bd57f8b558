/*
 * Drives a wizard page that imports records from a file into a document through a choose-file
 * stage, a processing stage with a progress view, a review stage and a final save. Every
 * GetNextStep call goes through MoveBackward, or MoveBackwardEdit in edit mode. Both switch on
 * CurrentStep2, do that stage's work, and then let the base wizard move on. ResetWizard picks an
 * XML or delimited importer from the chosen file's extension and stores it in Source, which the
 * processing, review, save and export code all read. SetDocument or SetDocumentContext must run
 * before the file stage, because the importers are built over the Session it creates. In edit
 * mode, made by GetCancelButton, the file stage is skipped and SetSource supplies the importer.
 */
using AddressSheets;
using App.Access;
using App.Adapters2;
using App.Calendar.Refresh;
using App.Core2;
using App.CreditorDemands;
using App.Formats;
using App.Forms3;
using App.Import2;
using App.Items;
using App.Processing;
using App.Resources;
using App.Schema;
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace App.Controls
{
    public class ImportPage : WizardPage
    {
        /// <summary>
        /// Stage held in CurrentStep2; its value names the work the next GetNextStep call will do,
        /// not the panel already on screen.
        /// </summary>
        protected enum PageStep
        {
            Start,
            FileSelection,
            Processing,
            Review
        }

        protected Panel TopPanel;

        protected Panel MiddlePanel;

        protected Panel BottomPanel;

        protected FilePathPicker FilePicker;

        /// <summary>
        /// Progress view for the import; its Aborted and Completed events switch the Next button
        /// off and on.
        /// </summary>
        protected ProgressForm ResultGrid;

        /// <summary>
        /// Review list, filled from the importer's items by OnStepChanged.
        /// </summary>
        protected MergeDecisionPanel ItemList;

        private CheckBox availableCheckBox;

        private Button exportButton;

        /// <summary>
        /// Only the step handlers below change this, and each change moves it forward.
        /// </summary>
        protected PageStep CurrentStep2;

        /// <summary>
        /// Stored in Initialize before ShowSteps reads it to choose two or three sections;
        /// GetNextStep reads it on every step.
        /// </summary>
        private bool isEditMode;

        protected IDocument CurrentDocument;

        /// <summary>
        /// Created by SetDocument around CurrentDocument and Context; ResetWizard builds its
        /// importers over it, cast to IDocument.
        /// </summary>
        protected ObservableGroup Session;

        /// <summary>
        /// Importer whose items feed processing, review, saving and export; it is null after
        /// ResetWizard finds no usable file.
        /// </summary>
        protected ProcessorBase Source;

        /// <summary>
        /// Passed to ObservableGroup as an ISelectionHandler when the document is set, so it has to
        /// be assigned first; SetDocumentContext does that.
        /// </summary>
        public MessageBuilder Context;

        /// <summary>
        /// Builds three stacked, fully anchored panels: the file picker on top, the progress view
        /// in the middle, and the review list with the export button at the bottom. Layout is
        /// suspended on every panel and on the page while children are added, then resumed without
        /// forcing a layout pass.
        /// </summary>
        private void InitializeComponent()
        {
            TopPanel = new Panel();
            FilePicker = new FilePathPicker();
            MiddlePanel = new Panel();
            ResultGrid = new ProgressForm();
            BottomPanel = new Panel();
            exportButton = new Button();
            ItemList = new MergeDecisionPanel();
            TopPanel.SuspendLayout();
            MiddlePanel.SuspendLayout();
            BottomPanel.SuspendLayout();
            SuspendLayout();
            TopPanel.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            TopPanel.Controls.Add(FilePicker);
            TopPanel.Location = new Point(8, 8);
            TopPanel.Name = StringTable.doj();
            TopPanel.Size = new Size(512, 296);
            TopPanel.TabIndex = 0;
            FilePicker.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            FilePicker.Location = new Point(8, 8);
            FilePicker.Name = StringTable.doK();
            FilePicker.Size = new Size(496, 280);
            FilePicker.TabIndex = 0;
            MiddlePanel.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            MiddlePanel.Controls.Add(ResultGrid);
            MiddlePanel.Location = new Point(8, 288);
            MiddlePanel.Name = StringTable.dok();
            MiddlePanel.Size = new Size(512, 296);
            MiddlePanel.TabIndex = 1;
            ResultGrid.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            ResultGrid.AutoScroll = true;
            ResultGrid.AutoScrollMinSize = new Size(502, 192);
            ResultGrid.Location = new Point(0, 16);
            ResultGrid.Name = StringTable.Bsu();
            ResultGrid.Size = new Size(504, 272);
            ResultGrid.TabIndex = 0;
            BottomPanel.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            BottomPanel.Controls.Add(exportButton);
            BottomPanel.Controls.Add(ItemList);
            BottomPanel.Location = new Point(8, 568);
            BottomPanel.Name = StringTable.doL();
            BottomPanel.Size = new Size(512, 296);
            BottomPanel.TabIndex = 1;
            exportButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            exportButton.Location = new Point(8, 267);
            exportButton.Name = StringTable.dol();
            exportButton.Size = new Size(264, 23);
            exportButton.TabIndex = 1;
            exportButton.Text = StringTable.BSM();
            exportButton.Click += OnExportClick;
            ItemList.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            ItemList.AutoScroll = true;
            ItemList.AutoScrollMinSize = new Size(384, 168);
            ItemList.Location = new Point(8, 8);
            ItemList.Name = StringTable.BSm();
            ItemList.Size = new Size(496, 256);
            ItemList.TabIndex = 0;
            Controls.Add(TopPanel);
            Controls.Add(MiddlePanel);
            Controls.Add(BottomPanel);
            Name = StringTable.doM();
            base.Size = new Size(576, 872);
            TopPanel.ResumeLayout(false);
            MiddlePanel.ResumeLayout(false);
            BottomPanel.ResumeLayout(false);
            ResumeLayout(false);
        }

        /// <summary>
        /// Shared by both constructors. isEditMode must be stored before ShowSteps reads it, and
        /// the extra checkbox can only be added once InitializeComponent has created FilePicker.
        /// </summary>
        private void Initialize(bool editMode)
        {
            isEditMode = editMode;
            InitializeComponent();
            availableCheckBox = new CheckBox();
            availableCheckBox.Location = new Point(40, 168);
            availableCheckBox.Name = StringTable.dom();
            availableCheckBox.Size = new Size(312, 24);
            availableCheckBox.TabIndex = 22;
            availableCheckBox.Text = StringTable.doN();
            availableCheckBox.CheckedChanged += new EventHandler(OnAvailableChanged);
            FilePicker.Controls.Add(availableCheckBox);
            // After an abort Next stays disabled; it is enabled again when the bound task reports
            // completion.
            ResultGrid.Aborted += new ProgressForm.AbortedHandler(OnStepEntering);
            ResultGrid.Completed += new ProgressForm.CompletedHandler(CanProceed);
            ShowSteps();
            CancelButton.Click += CloseForm;
            BackButton.Visible = false;
            base.ResetWizard();
        }

        /// <summary>
        /// Label put on the Next button when an import finishes with no items.
        /// </summary>
        protected string DefaultActionText = StringTable.CachedString886();

        public ImportPage()
        {
            Initialize(false);
        }

        private ImportPage(bool editMode)
        {
            Initialize(editMode);
        }

        /// <summary>
        /// Returns a page in edit mode, which has no file stage.
        /// </summary>
        public static ImportPage GetCancelButton()
        {
            return new ImportPage(true);
        }

        [global::System.Runtime.CompilerServices.SpecialName]
        public IDocument CurrentStep()
        {
            return CurrentDocument;
        }

        [global::System.Runtime.CompilerServices.SpecialName]
        public void SetDocument(IDocument document)
        {
            // The document is stored before Checked is set, because changing Checked raises
            // CheckedChanged, and its handler reads the document back through CurrentStep.
            CurrentDocument = document;
            availableCheckBox.Checked = CurrentDocument.IsAvailable();
            // Each call replaces Session with a new group over the document and the current
            // Context.
            Session = new ObservableGroup(CurrentDocument, (ISelectionHandler)Context);
        }

        public void SetDocumentContext(IDocument document, MessageBuilder context)
        {
            Context = context;
            SetDocument(document);
        }

        public void SetSource(ProcessorBase source)
        {
            Source = source;
            // Edit-mode entry point. It binds the progress view to the importer here, because
            // MoveBackwardEdit never runs ValidatePage.
            ResultGrid.BindTask((IWorkTask)source);
        }

        /// <summary>
        /// Sizes the host to the widest and tallest direct child, each cast to Panel, plus 10
        /// across and 150 down. With the designer size of 512 by 296 on every panel it returns 522
        /// by 446.
        /// </summary>
        public virtual System.Drawing.Size OnValidating()
        {
            int height = 0;
            int width = 0;
            foreach (Panel panel in Controls)
            {
                if (panel.Size.Width > width)
                {
                    width = panel.Size.Width;
                }
                if (panel.Size.Height > height)
                {
                    height = panel.Size.Height;
                }
            }
            return new System.Drawing.Size(width + 10, height + 150);
        }

        protected void CloseForm(object sender, System.EventArgs e)
        {
            ParentForm.Close();
        }

        protected void OnStepEntering()
        {
            NextButton.Enabled = false;
        }

        /// <summary>
        /// True when the importer produced no items; Source must already be set.
        /// </summary>
        protected bool OnActivate()
        {
            return Source.items.Count == 0;
        }

        /// <summary>
        /// Runs on Completed. It re-enables Next and, when there is nothing to review, relabels it
        /// with DefaultActionText.
        /// </summary>
        protected virtual void CanProceed()
        {
            NextButton.Enabled = true;
            if (OnActivate())
            {
                NextButton.Text = DefaultActionText;
            }
        }

        /// <summary>
        /// Hands the importer's items to RecordBinder.SaveItems for the current document.
        /// </summary>
        protected void HookStepVisibility()
        {
            RecordBinder.SaveItems(CurrentDocument, Source.items);
        }

        /// <summary>
        /// Leaves the processing stage. With no items it sets the dialog result to OK and loads no
        /// review; otherwise it fills the review list and moves to Review.
        /// </summary>
        protected void OnStepChanged()
        {
            if (OnActivate())
            {
                SetDialogResult(DialogResult.OK);
                return;
            }
            CancelButton.Click += CloseForm;
            ItemList.LoadItems(Source.items);
            CurrentStep2 = PageStep.Review;
        }

        /// <summary>
        /// Chooses the importer from the picker's path. An existing file whose upper-cased
        /// extension equals one StringTable string gets an XmlFileImporter and another gets a
        /// DelimitedFileImporter. Any other extension, or a null or missing path, leaves Source
        /// null and returns false. Session.Enabled is set from the picker first, even when the
        /// check fails.
        /// </summary>
        public bool ResetWizard()
        {
            string fileName = FilePicker.A();
            Session.Enabled = !FilePicker.B();
            if (fileName != null && File.Exists(fileName))
            {
                string text = Path.GetExtension(fileName).ToUpper();
                if (text == StringTable.don())
                {
                    XmlFileImporter xmlImporter = new XmlFileImporter((IDocument)Session, fileName, false);
                    xmlImporter.IsEnabled = !FilePicker.b();
                    Source = xmlImporter;
                    return true;
                }
                if (text == StringTable.doO())
                {
                    DelimitedFileImporter delimitedImporter = new DelimitedFileImporter((IDocument)Session, fileName);
                    delimitedImporter.IsEnabled = !FilePicker.b();
                    Source = delimitedImporter;
                    return true;
                }
            }
            Source = null;
            return false;
        }

        /// <summary>
        /// On success it binds the progress view to the new importer, copies FilePicker.a() into
        /// LogEnabled and moves to Processing. On failure it shows a warning and leaves the stage
        /// at FileSelection.
        /// </summary>
        protected bool ValidatePage()
        {
            if (ResetWizard())
            {
                ResultGrid.BindTask((IWorkTask)Source);
                ResultGrid.LogEnabled = FilePicker.a();
                CurrentStep2 = PageStep.Processing;
                return true;
            }
            MessageBox.Show(StringTable.BSz(), StringTable.doo(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            return false;
        }

        /// <summary>
        /// Registers the three panels as wizard sections in display order; only the bottom one gets
        /// the fifth string.
        /// </summary>
        protected void Activate()
        {
            InitializeComponents(new FocusTarget[]
            {
                new FocusTarget(TopPanel, StringTable.doP(), StringTable.dop(), true),
                new FocusTarget(MiddlePanel, StringTable.doQ(), StringTable.dMZ(), true),
                new FocusTarget(BottomPanel, StringTable.doq(), StringTable.dmA(), true, StringTable.BHy())
            });
        }

        /// <summary>
        /// Traced from Start: the first call sets FileSelection, the second validates the file and
        /// sets Processing, the third ends an empty import or loads the review and sets Review, and
        /// the fourth saves. If validation fails, the base receives step - 1 instead of step and
        /// the stage stays FileSelection, so the next call checks the file again.
        /// </summary>
        protected int MoveBackward(int step)
        {
            bool flag = true;
            switch (CurrentStep2)
            {
                case PageStep.Start:
                    CurrentStep2 = PageStep.FileSelection;
                    break;
                case PageStep.FileSelection:
                    flag = ValidatePage();
                    break;
                case PageStep.Processing:
                    OnStepChanged();
                    break;
                case PageStep.Review:
                    HookStepVisibility();
                    break;
            }
            if (flag)
            {
                return base.GetNextStep(step);
            }
            return base.GetNextStep(step - 1);
        }

        /// <summary>
        /// Edit-mode sections. MiddlePanel and BottomPanel take the first strings that TopPanel and
        /// MiddlePanel get in Activate, and keep their own second strings.
        /// </summary>
        protected void SetupSecondPageSections()
        {
            InitializeComponents(new FocusTarget[]
            {
                new FocusTarget(MiddlePanel, StringTable.doP(), StringTable.dMZ(), true),
                new FocusTarget(BottomPanel, StringTable.doQ(), StringTable.dmA(), true, StringTable.BHy())
            });
        }

        /// <summary>
        /// Start jumps straight to Processing. There is no FileSelection case and no failure path,
        /// so step always reaches the base unchanged.
        /// </summary>
        protected int MoveBackwardEdit(int step)
        {
            switch (CurrentStep2)
            {
                case PageStep.Start:
                    CurrentStep2 = PageStep.Processing;
                    break;
                case PageStep.Processing:
                    OnStepChanged();
                    break;
                case PageStep.Review:
                    HookStepVisibility();
                    break;
            }
            return base.GetNextStep(step);
        }

        /// <summary>
        /// Chooses the section layout once, from isEditMode, during Initialize.
        /// </summary>
        protected virtual void ShowSteps()
        {
            if (isEditMode)
            {
                SetupSecondPageSections();
                return;
            }
            Activate();
        }

        protected override int GetNextStep(int step)
        {
            if (isEditMode)
            {
                return MoveBackwardEdit(step);
            }
            return MoveBackward(step);
        }

        private void OnAvailableChanged(object sender, System.EventArgs e)
        {
            CurrentStep().IsAvailable(availableCheckBox.Checked);
        }

        /// <summary>
        /// Offers to save the importer's items as XML. The suggested name is the executable's
        /// directory, StringTable parts, and the input file's base name, trimmed and with spaces
        /// turned into underscores, so an input named "my data.csv" adds "my_data". Each item's
        /// left object from SetLeftState is collected in order and written by XmlFileExporter.
        /// Nothing is written if the dialog is cancelled.
        /// </summary>
        private void OnExportClick(object sender, System.EventArgs e)
        {
            SaveFileDialog saveFileDialog = new SaveFileDialog();
            saveFileDialog.Filter = StringTable.BSo();
            saveFileDialog.Title = StringTable.BSP();
            saveFileDialog.FileName = Path.GetDirectoryName(Application.ExecutablePath) + StringTable.MU();
            string text = FilePicker.A();
            if (text != null && File.Exists(text))
            {
                string text2 = Path.GetFileNameWithoutExtension(text).Trim().Replace(' ', '_');
                saveFileDialog.FileName = saveFileDialog.FileName + text2 + StringTable.x();
            }
            saveFileDialog.FileName += StringTable.doR();
            if (saveFileDialog.ShowDialog() == DialogResult.OK)
            {
                ArrayList arrayList = new ArrayList();
                foreach (RecordBinder current in Source.items)
                {
                    arrayList.Add(current.SetLeftState());
                }
                new XmlFileExporter(arrayList, saveFileDialog.FileName).Write();
            }
        }
    }
}
