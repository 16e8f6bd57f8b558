/*
 * Runs a two-step wizard: on load it asks for a data file, checks the file's root element and
 * version through XmlTableHelper and the injected IVersionChecker, and scans the file to lock
 * section checkboxes for elements it already contains. The first panel collects a manager choice
 * and the section flags, and Next packs those flags with the request key, user and path into a
 * FieldSpec job and starts its worker. Progress events from that job drive the second panel.
 * Closing the form stops the job unless a progress event has already relabelled the close button.
 * The path flows from the dialog's FileOk handler through PathTextBox into the version checks and
 * the job.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml;

using log4net;

using Microsoft.VisualBasic.CompilerServices;

using GARTARO.Domain;

using AmaCore;
using App.Appointments;
using App.Core2;
using App.Import;
using App.Resources;
using CreditorRegistry;
using Dialogs2;

namespace App.Storage
{
    /// <summary>
    /// A Form with two step panels stacked at the same spot; which one shows is decided only by
    /// Visible and Enabled, switched through stepPanels and stepIndex.
    /// </summary>
    [ComVisible(true)]
    public class ImportWizardForm : Form
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel topPanel;
        private System.Windows.Forms.Label stepDescLabel;
        private System.Windows.Forms.Label subStepDescLabel;
        private System.Windows.Forms.Label hintLabel;
        private System.Windows.Forms.OpenFileDialog openDialog;
        private System.Windows.Forms.TextBox pathTextBox;
        private System.Windows.Forms.Panel checkBoxPanel;
        private System.Windows.Forms.Panel bottomPanel;
        private System.Windows.Forms.PictureBox whiteBottomBox;
        private System.Windows.Forms.PictureBox grayBottomBox;
        private System.Windows.Forms.Button nextButton;
        private System.Windows.Forms.Button backButton;
        private System.Windows.Forms.Button abortButton;
        private System.Windows.Forms.Label managerLabel;
        private RowLinkBox managerChooser;
        private System.Windows.Forms.CheckBox registryCreditorCheck;
        private System.Windows.Forms.CheckBox currentRequestCheck;
        private System.Windows.Forms.LinkLabel unselectAllLink;
        private System.Windows.Forms.CheckBox finAnalizCheck;
        private System.Windows.Forms.CheckBox incomeCheck;
        private System.Windows.Forms.CheckBox massaCheck;
        private System.Windows.Forms.CheckBox noteCheck;
        private System.Windows.Forms.CheckBox assemblyCheck;
        private System.Windows.Forms.CheckBox mailCheck;
        private System.Windows.Forms.CheckBox propertiesCheck;
        private System.Windows.Forms.Panel progressPanel;
        private System.Windows.Forms.ProgressBar progressMeter;
        private System.Windows.Forms.Label infoLabel;
        private System.Windows.Forms.Label infoAboutFilesLabel;
        private System.Windows.Forms.LinkLabel selectAllLink;

        /// <summary>
        /// Version text compared with the chosen file's root namespace: an at-least test when
        /// versionChecker.CanClose() is true, an exact match otherwise.
        /// </summary>
        private string fileVersion;
        private System.Guid packageKey;
        /// <summary>
        /// Starts as the caller's key, is replaced by the selected manager row's Column01, is
        /// tested with versionChecker.Contains before step 1, and is passed into the FieldSpec job.
        /// </summary>
        private System.Guid requestKey;
        /// <summary>
        /// Passed unchanged into the FieldSpec job when Next is pressed.
        /// </summary>
        private GARTARO.Domain.User user;
        /// <summary>
        /// Shown in the manager chooser's input box only in demo or trial mode, where the chooser
        /// link is disabled.
        /// </summary>
        private string managerText = String.Empty;
        /// <summary>
        /// Handed to versionChecker.CheckVersion when the file fails the upper-bound test against
        /// supportedVersion.
        /// </summary>
        private System.Version currentVersion;
        /// <summary>
        /// Upper bound for the file's root namespace version; a file beyond it is refused and the
        /// dialog reopens.
        /// </summary>
        private System.Version supportedVersion;
        /// <summary>
        /// Stays null until Next builds the job; OnExportProgress ignores events while it is null,
        /// and OnWizardClosing stops it and sets it back to null.
        /// </summary>
        public FieldSpec exportJob = null;
        private System.Exception lastError = null;
        /// <summary>
        /// Serves both the version prompts in ChooseSourceFile and the manager membership check in
        /// OnNextClick.
        /// </summary>
        private readonly IVersionChecker versionChecker;
        /// <summary>
        /// 0 means the checkbox panel is shown and 1 the progress panel; OnNextClick tests it for
        /// the manager check and switches on it.
        /// </summary>
        protected Int32 stepIndex = 0;
        /// <summary>
        /// Список панелей для навигации по мастеру экспорта.
        /// </summary>
        protected ArrayList stepPanels = new ArrayList();
        /// <summary>
        /// Список описаний шагов
        /// </summary>
        protected String[] stepTitles = { StringTable.ao(), StringTable.Bhr(), StringTable.ao() };

        /// <summary>
        /// Объект отвечающий за ведение протокола приложения.
        /// </summary>
        private ILog log = LogManager.GetLogger(typeof(ImportWizardForm));

        /// <summary>
        /// Конструктор по умолчанию.
        /// </summary>
        private ImportWizardForm()
        {
            // Load and FormClosing are wired here, while the button, link, dialog and chooser
            // handlers are attached by the property setters that InitializeComponent goes through.
            this.Load += this.OnFormLoad;
            this.FormClosing += this.OnWizardClosing;
            this.InitializeComponent();
        }

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="packageKey">Уникальный идентификатор пакета.</param>
        /// <param name="requestKey">Уникальный идентификатор заявления.</param>
        /// <param name="fileVersion">Версия, с которой сравнивается версия выбранного файла.</param>
        /// <param name="user">Пользователь, который производит экспорт.</param>
        /// <param name="strnetwork">Текст, отображаемый в поле выбора арбитражного управляющего.</param>
        /// <param name="currversion">Текущая версия формата.</param>
        /// <param name="currversion2">Наибольшая поддерживаемая версия формата файла.</param>
        /// <param name="versionChecker">Объект проверки версий.</param>
        public ImportWizardForm(System.Guid packageKey, System.Guid requestKey, string fileVersion, GARTARO.Domain.User user, string strnetwork,
            System.Version currversion, System.Version currversion2, IVersionChecker versionChecker)
        {
            // Same wiring order as the private constructor; the assignments below run after
            // InitializeComponent, so they override designer defaults.
            this.Load += this.OnFormLoad;
            this.FormClosing += this.OnWizardClosing;
            this.InitializeComponent();
            this.user = user;
            this.fileVersion = fileVersion;
            this.packageKey = packageKey;
            this.requestKey = requestKey;
            this.managerText = strnetwork;
            // The designer leaves this box checked, so this makes the properties flag start off;
            // the select-all and unselect-all links never touch it, so only the user can turn it
            // back on.
            this.PropertiesCheck.Checked = false;
            this.currentVersion = currversion;
            this.supportedVersion = currversion2;
            this.versionChecker = versionChecker;
        }

        /// <summary>
        /// Освобождает ресурсы, занятые данным экземпляром.
        /// </summary>
        /// <param name="disposing">Значение true, если нужно освободить управляемые и неуправляемые ресурсы; false, если нужно освобождать только неуправляемые ресурсы.</param>
        protected override void Dispose(System.Boolean disposing)
        {
            // components is disposed only on the managed path; base.Dispose then releases the form
            // and its child controls.
            if (disposing && this.components != null)
                this.components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Every property setter in this class is synchronized on the instance; setters for
        /// controls that raise handled events also move the handler from the old control to the new
        /// one.
        /// </summary>
        internal System.Windows.Forms.Panel TopPanel
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.topPanel;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.topPanel = value;
            }
        }

        internal System.Windows.Forms.Label StepDescLabel
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.stepDescLabel;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.stepDescLabel = value;
            }
        }

        internal System.Windows.Forms.Label SubStepDescLabel
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.subStepDescLabel;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.subStepDescLabel = value;
            }
        }

        internal System.Windows.Forms.Label HintLabel
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.hintLabel;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.hintLabel = value;
            }
        }

        internal System.Windows.Forms.OpenFileDialog OpenDialog
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.openDialog;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                // Detaching from the old dialog before storing the new one keeps OnFileOk attached
                // to the current dialog alone, so FileOk does not run twice after a replacement.
                var withEventsField = this.openDialog;
                if (withEventsField != null)
                {
                    withEventsField.FileOk -= this.OnFileOk;
                }

                this.openDialog = value;
                withEventsField = this.openDialog;

                if (withEventsField != null)
                {
                    withEventsField.FileOk += this.OnFileOk;
                }
            }
        }

        /// <summary>
        /// InitializeComponent assigns the backing field directly, which is equivalent here because
        /// this setter wires no events.
        /// </summary>
        public virtual System.Windows.Forms.TextBox PathTextBox
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.pathTextBox;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.pathTextBox = value;
            }
        }

        internal System.Windows.Forms.Panel CheckBoxPanel
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.checkBoxPanel;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.checkBoxPanel = value;
            }
        }

        internal System.Windows.Forms.Panel BottomPanel
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.bottomPanel;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.bottomPanel = value;
            }
        }

        internal System.Windows.Forms.PictureBox WhiteBottomBox
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.whiteBottomBox;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.whiteBottomBox = value;
            }
        }

        internal System.Windows.Forms.PictureBox GrayBottomBox
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.grayBottomBox;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.grayBottomBox = value;
            }
        }

        internal System.Windows.Forms.Button NextButton
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.nextButton;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                // Keeps OnNextClick attached to whichever button is current; InitializeComponent
                // goes through this setter, so the designer's button gets the handler.
                Button withEventsField = this.nextButton;
                if (withEventsField != null)
                {
                    withEventsField.Click -= this.OnNextClick;
                }

                this.nextButton = value;
                withEventsField = this.nextButton;

                if (withEventsField != null)
                {
                    withEventsField.Click += this.OnNextClick;
                }
            }
        }

        internal System.Windows.Forms.Button BackButton
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.backButton;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                // Same detach-then-attach pattern for OnBackClick, which reopens the file dialog.
                Button withEventsField = this.backButton;
                if (withEventsField != null)
                {
                    withEventsField.Click -= this.OnBackClick;
                }

                this.backButton = value;
                withEventsField = this.backButton;

                if (withEventsField != null)
                {
                    withEventsField.Click += this.OnBackClick;
                }
            }
        }

        /// <summary>
        /// No click handler is wired here; the button closes the form through its
        /// DialogResult.Cancel and the form's CancelButton, which raises FormClosing.
        /// </summary>
        internal System.Windows.Forms.Button AbortButton
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.abortButton;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.abortButton = value;
            }
        }

        internal System.Windows.Forms.Label ManagerLabel
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.managerLabel;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.managerLabel = value;
            }
        }

        internal RowLinkBox ManagerChooser
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.managerChooser;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                // Removes the row handler from the old chooser before attaching it to the new one,
                // so OnManagerRowSelected follows the current RowLinkBox.
                var withEventsField = this.managerChooser;
                if (withEventsField != null)
                {
                    withEventsField.RemoveRowHandler(new RowLinkBox.RowHandler(this.OnManagerRowSelected));
                }

                this.managerChooser = value;
                withEventsField = this.managerChooser;

                if (withEventsField != null)
                {
                    withEventsField.AddRowHandler(new RowLinkBox.RowHandler(this.OnManagerRowSelected));
                }
            }
        }

        internal System.Windows.Forms.CheckBox RegistryCreditorCheck
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.registryCreditorCheck;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.registryCreditorCheck = value;
            }
        }

        internal System.Windows.Forms.CheckBox CurrentRequestCheck
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.currentRequestCheck;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.currentRequestCheck = value;
            }
        }

        internal System.Windows.Forms.LinkLabel UnselectAllLink
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.unselectAllLink;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                // Keeps OnUnselectAllClicked attached to the current link.
                var withEventsField = this.unselectAllLink;
                if (withEventsField != null)
                {
                    withEventsField.LinkClicked -= this.OnUnselectAllClicked;
                }

                this.unselectAllLink = value;
                withEventsField = this.unselectAllLink;

                if (withEventsField != null)
                {
                    withEventsField.LinkClicked += this.OnUnselectAllClicked;
                }
            }
        }

        internal System.Windows.Forms.CheckBox FinAnalizCheck
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.finAnalizCheck;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.finAnalizCheck = value;
            }
        }

        internal System.Windows.Forms.CheckBox IncomeCheck
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.incomeCheck;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.incomeCheck = value;
            }
        }

        internal System.Windows.Forms.CheckBox MassaCheck
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.massaCheck;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.massaCheck = value;
            }
        }

        internal System.Windows.Forms.CheckBox NoteCheck
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.noteCheck;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.noteCheck = value;
            }
        }

        internal System.Windows.Forms.CheckBox AssemblyCheck
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.assemblyCheck;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.assemblyCheck = value;
            }
        }

        internal System.Windows.Forms.CheckBox MailCheck
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.mailCheck;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.mailCheck = value;
            }
        }

        internal System.Windows.Forms.CheckBox PropertiesCheck
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.propertiesCheck;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.propertiesCheck = value;
            }
        }

        internal System.Windows.Forms.Panel ProgressPanel
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.progressPanel;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.progressPanel = value;
            }
        }

        internal System.Windows.Forms.ProgressBar ProgressMeter
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.progressMeter;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.progressMeter = value;
            }
        }

        internal System.Windows.Forms.Label InfoLabel
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.infoLabel;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.infoLabel = value;
            }
        }

        internal System.Windows.Forms.Label InfoAboutFilesLabel
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.infoAboutFilesLabel;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                this.infoAboutFilesLabel = value;
            }
        }

        internal System.Windows.Forms.LinkLabel SelectAllLink
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return this.selectAllLink;
            }
            [System.Diagnostics.DebuggerNonUserCode]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                // Keeps OnSelectAllClicked attached to the current link.
                LinkLabel withEventsField = this.selectAllLink;
                if (withEventsField != null)
                {
                    withEventsField.LinkClicked -= this.OnSelectAllClicked;
                }

                this.selectAllLink = value;
                withEventsField = this.selectAllLink;

                if (withEventsField != null)
                {
                    withEventsField.LinkClicked += this.OnSelectAllClicked;
                }
            }
        }

        /// <summary>
        /// Designer layout: both step panels get the same location and size, most section boxes
        /// start checked, and AssemblyCheck starts disabled and unchecked and appears in no flag
        /// set or bulk link. Controls are created through the properties, so their setters wire
        /// events during this call.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ImportWizardForm));
            this.TopPanel = new System.Windows.Forms.Panel();
            this.StepDescLabel = new System.Windows.Forms.Label();
            this.SubStepDescLabel = new System.Windows.Forms.Label();
            this.CheckBoxPanel = new System.Windows.Forms.Panel();
            this.ManagerLabel = new System.Windows.Forms.Label();
            this.InfoAboutFilesLabel = new System.Windows.Forms.Label();
            this.ManagerChooser = new RowLinkBox();
            this.RegistryCreditorCheck = new System.Windows.Forms.CheckBox();
            this.CurrentRequestCheck = new System.Windows.Forms.CheckBox();
            this.UnselectAllLink = new System.Windows.Forms.LinkLabel();
            this.FinAnalizCheck = new System.Windows.Forms.CheckBox();
            this.IncomeCheck = new System.Windows.Forms.CheckBox();
            this.MassaCheck = new System.Windows.Forms.CheckBox();
            this.NoteCheck = new System.Windows.Forms.CheckBox();
            this.AssemblyCheck = new System.Windows.Forms.CheckBox();
            this.MailCheck = new System.Windows.Forms.CheckBox();
            this.PropertiesCheck = new System.Windows.Forms.CheckBox();
            this.SelectAllLink = new System.Windows.Forms.LinkLabel();
            this.ProgressPanel = new System.Windows.Forms.Panel();
            this.ProgressMeter = new System.Windows.Forms.ProgressBar();
            this.InfoLabel = new System.Windows.Forms.Label();
            this.pathTextBox = new System.Windows.Forms.TextBox();
            this.HintLabel = new System.Windows.Forms.Label();
            this.OpenDialog = new System.Windows.Forms.OpenFileDialog();
            this.BottomPanel = new System.Windows.Forms.Panel();
            this.abortButton = new System.Windows.Forms.Button();
            this.NextButton = new System.Windows.Forms.Button();
            this.BackButton = new System.Windows.Forms.Button();
            this.WhiteBottomBox = new System.Windows.Forms.PictureBox();
            this.GrayBottomBox = new System.Windows.Forms.PictureBox();
            this.TopPanel.SuspendLayout();
            this.CheckBoxPanel.SuspendLayout();
            this.ProgressPanel.SuspendLayout();
            this.BottomPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.WhiteBottomBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.GrayBottomBox)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlTop
            // 
            this.TopPanel.BackColor = System.Drawing.SystemColors.Window;
            this.TopPanel.Controls.Add(this.StepDescLabel);
            this.TopPanel.Controls.Add(this.SubStepDescLabel);
            this.TopPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.TopPanel.Location = new System.Drawing.Point(0, 0);
            this.TopPanel.Name = "pnlTop";
            this.TopPanel.Size = new System.Drawing.Size(522, 39);
            this.TopPanel.TabIndex = 4;
            // 
            // lblStepDesc
            // 
            this.StepDescLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.StepDescLabel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.StepDescLabel.Location = new System.Drawing.Point(21, 7);
            this.StepDescLabel.Name = "lblStepDesc";
            this.StepDescLabel.Size = new System.Drawing.Size(456, 16);
            this.StepDescLabel.TabIndex = 1;
            this.StepDescLabel.Text = "Параметры схемы расчета";
            this.StepDescLabel.UseMnemonic = false;
            // 
            // lblSubStepDesc
            // 
            this.SubStepDescLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.SubStepDescLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.SubStepDescLabel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.SubStepDescLabel.Location = new System.Drawing.Point(54, 23);
            this.SubStepDescLabel.Name = "lblSubStepDesc";
            this.SubStepDescLabel.Size = new System.Drawing.Size(375, 0);
            this.SubStepDescLabel.TabIndex = 1;
            this.SubStepDescLabel.UseMnemonic = false;
            // 
            // pnlWithCheckBox
            // 
            this.CheckBoxPanel.Controls.Add(this.InfoAboutFilesLabel);
            this.CheckBoxPanel.Controls.Add(this.ManagerLabel);
            this.CheckBoxPanel.Controls.Add(this.ManagerChooser);
            this.CheckBoxPanel.Controls.Add(this.RegistryCreditorCheck);
            this.CheckBoxPanel.Controls.Add(this.CurrentRequestCheck);
            this.CheckBoxPanel.Controls.Add(this.UnselectAllLink);
            this.CheckBoxPanel.Controls.Add(this.FinAnalizCheck);
            this.CheckBoxPanel.Controls.Add(this.IncomeCheck);
            this.CheckBoxPanel.Controls.Add(this.MassaCheck);
            this.CheckBoxPanel.Controls.Add(this.NoteCheck);
            this.CheckBoxPanel.Controls.Add(this.AssemblyCheck);
            this.CheckBoxPanel.Controls.Add(this.MailCheck);
            this.CheckBoxPanel.Controls.Add(this.PropertiesCheck);
            this.CheckBoxPanel.Controls.Add(this.SelectAllLink);
            this.CheckBoxPanel.Location = new System.Drawing.Point(0, 40);
            this.CheckBoxPanel.Name = "pnlWithCheckBox";
            this.CheckBoxPanel.Size = new System.Drawing.Size(522, 253);
            this.CheckBoxPanel.TabIndex = 17;
            // 
            // lblInfoAboutFiles
            // 
            this.InfoAboutFilesLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.InfoAboutFilesLabel.AutoSize = true;
            this.InfoAboutFilesLabel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.InfoAboutFilesLabel.Location = new System.Drawing.Point(12, 195);
            this.InfoAboutFilesLabel.Name = "lblInfoAboutFiles";
            this.InfoAboutFilesLabel.Size = new System.Drawing.Size(289, 13);
            this.InfoAboutFilesLabel.TabIndex = 0;
            this.InfoAboutFilesLabel.Text = "Выберите необходимую информацию для исключения";
            // 
            // LblManager
            // 
            this.ManagerLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.ManagerLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ManagerLabel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.ManagerLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.ManagerLabel.Location = new System.Drawing.Point(12, 10);
            this.ManagerLabel.Name = "LblManager";
            this.ManagerLabel.Size = new System.Drawing.Size(102, 20);
            this.ManagerLabel.TabIndex = 14;
            this.ManagerLabel.Text = "Арбитражный управляющий";
            this.ManagerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // linkChooseManager
            // 
            this.ManagerChooser.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.ManagerChooser.BackColor = System.Drawing.Color.Transparent;
            this.ManagerChooser.Location = new System.Drawing.Point(119, 10);
            this.ManagerChooser.Margin = new System.Windows.Forms.Padding(2);
            this.ManagerChooser.Name = "linkChooseManager";
            this.ManagerChooser.Size = new System.Drawing.Size(388, 20);
            this.ManagerChooser.TabIndex = 15;
            // 
            // checkBoxRegistryCreditor
            // 
            this.RegistryCreditorCheck.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.RegistryCreditorCheck.Checked = true;
            this.RegistryCreditorCheck.CheckState = System.Windows.Forms.CheckState.Checked;
            this.RegistryCreditorCheck.Location = new System.Drawing.Point(15, 45);
            this.RegistryCreditorCheck.Name = "checkBoxRegistryCreditor";
            this.RegistryCreditorCheck.Size = new System.Drawing.Size(191, 20);
            this.RegistryCreditorCheck.TabIndex = 18;
            this.RegistryCreditorCheck.Text = "Реестр кредиторов";
            this.RegistryCreditorCheck.UseVisualStyleBackColor = true;
            // 
            // checkBoxCurrentRequest
            // 
            this.CurrentRequestCheck.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.CurrentRequestCheck.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.CurrentRequestCheck.Checked = true;
            this.CurrentRequestCheck.CheckState = System.Windows.Forms.CheckState.Checked;
            this.CurrentRequestCheck.Location = new System.Drawing.Point(15, 74);
            this.CurrentRequestCheck.Name = "checkBoxCurrentRequest";
            this.CurrentRequestCheck.Size = new System.Drawing.Size(191, 20);
            this.CurrentRequestCheck.TabIndex = 16;
            this.CurrentRequestCheck.Text = "Расчет прожиточного минимума";
            this.CurrentRequestCheck.UseVisualStyleBackColor = true;
            // 
            // linkUnselectAll
            // 
            this.UnselectAllLink.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.UnselectAllLink.Location = new System.Drawing.Point(132, 220);
            this.UnselectAllLink.Name = "linkUnselectAll";
            this.UnselectAllLink.Size = new System.Drawing.Size(106, 20);
            this.UnselectAllLink.TabIndex = 26;
            this.UnselectAllLink.TabStop = true;
            this.UnselectAllLink.Text = "Снять выделение";
            // 
            // checkBoxFinAnaliz
            // 
            this.FinAnalizCheck.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.FinAnalizCheck.Checked = true;
            this.FinAnalizCheck.CheckState = System.Windows.Forms.CheckState.Checked;
            this.FinAnalizCheck.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.FinAnalizCheck.Location = new System.Drawing.Point(15, 135);
            this.FinAnalizCheck.Name = "checkBoxFinAnaliz";
            this.FinAnalizCheck.Size = new System.Drawing.Size(123, 20);
            this.FinAnalizCheck.TabIndex = 20;
            this.FinAnalizCheck.Text = "Анализ финансового состояния";
            this.FinAnalizCheck.UseVisualStyleBackColor = true;
            // 
            // checkBoxIncome
            // 
            this.IncomeCheck.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.IncomeCheck.Checked = true;
            this.IncomeCheck.CheckState = System.Windows.Forms.CheckState.Checked;
            this.IncomeCheck.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.IncomeCheck.Location = new System.Drawing.Point(258, 45);
            this.IncomeCheck.Name = "checkBoxIncome";
            this.IncomeCheck.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.IncomeCheck.Size = new System.Drawing.Size(160, 20);
            this.IncomeCheck.TabIndex = 21;
            this.IncomeCheck.Text = "Доходы и расходы";
            this.IncomeCheck.UseVisualStyleBackColor = true;
            // 
            // checkBoxMassa
            // 
            this.MassaCheck.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.MassaCheck.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.MassaCheck.Checked = true;
            this.MassaCheck.CheckState = System.Windows.Forms.CheckState.Checked;
            this.MassaCheck.Location = new System.Drawing.Point(15, 105);
            this.MassaCheck.Name = "checkBoxMassa";
            this.MassaCheck.Size = new System.Drawing.Size(168, 20);
            this.MassaCheck.TabIndex = 17;
            this.MassaCheck.Text = "Конкурсная масса";
            this.MassaCheck.UseVisualStyleBackColor = true;
            // 
            // checkBoxNote
            // 
            this.NoteCheck.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.NoteCheck.Checked = true;
            this.NoteCheck.CheckState = System.Windows.Forms.CheckState.Checked;
            this.NoteCheck.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.NoteCheck.Location = new System.Drawing.Point(258, 105);
            this.NoteCheck.Name = "checkBoxNote";
            this.NoteCheck.Size = new System.Drawing.Size(249, 20);
            this.NoteCheck.TabIndex = 22;
            this.NoteCheck.Text = "Сообщения в ЕФРСБ";
            this.NoteCheck.UseVisualStyleBackColor = true;
            // 
            // checkBoxAssembly
            // 
            this.AssemblyCheck.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.AssemblyCheck.Enabled = false;
            this.AssemblyCheck.ForeColor = System.Drawing.SystemColors.ButtonShadow;
            this.AssemblyCheck.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.AssemblyCheck.Location = new System.Drawing.Point(258, 135);
            this.AssemblyCheck.Name = "checkBoxAssembly";
            this.AssemblyCheck.Size = new System.Drawing.Size(191, 20);
            this.AssemblyCheck.TabIndex = 23;
            this.AssemblyCheck.Text = "Собрание кредиторов";
            this.AssemblyCheck.UseVisualStyleBackColor = true;
            // 
            // checkBoxMail
            // 
            this.MailCheck.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.MailCheck.Checked = true;
            this.MailCheck.CheckState = System.Windows.Forms.CheckState.Checked;
            this.MailCheck.ForeColor = System.Drawing.SystemColors.ControlText;
            this.MailCheck.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.MailCheck.Location = new System.Drawing.Point(258, 75);
            this.MailCheck.Name = "checkBoxMail";
            this.MailCheck.Size = new System.Drawing.Size(168, 20);
            this.MailCheck.TabIndex = 24;
            this.MailCheck.Text = "Процедуры";
            this.MailCheck.UseVisualStyleBackColor = true;
            // 
            // checkBoxProperties
            // 
            this.PropertiesCheck.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.PropertiesCheck.Checked = true;
            this.PropertiesCheck.CheckState = System.Windows.Forms.CheckState.Checked;
            this.PropertiesCheck.Location = new System.Drawing.Point(15, 161);
            this.PropertiesCheck.Name = "checkBoxProperties";
            this.PropertiesCheck.Size = new System.Drawing.Size(504, 23);
            this.PropertiesCheck.TabIndex = 19;
            this.PropertiesCheck.Text = "Основные параметры арбитражного управляющего и должника из ЕФРСБ";
            this.PropertiesCheck.UseVisualStyleBackColor = true;
            // 
            // linkSelectAll
            // 
            this.SelectAllLink.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.SelectAllLink.Location = new System.Drawing.Point(12, 220);
            this.SelectAllLink.Name = "linkSelectAll";
            this.SelectAllLink.Size = new System.Drawing.Size(99, 20);
            this.SelectAllLink.TabIndex = 25;
            this.SelectAllLink.TabStop = true;
            this.SelectAllLink.Text = "Выделить все";
            // 
            // pnlWithProgressbar
            // 
            this.ProgressPanel.Controls.Add(this.ProgressMeter);
            this.ProgressPanel.Controls.Add(this.InfoLabel);
            this.ProgressPanel.Location = new System.Drawing.Point(0, 40);
            this.ProgressPanel.Name = "pnlWithProgressbar";
            this.ProgressPanel.Size = new System.Drawing.Size(522, 253);
            this.ProgressPanel.TabIndex = 17;
            // 
            // ProgressBar
            // 
            this.ProgressMeter.Location = new System.Drawing.Point(14, 161);
            this.ProgressMeter.Name = "ProgressBar";
            this.ProgressMeter.Size = new System.Drawing.Size(483, 27);
            this.ProgressMeter.Step = 0;
            this.ProgressMeter.TabIndex = 18;
            // 
            // lblInfo
            // 
            this.InfoLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.InfoLabel.AutoSize = true;
            this.InfoLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.InfoLabel.Location = new System.Drawing.Point(18, 135);
            this.InfoLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.InfoLabel.Name = "lblInfo";
            this.InfoLabel.Size = new System.Drawing.Size(179, 13);
            this.InfoLabel.TabIndex = 3;
            this.InfoLabel.Text = "Процесс выполнения экспорта данных";
            // 
            // TextBoxPath
            // 
            this.pathTextBox.Location = new System.Drawing.Point(32, 170);
            this.pathTextBox.Name = "TextBoxPath";
            this.pathTextBox.Size = new System.Drawing.Size(448, 20);
            this.pathTextBox.TabIndex = 10;
            // 
            // Label4
            // 
            this.HintLabel.AutoSize = true;
            this.HintLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.HintLabel.Location = new System.Drawing.Point(32, 150);
            this.HintLabel.Name = "Label4";
            this.HintLabel.Size = new System.Drawing.Size(191, 13);
            this.HintLabel.TabIndex = 11;
            this.HintLabel.Text = "Укажите путь к каталогу, в который нужно экспортировать файлы:";
            // 
            // OpenDialog
            // 
            this.openDialog.DefaultExt = "sqlite";
            this.openDialog.Filter = "Data Base files (*.sqlite)|*.sqlite";
            this.openDialog.RestoreDirectory = true;
            this.openDialog.Title = "Укажите каталог для экспорта данных";
            // 
            // pnlBottom
            // 
            this.BottomPanel.Controls.Add(this.abortButton);
            this.BottomPanel.Controls.Add(this.NextButton);
            this.BottomPanel.Controls.Add(this.BackButton);
            this.BottomPanel.Controls.Add(this.WhiteBottomBox);
            this.BottomPanel.Controls.Add(this.GrayBottomBox);
            this.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.BottomPanel.Location = new System.Drawing.Point(0, 291);
            this.BottomPanel.Name = "pnlBottom";
            this.BottomPanel.Size = new System.Drawing.Size(522, 54);
            this.BottomPanel.TabIndex = 18;
            // 
            // btnCancel
            // 
            this.abortButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.abortButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.abortButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.abortButton.Location = new System.Drawing.Point(390, 13);
            this.abortButton.Name = "btnCancel";
            this.abortButton.Size = new System.Drawing.Size(110, 29);
            this.abortButton.TabIndex = 7;
            this.abortButton.Text = "Закрыть";
            // 
            // btnNext
            // 
            this.NextButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.NextButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.NextButton.Location = new System.Drawing.Point(260, 13);
            this.NextButton.Name = "btnNext";
            this.NextButton.Size = new System.Drawing.Size(110, 29);
            this.NextButton.TabIndex = 6;
            this.NextButton.Text = "Далее >";
            // 
            // btnBack
            // 
            this.BackButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.BackButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.BackButton.Location = new System.Drawing.Point(128, 13);
            this.BackButton.Name = "btnBack";
            this.BackButton.Size = new System.Drawing.Size(110, 29);
            this.BackButton.TabIndex = 5;
            this.BackButton.Text = "< Назад";
            // 
            // pbWhiteBottom
            // 
            this.WhiteBottomBox.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.WhiteBottomBox.Dock = System.Windows.Forms.DockStyle.Top;
            this.WhiteBottomBox.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.WhiteBottomBox.Location = new System.Drawing.Point(0, 1);
            this.WhiteBottomBox.Name = "pbWhiteBottom";
            this.WhiteBottomBox.Size = new System.Drawing.Size(522, 1);
            this.WhiteBottomBox.TabIndex = 1;
            this.WhiteBottomBox.TabStop = false;
            // 
            // pbGrayBottom
            // 
            this.GrayBottomBox.BackColor = System.Drawing.SystemColors.ControlDark;
            this.GrayBottomBox.Dock = System.Windows.Forms.DockStyle.Top;
            this.GrayBottomBox.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.GrayBottomBox.Location = new System.Drawing.Point(0, 0);
            this.GrayBottomBox.Name = "pbGrayBottom";
            this.GrayBottomBox.Size = new System.Drawing.Size(522, 1);
            this.GrayBottomBox.TabIndex = 0;
            this.GrayBottomBox.TabStop = false;
            // 
            // dataTransferWizard
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.CancelButton = this.abortButton;
            this.ClientSize = new System.Drawing.Size(522, 345);
            this.Controls.Add(this.BottomPanel);
            this.Controls.Add(this.ProgressPanel);
            this.Controls.Add(this.CheckBoxPanel);
            this.Controls.Add(this.TopPanel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "dataTransferWizard";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Конструктор схемы расчетов";
            this.TopPanel.ResumeLayout(false);
            this.CheckBoxPanel.ResumeLayout(false);
            this.CheckBoxPanel.PerformLayout();
            this.ProgressPanel.ResumeLayout(false);
            this.ProgressPanel.PerformLayout();
            this.BottomPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.WhiteBottomBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.GrayBottomBox)).EndInit();
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Обработчик события загрузки формы. Отображает первый шаг.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnFormLoad(System.Object sender, System.EventArgs e)
        {
            // Вывод стартового диалога.
            this.ChooseSourceFile();

            // Первый шаг
            if (FeatureFlags.IsDemoMode || FeatureFlags.IsTrialMode)
            {
                // Demo or trial mode: the chooser's open link is blanked and disabled, managerText
                // fills the input box, and Next stays enabled without a row selection.
                this.ManagerChooser.GetOpenLink().Text = String.Empty;
                this.ManagerChooser.GetOpenLink().Enabled = false;
                this.ManagerChooser.GetInputBox().Text = this.managerText;
            }
            else
            {
                // Normal mode: the input box gets the read-only colour and Next is locked until
                // OnManagerRowSelected picks a manager.
                this.ManagerChooser.GetInputBox().BackColor = FormValidation.ControlValidator.GetReadOnlyBackColor();
                this.NextButton.Enabled = false;
            }

            // Binds the chooser to its column spec and source list, which is what lets row
            // selections reach OnManagerRowSelected.
            this.ManagerChooser.Bind(new ColumnSpec(StringTable.BhZ(), new ListSource[] { SourceCatalog.Source01 }, RecordState.Dirty), true);

            // Инициализация
            stepPanels.Add(this.CheckBoxPanel);
            // Order matters: index 0 is the checkbox step and index 1 the progress step, as
            // OnNextClick assumes.
            stepPanels.Add(this.ProgressPanel);

            // Отключаем все панельки
            foreach (object currPanel in stepPanels)
            {
                ((System.Windows.Forms.Panel)currPanel).Visible = false;
                ((System.Windows.Forms.Panel)currPanel).Enabled = false;
            }

            // Показываем первый шаг
            ((System.Windows.Forms.Panel)stepPanels[0]).Visible = true;
            ((System.Windows.Forms.Panel)stepPanels[0]).Enabled = true;
            // Hides every panel, then shows only the first, so stepIndex 0 matches what is
            // visible.
            this.stepIndex = 0;
        }

        /// <summary>
        /// Отображает диалог открытия файла.
        /// </summary>
        private void ChooseSourceFile()
        {
            // By the time ShowDialog returns OK, OnFileOk has already stored the path and run the
            // checkbox scan. Each rejection below reports through versionChecker, reopens the
            // dialog by calling itself and returns, so checks stop at the first failure.
            // Cancelling the dialog at any depth closes the form.
            if (this.OpenDialog.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
            {
                // Получаем имя файла с полным путем
                String toPath = this.PathTextBox.Text;

                // A file with no root element is refused before any version test.
                if (!XmlTableHelper.HasRootElement(toPath))
                {
                    this.versionChecker.Activate(null);
                    this.ChooseSourceFile();
                    return;
                }

                // CanClose selects between the range test (upper bound supportedVersion, lower
                // bound fileVersion) and the exact-match test against fileVersion.
                if (this.versionChecker.CanClose())
                {
                    // Upper-bound test first, so a file newer than supportedVersion is reported
                    // through CheckVersion with currentVersion before the lower bound is looked
                    // at.
                    if (!XmlTableHelper.IsVersionAtMost(this.supportedVersion, XmlTableHelper.GetRootNamespace(toPath)))
                    {
                        this.versionChecker.CheckVersion(this.currentVersion, null);
                        this.ChooseSourceFile();
                        return;
                    }
                    else if (!XmlTableHelper.IsVersionAtLeast(this.fileVersion, XmlTableHelper.GetRootNamespace(toPath)))
                    {
                        this.versionChecker.Show(null);
                        this.ChooseSourceFile();
                        return;
                    }
                }
                else if (!XmlTableHelper.IsVersionEqual(this.fileVersion, XmlTableHelper.GetRootNamespace(toPath)))
                {
                    // Exact-match mode: any root namespace version different from fileVersion is
                    // refused.
                    this.versionChecker.Hide(null);
                    this.ChooseSourceFile();
                    return;
                }
            }
            else Close();
        }

        /// <summary>
        /// Обработчик события нажатия на кнопку [Далее].
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnNextClick(System.Object sender, System.EventArgs e)
        {
            // Проверка выбранного управляющего
            if (this.stepIndex == 0 && !this.versionChecker.Contains(this.requestKey))
            {
                // Without a known request key the wizard stays on step 0 and hands focus to the
                // checker; nothing else changes.
                this.versionChecker.Focus(this);
                return;
            }

            // Both navigation buttons are disabled from here on; the progress handler keeps Next
            // disabled and enables only the close button when the job ends.
            this.BackButton.Enabled = false;
            this.NextButton.Enabled = false;

            // Отключаем все панельки
            foreach (object currPanel in stepPanels)
            {
                ((System.Windows.Forms.Panel)currPanel).Visible = false;
                ((System.Windows.Forms.Panel)currPanel).Enabled = false;
            }

            // Показываем второй шаг
            ((System.Windows.Forms.Panel)stepPanels[1]).Visible = true;
            ((System.Windows.Forms.Panel)stepPanels[1]).Enabled = true;
            // The step switch is done before the job starts, so the progress panel is already
            // visible when the first progress event arrives.
            this.stepIndex = 1;

            // меняем заголовки
            this.StepDescLabel.Text = StringTable.Bhy();
            // Subtitle comes from stepTitles by the new step index.
            this.SubStepDescLabel.Text = this.stepTitles[1];

            try
            {
                // stepIndex was just set to 1, so the job branch always runs on a successful Next.
                switch (this.stepIndex)
                {
                    case 1:
                        {
                            // The checkbox states are passed in a fixed order: properties, note,
                            // current request, registry, financial analysis, estate, income,
                            // procedures; reordering them changes which section each flag means.
                            FlagSet flags = XmlTableHelper.CreateExtendedFlagSet(this.PropertiesCheck.Checked, this.NoteCheck.Checked,
                                this.CurrentRequestCheck.Checked, this.RegistryCreditorCheck.Checked, this.FinAnalizCheck.Checked,
                                this.MassaCheck.Checked, this.IncomeCheck.Checked, this.MailCheck.Checked);

                            // requestKey here is the one set by OnManagerRowSelected when a
                            // manager was picked, otherwise the constructor's value.
                            this.exportJob = new FieldSpec(this.requestKey, this.user, this.PathTextBox.Text, flags);
                            // Progress handler is attached before StartWorker so no early progress
                            // event is missed.
                            this.exportJob.Progress.A(new ItemHandler(this.OnExportProgress));
                            this.exportJob.StartWorker();
                            break;
                        }
                }
            }
            catch (Exception exc)
            {
                // Ведение протокола.
                this.log.Error(exc.Message, exc);
                // Ошибка при выполнения преобразований с данными.
                MessageDisplay.ShowWarning(this, exc.Message);
            }
        }

        /// <summary>
        /// Only enabled boxes are checked, so sections locked by the file scan stay unchecked; the
        /// properties and assembly boxes are never touched.
        /// </summary>
        private void OnSelectAllClicked(System.Object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            if (this.CurrentRequestCheck.Enabled)
                this.CurrentRequestCheck.Checked = true;

            if (this.FinAnalizCheck.Enabled)
                this.FinAnalizCheck.Checked = true;

            if (this.IncomeCheck.Enabled)
                this.IncomeCheck.Checked = true;

            if (this.MassaCheck.Enabled)
                this.MassaCheck.Checked = true;

            if (this.RegistryCreditorCheck.Enabled)
                this.RegistryCreditorCheck.Checked = true;

            if (this.NoteCheck.Enabled)
                this.NoteCheck.Checked = true;

            if (this.MailCheck.Enabled)
                this.MailCheck.Checked = true;
        }

        /// <summary>
        /// Mirror of select-all: clears only enabled section boxes, leaving locked ones and the
        /// properties and assembly boxes as they are.
        /// </summary>
        private void OnUnselectAllClicked(System.Object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            if (this.CurrentRequestCheck.Enabled)
                this.CurrentRequestCheck.Checked = false;

            if (this.FinAnalizCheck.Enabled)
                this.FinAnalizCheck.Checked = false;

            if (this.IncomeCheck.Enabled)
                this.IncomeCheck.Checked = false;

            if (this.MassaCheck.Enabled)
                this.MassaCheck.Checked = false;

            if (this.RegistryCreditorCheck.Enabled)
                this.RegistryCreditorCheck.Checked = false;

            if (this.NoteCheck.Enabled)
                this.NoteCheck.Checked = false;

            if (this.MailCheck.Enabled)
                this.MailCheck.Checked = false;
        }

        /// <summary>
        /// Acts only when FeatureFlags.IsFeatureEnabled; otherwise a selection changes nothing and
        /// Next stays as it was.
        /// </summary>
        private void OnManagerRowSelected(RowLinkBox Sender, System.Data.DataRow Row)
        {
            if (FeatureFlags.IsFeatureEnabled)
            {
                ManagerDataSet.ManagerRow manager = (ManagerDataSet.ManagerRow)Row;
                // The name is formatted from Column02, Column04 and Column03 in that order; the
                // row cast above throws if the chooser supplies another row type.
                this.ManagerChooser.GetInputBox().Text = TextUtils.FormatPersonName(manager.Column02, manager.Column04, manager.Column03);
                this.ManagerChooser.GetInputBox().BackColor = Color.White;
                // Unlocks Next and swaps requestKey, which the Contains check and the FieldSpec
                // job then use.
                this.NextButton.Enabled = true;
                this.requestKey = manager.Column01;
            }
        }

        /// <summary>
        /// Повторно отображает диалог выбора файла.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnBackClick(System.Object sender, System.EventArgs e)
        {
            // Re-runs the whole file choice, including the scan and version checks; cancelling it
            // closes the form.
            this.ChooseSourceFile();
        }

        /// <summary>
        /// The path is stored before ApplyXmlRestrictions runs. A file that the scan cannot parse
        /// is logged and refused here, so the dialog stays open for another choice.
        /// </summary>
        private void OnFileOk(System.Object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Получаем полный путь к выбранному файлу.
            this.PathTextBox.Text = this.OpenDialog.FileName;
            // Only XmlException is caught and cancels the dialog; any other exception from opening
            // the file leaves this handler.
            try
            {
                this.ApplyXmlRestrictions(this.PathTextBox.Text);
            }
            catch (XmlException exc)
            {
                // Ведение протокола.
                this.log.Error(exc.Message, exc);
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Resets the seven section boxes, including Note, before a new scan. Checked state is not
        /// restored: a box cleared by an earlier scan becomes usable again but stays unchecked.
        /// </summary>
        private void EnableAllChecks()
        {
            this.CurrentRequestCheck.Enabled = true;
            this.FinAnalizCheck.Enabled = true;
            this.IncomeCheck.Enabled = true;
            this.MassaCheck.Enabled = true;
            this.RegistryCreditorCheck.Enabled = true;
            this.NoteCheck.Enabled = true;
            this.MailCheck.Enabled = true;
        }

        /// <summary>
        /// This scans the chosen file and locks every section checkbox whose element appears in the
        /// StringTable.BCc namespace. All checks are re-enabled first, so the scan reflects only
        /// the current file. If the first file locks a box and a second file does not, the box is
        /// enabled again. Note and Properties are not scanned here. Note is handled afterwards by
        /// RefreshNoteCheck. A file that cannot be opened or parsed throws out of this method.
        /// </summary>
        public void ApplyXmlRestrictions(string File)
        {
            // Resetting first means a box locked by a previous file is unlocked when the new file
            // lacks that element.
            this.EnableAllChecks();
            XmlReaderSettings conformanceSetting = new XmlReaderSettings();
            // Fragment conformance lets the reader accept input that is not a single well-formed
            // document, such as several top-level elements.
            conformanceSetting.ConformanceLevel = ConformanceLevel.Fragment;

            XmlReader xmlf = XmlReader.Create(File, conformanceSetting);

            // Reads the whole file node by node; every element is tested against all six section
            // names, so an element matching a name disables its box no matter how deep it sits.
            while (xmlf.Read())
            {
                switch (xmlf.NodeType)
                {
                    case XmlNodeType.Element:
                        // IsStartElement compares the element's Name and CompareString with false
                        // compares the namespace binary and case-sensitive; both must match to
                        // lock the current-request box.
                        if (xmlf.IsStartElement(StringTable.BCD()) && Operators.CompareString(xmlf.NamespaceURI, StringTable.BCc(), false) == 0)
                        {
                            this.CurrentRequestCheck.Enabled = false;
                            this.CurrentRequestCheck.Checked = false;
                        }
                        // Same test for the registry box; each block unchecks and disables its
                        // box, and the order of those two steps inside a block has no effect on
                        // the result.
                        if (xmlf.IsStartElement(StringTable.aFB()) && Operators.CompareString(xmlf.NamespaceURI, StringTable.BCc(), false) == 0)
                        {
                            this.RegistryCreditorCheck.Enabled = false;
                            this.RegistryCreditorCheck.Checked = false;
                        }
                        if (xmlf.IsStartElement(StringTable.BbE()) && Operators.CompareString(xmlf.NamespaceURI, StringTable.BCc(), false) == 0)
                        {
                            this.IncomeCheck.Checked = false;
                            this.IncomeCheck.Enabled = false;
                        }
                        if (xmlf.IsStartElement(StringTable.tI()) && Operators.CompareString(xmlf.NamespaceURI, StringTable.BCc(), false) == 0)
                        {
                            this.FinAnalizCheck.Checked = false;
                            this.FinAnalizCheck.Enabled = false;
                        }
                        if (xmlf.IsStartElement(StringTable.BbC()) && Operators.CompareString(xmlf.NamespaceURI, StringTable.BCc(), false) == 0)
                        {
                            this.MassaCheck.Checked = false;
                            this.MassaCheck.Enabled = false;
                        }
                        if (xmlf.IsStartElement(StringTable.Bbf()) && Operators.CompareString(xmlf.NamespaceURI, StringTable.BCc(), false) == 0)
                        {
                            this.MailCheck.Checked = false;
                            this.MailCheck.Enabled = false;
                        }
                        // Only element nodes are tested; text, comments and end tags pass through.
                        break;
                }
            }

            // Runs after the whole file is read, so Note sees the final state of all six boxes.
            this.RefreshNoteCheck();
        }

        public void RefreshNoteCheck()
        {
            // Note is locked only when all six scanned boxes are disabled; for example, a file
            // with five of the six section elements leaves Note usable. This method never
            // re-enables Note; EnableAllChecks does that on the next scan.
            if (!this.IncomeCheck.Enabled && !this.CurrentRequestCheck.Enabled && !this.FinAnalizCheck.Enabled &&
                !this.MassaCheck.Enabled && !this.RegistryCreditorCheck.Enabled && !this.MailCheck.Enabled)
            {
                this.NoteCheck.Checked = false;
                this.NoteCheck.Enabled = false;
            }
        }

        private void OnWizardClosing(System.Object sender, System.ComponentModel.CancelEventArgs e)
        {
            // OnExportProgress sets the close button to this text when the job ends, so a finished
            // job is not stopped again. A null job, before Next or after an earlier stop, is
            // skipped.
            if (this.exportJob != null && !(Operators.CompareString(this.AbortButton.Text, StringTable.bv(), false) == 0))
            {
                try
                {
                    // A failing Stop is logged and shown, but the close still goes ahead because
                    // e.Cancel is never set.
                    this.exportJob.Stop();
                    this.exportJob = null;
                }
                catch (Exception exception)
                {
                    // Ведение протокола.
                    this.log.Error(exception.Message, exception);
                    // Ошибка при выполнения преобразований с данными.
                    MessageDisplay.ShowWarning(this, exception.Message);
                }
            }
        }

        private void OnExportProgress(System.Object Sender, ProgressState DbEventArgs)
        {
            // Events after the job is cleared are dropped. The bar value is capped at
            // ProgressMeter.Maximum, which is not changed here, so with the default maximum of 100
            // an index of 150 sets the bar to 100.
            if (this.exportJob != null)
            {
                if ((DbEventArgs.Index < DbEventArgs.Count))
                    DbEventArgs.Index = DbEventArgs.Count;

                // Устанавливаем текущее положение маркера прогресса поставки данных.
                if (DbEventArgs.Index <= this.ProgressMeter.Maximum)
                    this.ProgressMeter.Value = DbEventArgs.Index;
                else
                    this.ProgressMeter.Value = this.ProgressMeter.Maximum;


                // Only Level1 and Level4 end the run; any other style just moves the bar.
                switch (DbEventArgs.Style)
                {
                    case Priority.Level1:
                        {
                            // Поставка данных выполнена.
                            this.ProgressMeter.Value = this.ProgressMeter.Maximum;
                            // Completion: fills the bar and shows the finished message.
                            this.InfoLabel.Text = StringTable.Bhz();

                            this.AbortButton.Enabled = true;
                            // This text is what OnWizardClosing checks to skip stopping the job.
                            this.AbortButton.Text = StringTable.bv();

                            // Next stays disabled, so the finished wizard can only be closed.
                            this.NextButton.Enabled = false;
                            break;
                        }
                    case Priority.Level4:
                        {
                            this.ProgressMeter.Value = this.ProgressMeter.Maximum;
                            // Level4 ends the run like Level1 but with a different message; it
                            // sets the same close-button text, so closing does not stop the job.
                            this.InfoLabel.Text = StringTable.BIA();

                            this.AbortButton.Text = StringTable.bv();
                            this.AbortButton.Enabled = true;

                            this.NextButton.Enabled = false;
                            break;
                        }
                }
            }
        }
    }
}
