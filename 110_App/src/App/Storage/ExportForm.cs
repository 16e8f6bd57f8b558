/*
 * Shows a two-step export dialog: first a panel of checkboxes that choose which document kinds go
 * into the export, then a progress panel. Clicking Next runs RunExport, which asks for a target
 * file through BuildSaveDialog, turns the checkboxes into a flag set and builds an ExportJob. That
 * job's progress events drive the progress bar, the info label and the Cancel button. On closing,
 * the form either cancels the job and deletes the target file, or calls ReadLastSequence once a
 * finishing progress event has relabelled Cancel. RunExport reads the panels list that Load fills,
 * so Load must run first.
 */
using App.Resources;

using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using AmaCore;

using DataAccess;

using log4net;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

using App.Core2;

using App.Import;

using App.Appointments;

namespace App.Storage
{
	/// <summary>
	/// Both content panels sit at the same location, and only the one chosen by currentStep is
	/// visible and enabled at any time.
	/// </summary>
	[ComVisible(true)]
	public class ExportForm : Form
	{
		private IContainer components;

		private Panel pnlTop;

		private Label lblStepDesc;

		private Label lblSubStepDesc;

		private PictureBox pbGrayTop;

		private PictureBox pbWhiteTop;

		private Button _btnNext;

		private PictureBox pbWhiteBottom;

		private PictureBox pbGrayBottom;

		private Button _btnCancel;

		private Panel pnlBottom;

		private CheckBox checkBoxRegistryCreditor;

		private CheckBox checkBoxCurrentRequest;

		private CheckBox checkBoxFinAnaliz;

		private CheckBox checkBoxIncome;

		private CheckBox checkBoxMassa;

		private CheckBox checkBoxNote;

		private CheckBox checkBoxAssembly;

		private CheckBox checkBoxMail;

		private LinkLabel _linkUnselectAll;

		private LinkLabel _linkSelectAll;

		private Label lblInfo;

		private ProgressBar _ProgressBar;

		private Panel pnlWithProgressbar;

		private Label lblInfoAboutFiles;

		private Panel pnlWithCheckBox;

		/// <summary>
		/// Used only by the Closing handler, to log an exception before it is shown to the user.
		/// </summary>
		private ILog LOG;

		/// <summary>
		/// ZipFileName and ZipFileFolder feed the suggested name in BuildSaveDialog, and stay empty
		/// when the parameterless constructor is used.
		/// </summary>
		private string ZipFileName;

		private string ZipFileFolder;

		/// <summary>
		/// Passed unchanged to ExportJob, and null under the parameterless constructor.
		/// </summary>
		private string ExportFileName;

		/// <summary>
		/// Set only when the save dialog returns OK, and read by DeleteExportFile.
		/// </summary>
		private string AbsoluteZipFilePath;

		/// <summary>
		/// Stays null until RunExport builds the job, and the Closing handler skips all cancel and
		/// cleanup work while it is null.
		/// </summary>
		private ExportJob _documentDataTransfer;

		public Guid reportId;

		public Guid templateId;

		public Guid requestId;

		public Guid userId;

		/// <summary>
		/// 0 while the checkbox panel is shown, and 1 once RunExport switches to the progress
		/// panel.
		/// </summary>
		protected int currentStep;

		/// <summary>
		/// Load fills this list with the checkbox panel at index 0 and the progress panel at index
		/// 1.
		/// </summary>
		protected ArrayList panels;

		/// <summary>
		/// Only index 1 is read, by RunExport, for the sub-step label.
		/// </summary>
		protected string[] stepDescriptions;

		/// <summary>
		/// With this constructor the Guids stay Guid.Empty and ExportFileName stays null, so an
		/// export started from it passes those values to ExportJob.
		/// </summary>
		public ExportForm()
		{
			// The handlers are attached before InitializeComponent, and Load fires only when the
			// form is first shown, after all controls exist.
			this.Load += FormTransferData_Load;
			this.Closing += FormTransferData_Closing;
			this.LOG = LogManager.GetLogger(typeof(ExportForm));
			this.ZipFileName = string.Empty;
			this.ZipFileFolder = string.Empty;
			this._documentDataTransfer = null;
			this.currentStep = 0;
			this.panels = new ArrayList();
			this.stepDescriptions = new string[]
			{
				StringTable.ao(),
				StringTable.Bha(),
				StringTable.ao()
			};
			this.InitializeComponent();
		}

		public ExportForm(string ZipFileName, string ZipFileFolder, Guid requestId, Guid templateId, Guid reportId, Guid userId, string ExportFileName)
		{
			this.Load += FormTransferData_Load;
			this.Closing += FormTransferData_Closing;
			this.LOG = LogManager.GetLogger(typeof(ExportForm));
			this.ZipFileName = string.Empty;
			this.ZipFileFolder = string.Empty;
			this._documentDataTransfer = null;
			this.currentStep = 0;
			this.panels = new ArrayList();
			this.stepDescriptions = new string[]
			{
				StringTable.ao(),
				StringTable.Bha(),
				StringTable.ao()
			};
			// The arguments are stored after InitializeComponent, replacing the empty defaults set
			// just above.
			this.InitializeComponent();
			this.ZipFileName = ZipFileName;
			this.ZipFileFolder = ZipFileFolder;
			this.reportId = reportId;
			this.templateId = templateId;
			this.requestId = requestId;
			this.userId = userId;
			this.ExportFileName = ExportFileName;
		}

		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && this.components != null)
				{
					this.components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		internal virtual Panel GetPnlTop()
		{
			return this.pnlTop;
		}

		/// <summary>
		/// Synchronized locks on the form instance for each setter call.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetPnlTop(Panel value)
		{
			this.pnlTop = value;
		}

		internal virtual Label GetLblStepDesc()
		{
			return this.lblStepDesc;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetLblStepDesc(Label value)
		{
			this.lblStepDesc = value;
		}

		internal virtual Label GetLblSubStepDesc()
		{
			return this.lblSubStepDesc;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetLblSubStepDesc(Label value)
		{
			this.lblSubStepDesc = value;
		}

		internal virtual PictureBox GetPbGrayTop()
		{
			return this.pbGrayTop;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetPbGrayTop(PictureBox value)
		{
			this.pbGrayTop = value;
		}

		internal virtual PictureBox GetPbWhiteTop()
		{
			return this.pbWhiteTop;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetPbWhiteTop(PictureBox value)
		{
			this.pbWhiteTop = value;
		}

		internal virtual Button GetBtnNext()
		{
			return this._btnNext;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetBtnNext(Button value)
		{
			// A fresh delegate for the same target and method compares equal to the one attached
			// earlier, so the -= below removes the old subscription and a swapped button keeps
			// exactly one Click handler.
			EventHandler value2 = new EventHandler(this.EventHandlerbtnNext_Click);
			Button _btnNext = this._btnNext;
			if (_btnNext != null)
			{
				_btnNext.Click -= value2;
			}
			this._btnNext = value;
			_btnNext = this._btnNext;
			if (_btnNext != null)
			{
				_btnNext.Click += value2;
			}
		}

		internal virtual PictureBox GetPbWhiteBottom()
		{
			return this.pbWhiteBottom;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetPbWhiteBottom(PictureBox value)
		{
			this.pbWhiteBottom = value;
		}

		internal virtual PictureBox GetPbGrayBottom()
		{
			return this.pbGrayBottom;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetPbGrayBottom(PictureBox value)
		{
			this.pbGrayBottom = value;
		}

		internal virtual Button GetBtnCancel()
		{
			return this._btnCancel;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetBtnCancel(Button value)
		{
			// No handler is attached, because Cancel closes the form through its DialogResult and
			// the CancelButton property.
			this._btnCancel = value;
		}

		internal virtual Panel GetPnlBottom()
		{
			return this.pnlBottom;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetPnlBottom(Panel value)
		{
			this.pnlBottom = value;
		}

		internal virtual CheckBox GetCheckBoxRegistryCreditor()
		{
			return this.checkBoxRegistryCreditor;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetCheckBoxRegistryCreditor(CheckBox value)
		{
			this.checkBoxRegistryCreditor = value;
		}

		internal virtual CheckBox GetCheckBoxCurrentRequest()
		{
			return this.checkBoxCurrentRequest;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetCheckBoxCurrentRequest(CheckBox value)
		{
			this.checkBoxCurrentRequest = value;
		}

		internal virtual CheckBox GetCheckBoxFinAnaliz()
		{
			return this.checkBoxFinAnaliz;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetCheckBoxFinAnaliz(CheckBox value)
		{
			this.checkBoxFinAnaliz = value;
		}

		internal virtual CheckBox GetCheckBoxIncome()
		{
			return this.checkBoxIncome;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetCheckBoxIncome(CheckBox value)
		{
			this.checkBoxIncome = value;
		}

		internal virtual CheckBox GetCheckBoxMassa()
		{
			return this.checkBoxMassa;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetCheckBoxMassa(CheckBox value)
		{
			this.checkBoxMassa = value;
		}

		internal virtual CheckBox GetCheckBoxNote()
		{
			return this.checkBoxNote;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetCheckBoxNote(CheckBox value)
		{
			this.checkBoxNote = value;
		}

		internal virtual CheckBox GetCheckBoxAssembly()
		{
			return this.checkBoxAssembly;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetCheckBoxAssembly(CheckBox value)
		{
			this.checkBoxAssembly = value;
		}

		internal virtual CheckBox GetCheckBoxMail()
		{
			return this.checkBoxMail;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetCheckBoxMail(CheckBox value)
		{
			this.checkBoxMail = value;
		}

		internal virtual LinkLabel GetLinkUnselectAll()
		{
			return this._linkUnselectAll;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetLinkUnselectAll(LinkLabel value)
		{
			// Same detach-then-attach pattern as SetBtnNext, keeping one LinkClicked handler per
			// link label.
			LinkLabelLinkClickedEventHandler value2 = new LinkLabelLinkClickedEventHandler(this.EventHandlerUnselectAll_LinkClicked);
			LinkLabel linkUnselectAll = this._linkUnselectAll;
			if (linkUnselectAll != null)
			{
				linkUnselectAll.LinkClicked -= value2;
			}
			this._linkUnselectAll = value;
			linkUnselectAll = this._linkUnselectAll;
			if (linkUnselectAll != null)
			{
				linkUnselectAll.LinkClicked += value2;
			}
		}

		internal virtual LinkLabel GetLinkSelectAll()
		{
			return this._linkSelectAll;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetLinkSelectAll(LinkLabel value)
		{
			LinkLabelLinkClickedEventHandler value2 = new LinkLabelLinkClickedEventHandler(this.EventHandlerSelectAll_LinkClicked);
			LinkLabel linkSelectAll = this._linkSelectAll;
			if (linkSelectAll != null)
			{
				linkSelectAll.LinkClicked -= value2;
			}
			this._linkSelectAll = value;
			linkSelectAll = this._linkSelectAll;
			if (linkSelectAll != null)
			{
				linkSelectAll.LinkClicked += value2;
			}
		}

		internal virtual Label GetLblInfo()
		{
			return this.lblInfo;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetLblInfo(Label value)
		{
			this.lblInfo = value;
		}

		internal virtual ProgressBar GetProgressBar()
		{
			return this._ProgressBar;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetProgressBar(ProgressBar value)
		{
			this._ProgressBar = value;
		}

		internal virtual Panel GetPnlWithProgressbar()
		{
			return this.pnlWithProgressbar;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetPnlWithProgressbar(Panel value)
		{
			this.pnlWithProgressbar = value;
		}

		internal virtual Label GetLblInfoAboutFiles()
		{
			return this.lblInfoAboutFiles;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetLblInfoAboutFiles(Label value)
		{
			this.lblInfoAboutFiles = value;
		}

		internal virtual Panel GetPnlWithCheckBox()
		{
			return this.pnlWithCheckBox;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetPnlWithCheckBox(Panel value)
		{
			this.pnlWithCheckBox = value;
		}

		/// <summary>
		/// Creates every control through the setters so the link and Next handlers get attached.
		/// The checkbox panel and the progress panel both sit at (0, 41), and the Assembly checkbox
		/// is disabled, unchecked and not auto-checking.
		/// </summary>
		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(ExportForm));
			this.SetPnlTop(new Panel());
			this.SetLblStepDesc(new Label());
			this.SetLblSubStepDesc(new Label());
			this.SetPbGrayTop(new PictureBox());
			this.SetPbWhiteTop(new PictureBox());
			this.SetBtnNext(new Button());
			this.SetPbWhiteBottom(new PictureBox());
			this.SetPbGrayBottom(new PictureBox());
			this.SetBtnCancel(new Button());
			this.SetPnlBottom(new Panel());
			this.SetPnlWithCheckBox(new Panel());
			this.SetLblInfoAboutFiles(new Label());
			this.SetCheckBoxRegistryCreditor(new CheckBox());
			this.SetCheckBoxCurrentRequest(new CheckBox());
			this.SetCheckBoxFinAnaliz(new CheckBox());
			this.SetCheckBoxIncome(new CheckBox());
			this.SetCheckBoxMassa(new CheckBox());
			this.SetCheckBoxNote(new CheckBox());
			this.SetCheckBoxAssembly(new CheckBox());
			this.SetCheckBoxMail(new CheckBox());
			this.SetLinkUnselectAll(new LinkLabel());
			this.SetLinkSelectAll(new LinkLabel());
			this.SetPnlWithProgressbar(new Panel());
			this.SetProgressBar(new ProgressBar());
			this.SetLblInfo(new Label());
			this.GetPnlTop().SuspendLayout();
			((ISupportInitialize)this.GetPbGrayTop()).BeginInit();
			((ISupportInitialize)this.GetPbWhiteTop()).BeginInit();
			((ISupportInitialize)this.GetPbWhiteBottom()).BeginInit();
			((ISupportInitialize)this.GetPbGrayBottom()).BeginInit();
			this.GetPnlBottom().SuspendLayout();
			this.GetPnlWithCheckBox().SuspendLayout();
			this.GetPnlWithProgressbar().SuspendLayout();
			this.SuspendLayout();
			this.GetPnlTop().BackColor = SystemColors.Window;
			this.GetPnlTop().Controls.Add(this.GetLblStepDesc());
			this.GetPnlTop().Controls.Add(this.GetLblSubStepDesc());
			this.GetPnlTop().Controls.Add(this.GetPbGrayTop());
			this.GetPnlTop().Controls.Add(this.GetPbWhiteTop());
			this.GetPnlTop().Dock = DockStyle.Top;
			this.GetPnlTop().Location = new Point(0, 0);
			this.GetPnlTop().Name = StringTable.ly();
			this.GetPnlTop().Size = new Size(501, 42);
			this.GetPnlTop().TabIndex = 4;
			this.GetLblStepDesc().FlatStyle = FlatStyle.System;
			this.GetLblStepDesc().Font = new Font(StringTable.bs(), 8.25f, FontStyle.Bold, GraphicsUnit.Point, 204);
			this.GetLblStepDesc().Location = new Point(23, 7);
			this.GetLblStepDesc().Name = StringTable.BgM();
			this.GetLblStepDesc().Size = new Size(456, 16);
			this.GetLblStepDesc().TabIndex = 5;
			this.GetLblStepDesc().Text = StringTable.BhB();
			this.GetLblStepDesc().UseMnemonic = false;
			this.GetLblSubStepDesc().Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right);
			this.GetLblSubStepDesc().FlatStyle = FlatStyle.System;
			this.GetLblSubStepDesc().Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
			this.GetLblSubStepDesc().Location = new Point(56, 23);
			this.GetLblSubStepDesc().Name = StringTable.Bhb();
			this.GetLblSubStepDesc().Size = new Size(362, 0);
			this.GetLblSubStepDesc().TabIndex = 1;
			this.GetLblSubStepDesc().UseMnemonic = false;
			this.GetPbGrayTop().BackColor = SystemColors.ControlDark;
			this.GetPbGrayTop().Dock = DockStyle.Bottom;
			this.GetPbGrayTop().Location = new Point(0, 40);
			this.GetPbGrayTop().Name = StringTable.Ma();
			this.GetPbGrayTop().Size = new Size(501, 1);
			this.GetPbGrayTop().TabIndex = 3;
			this.GetPbGrayTop().TabStop = false;
			this.GetPbWhiteTop().BackColor = SystemColors.ControlLightLight;
			this.GetPbWhiteTop().Dock = DockStyle.Bottom;
			this.GetPbWhiteTop().Location = new Point(0, 41);
			this.GetPbWhiteTop().Name = StringTable.MB();
			this.GetPbWhiteTop().Size = new Size(501, 1);
			this.GetPbWhiteTop().TabIndex = 2;
			this.GetPbWhiteTop().TabStop = false;
			this.GetBtnNext().Anchor = (AnchorStyles.Top | AnchorStyles.Right);
			this.GetBtnNext().FlatStyle = FlatStyle.System;
			this.GetBtnNext().Image = (Image)resources.GetObject(StringTable.BhC());
			this.GetBtnNext().Location = new Point(245, 12);
			this.GetBtnNext().Name = StringTable.lV();
			this.GetBtnNext().Size = new Size(110, 29);
			this.GetBtnNext().TabIndex = 3;
			this.GetBtnNext().Text = StringTable.lv();
			this.GetPbWhiteBottom().BackColor = SystemColors.ControlLightLight;
			this.GetPbWhiteBottom().Dock = DockStyle.Top;
			this.GetPbWhiteBottom().Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
			this.GetPbWhiteBottom().Location = new Point(0, 1);
			this.GetPbWhiteBottom().Name = StringTable.lx();
			this.GetPbWhiteBottom().Size = new Size(501, 1);
			this.GetPbWhiteBottom().TabIndex = 1;
			this.GetPbWhiteBottom().TabStop = false;
			this.GetPbGrayBottom().BackColor = SystemColors.ControlDark;
			this.GetPbGrayBottom().Dock = DockStyle.Top;
			this.GetPbGrayBottom().Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
			this.GetPbGrayBottom().Location = new Point(0, 0);
			this.GetPbGrayBottom().Name = StringTable.lY();
			this.GetPbGrayBottom().Size = new Size(501, 1);
			this.GetPbGrayBottom().TabIndex = 0;
			this.GetPbGrayBottom().TabStop = false;
			this.GetBtnCancel().Anchor = (AnchorStyles.Top | AnchorStyles.Right);
			this.GetBtnCancel().DialogResult = DialogResult.Cancel;
			this.GetBtnCancel().FlatStyle = FlatStyle.System;
			this.GetBtnCancel().Location = new Point(373, 12);
			this.GetBtnCancel().Name = StringTable.bV();
			this.GetBtnCancel().Size = new Size(110, 29);
			this.GetBtnCancel().TabIndex = 4;
			this.GetBtnCancel().Text = StringTable.CachedString792();
			this.GetPnlBottom().Controls.Add(this.GetBtnNext());
			this.GetPnlBottom().Controls.Add(this.GetPbWhiteBottom());
			this.GetPnlBottom().Controls.Add(this.GetPbGrayBottom());
			this.GetPnlBottom().Controls.Add(this.GetBtnCancel());
			this.GetPnlBottom().Dock = DockStyle.Bottom;
			this.GetPnlBottom().Location = new Point(0, 231);
			this.GetPnlBottom().Name = StringTable.lt();
			this.GetPnlBottom().Size = new Size(501, 58);
			this.GetPnlBottom().TabIndex = 0;
			this.GetPnlWithCheckBox().Controls.Add(this.GetLblInfoAboutFiles());
			this.GetPnlWithCheckBox().Controls.Add(this.GetCheckBoxRegistryCreditor());
			this.GetPnlWithCheckBox().Controls.Add(this.GetCheckBoxCurrentRequest());
			this.GetPnlWithCheckBox().Controls.Add(this.GetCheckBoxFinAnaliz());
			this.GetPnlWithCheckBox().Controls.Add(this.GetCheckBoxIncome());
			this.GetPnlWithCheckBox().Controls.Add(this.GetCheckBoxMassa());
			this.GetPnlWithCheckBox().Controls.Add(this.GetCheckBoxNote());
			this.GetPnlWithCheckBox().Controls.Add(this.GetCheckBoxAssembly());
			this.GetPnlWithCheckBox().Controls.Add(this.GetCheckBoxMail());
			this.GetPnlWithCheckBox().Controls.Add(this.GetLinkUnselectAll());
			this.GetPnlWithCheckBox().Controls.Add(this.GetLinkSelectAll());
			this.GetPnlWithCheckBox().Location = new Point(0, 41);
			this.GetPnlWithCheckBox().Name = StringTable.Bhc();
			this.GetPnlWithCheckBox().Size = new Size(499, 192);
			this.GetPnlWithCheckBox().TabIndex = 17;
			this.GetLblInfoAboutFiles().Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right);
			this.GetLblInfoAboutFiles().AutoSize = true;
			this.GetLblInfoAboutFiles().Font = new Font(StringTable.bs(), 8.25f, FontStyle.Bold, GraphicsUnit.Point, 204);
			this.GetLblInfoAboutFiles().Location = new Point(28, 138);
			this.GetLblInfoAboutFiles().Name = StringTable.BhD();
			this.GetLblInfoAboutFiles().Size = new Size(294, 13);
			this.GetLblInfoAboutFiles().TabIndex = 18;
			this.GetLblInfoAboutFiles().Text = StringTable.Bhd();
			this.GetCheckBoxRegistryCreditor().Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right);
			this.GetCheckBoxRegistryCreditor().Checked = true;
			this.GetCheckBoxRegistryCreditor().CheckState = CheckState.Checked;
			this.GetCheckBoxRegistryCreditor().Location = new Point(31, 14);
			this.GetCheckBoxRegistryCreditor().Name = StringTable.BhE();
			this.GetCheckBoxRegistryCreditor().Size = new Size(177, 32);
			this.GetCheckBoxRegistryCreditor().TabIndex = 2;
			this.GetCheckBoxRegistryCreditor().Text = StringTable.avE();
			this.GetCheckBoxRegistryCreditor().UseVisualStyleBackColor = true;
			this.GetCheckBoxCurrentRequest().Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right);
			this.GetCheckBoxCurrentRequest().Checked = true;
			this.GetCheckBoxCurrentRequest().CheckState = CheckState.Checked;
			this.GetCheckBoxCurrentRequest().Location = new Point(31, 44);
			this.GetCheckBoxCurrentRequest().Name = StringTable.Bhe();
			this.GetCheckBoxCurrentRequest().Size = new Size(177, 32);
			this.GetCheckBoxCurrentRequest().TabIndex = 2;
			this.GetCheckBoxCurrentRequest().Text = StringTable.avD();
			this.GetCheckBoxCurrentRequest().UseVisualStyleBackColor = true;
			this.GetCheckBoxFinAnaliz().Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right);
			this.GetCheckBoxFinAnaliz().Checked = true;
			this.GetCheckBoxFinAnaliz().CheckState = CheckState.Checked;
			this.GetCheckBoxFinAnaliz().Location = new Point(31, 104);
			this.GetCheckBoxFinAnaliz().Name = StringTable.BhF();
			this.GetCheckBoxFinAnaliz().RightToLeft = RightToLeft.No;
			this.GetCheckBoxFinAnaliz().Size = new Size(168, 32);
			this.GetCheckBoxFinAnaliz().TabIndex = 2;
			this.GetCheckBoxFinAnaliz().Text = StringTable.Bhf();
			this.GetCheckBoxFinAnaliz().UseVisualStyleBackColor = true;
			this.GetCheckBoxIncome().Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right);
			this.GetCheckBoxIncome().Checked = true;
			this.GetCheckBoxIncome().CheckState = CheckState.Checked;
			this.GetCheckBoxIncome().Location = new Point(239, 14);
			this.GetCheckBoxIncome().Name = StringTable.BhG();
			this.GetCheckBoxIncome().Size = new Size(225, 32);
			this.GetCheckBoxIncome().TabIndex = 2;
			this.GetCheckBoxIncome().Text = StringTable.aVy();
			this.GetCheckBoxIncome().UseVisualStyleBackColor = true;
			this.GetCheckBoxMassa().Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right);
			this.GetCheckBoxMassa().Checked = true;
			this.GetCheckBoxMassa().CheckState = CheckState.Checked;
			this.GetCheckBoxMassa().Location = new Point(31, 74);
			this.GetCheckBoxMassa().Name = StringTable.Bhg();
			this.GetCheckBoxMassa().Size = new Size(168, 32);
			this.GetCheckBoxMassa().TabIndex = 2;
			this.GetCheckBoxMassa().Text = StringTable.BhH();
			this.GetCheckBoxMassa().UseVisualStyleBackColor = true;
			this.GetCheckBoxNote().Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right);
			this.GetCheckBoxNote().Checked = true;
			this.GetCheckBoxNote().CheckState = CheckState.Checked;
			this.GetCheckBoxNote().Location = new Point(239, 74);
			this.GetCheckBoxNote().Name = StringTable.Bhh();
			this.GetCheckBoxNote().Size = new Size(250, 32);
			this.GetCheckBoxNote().TabIndex = 2;
			this.GetCheckBoxNote().Text = StringTable.BhI();
			this.GetCheckBoxNote().UseVisualStyleBackColor = true;
			this.GetCheckBoxAssembly().Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right);
			this.GetCheckBoxAssembly().AutoCheck = false;
			this.GetCheckBoxAssembly().Enabled = false;
			this.GetCheckBoxAssembly().ForeColor = SystemColors.ButtonShadow;
			this.GetCheckBoxAssembly().Location = new Point(239, 104);
			this.GetCheckBoxAssembly().Name = StringTable.Bhi();
			this.GetCheckBoxAssembly().Size = new Size(179, 32);
			this.GetCheckBoxAssembly().TabIndex = 2;
			this.GetCheckBoxAssembly().Text = StringTable.aKk();
			this.GetCheckBoxAssembly().UseVisualStyleBackColor = false;
			this.GetCheckBoxMail().Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right);
			this.GetCheckBoxMail().Checked = true;
			this.GetCheckBoxMail().CheckState = CheckState.Checked;
			this.GetCheckBoxMail().ForeColor = SystemColors.ControlText;
			this.GetCheckBoxMail().Location = new Point(239, 44);
			this.GetCheckBoxMail().Name = StringTable.BhJ();
			this.GetCheckBoxMail().Size = new Size(179, 32);
			this.GetCheckBoxMail().TabIndex = 2;
			this.GetCheckBoxMail().Text = StringTable.aVz();
			this.GetCheckBoxMail().UseVisualStyleBackColor = true;
			this.GetLinkUnselectAll().Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right);
			this.GetLinkUnselectAll().Location = new Point(152, 160);
			this.GetLinkUnselectAll().Name = StringTable.Bhj();
			this.GetLinkUnselectAll().Size = new Size(75, 32);
			this.GetLinkUnselectAll().TabIndex = 2;
			this.GetLinkUnselectAll().TabStop = true;
			this.GetLinkUnselectAll().Text = StringTable.BhK();
			this.GetLinkSelectAll().Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right);
			this.GetLinkSelectAll().Location = new Point(28, 160);
			this.GetLinkSelectAll().Name = StringTable.Bhk();
			this.GetLinkSelectAll().Size = new Size(118, 32);
			this.GetLinkSelectAll().TabIndex = 1;
			this.GetLinkSelectAll().TabStop = true;
			this.GetLinkSelectAll().Text = StringTable.BhL();
			this.GetPnlWithProgressbar().Controls.Add(this.GetProgressBar());
			this.GetPnlWithProgressbar().Controls.Add(this.GetLblInfo());
			this.GetPnlWithProgressbar().Location = new Point(0, 41);
			this.GetPnlWithProgressbar().Name = StringTable.Bhl();
			this.GetPnlWithProgressbar().Size = new Size(501, 193);
			this.GetPnlWithProgressbar().TabIndex = 17;
			this.GetProgressBar().Location = new Point(12, 109);
			this.GetProgressBar().Name = StringTable.NS();
			this.GetProgressBar().Size = new Size(471, 27);
			this.GetProgressBar().Step = 0;
			this.GetProgressBar().TabIndex = 18;
			this.GetLblInfo().Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right);
			this.GetLblInfo().AutoSize = true;
			this.GetLblInfo().FlatStyle = FlatStyle.System;
			this.GetLblInfo().Location = new Point(20, 82);
			this.GetLblInfo().Margin = new Padding(2, 0, 2, 0);
			this.GetLblInfo().Name = StringTable.CachedString840();
			this.GetLblInfo().Size = new Size(172, 13);
			this.GetLblInfo().TabIndex = 3;
			this.GetLblInfo().Text = StringTable.BhM();
			base.AcceptButton = this.GetBtnNext();
			this.AutoScaleMode = AutoScaleMode.None;
			base.CancelButton = this.GetBtnCancel();
			base.ClientSize = new Size(501, 289);
			base.Controls.Add(this.GetPnlBottom());
			base.Controls.Add(this.GetPnlTop());
			base.Controls.Add(this.GetPnlWithProgressbar());
			base.Controls.Add(this.GetPnlWithCheckBox());
			this.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
			base.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.Icon = (Icon)resources.GetObject(StringTable.Nz());
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			this.Name = StringTable.Bhm();
			base.ShowInTaskbar = false;
			base.StartPosition = FormStartPosition.CenterParent;
			this.Text = StringTable.BhN();
			this.GetPnlTop().ResumeLayout(false);
			((ISupportInitialize)this.GetPbGrayTop()).EndInit();
			((ISupportInitialize)this.GetPbWhiteTop()).EndInit();
			((ISupportInitialize)this.GetPbWhiteBottom()).EndInit();
			((ISupportInitialize)this.GetPbGrayBottom()).EndInit();
			this.GetPnlBottom().ResumeLayout(false);
			this.GetPnlWithCheckBox().ResumeLayout(false);
			this.GetPnlWithCheckBox().PerformLayout();
			this.GetPnlWithProgressbar().ResumeLayout(false);
			this.GetPnlWithProgressbar().PerformLayout();
			this.ResumeLayout(false);
		}

		private void FormTransferData_Load(object sender, EventArgs e)
		{
			// The order here fixes the index meaning that RunExport relies on. Load adds both
			// panels again each time it fires.
			this.panels.Add(this.GetPnlWithCheckBox());
			this.panels.Add(this.GetPnlWithProgressbar());
			foreach (object obj in this.panels)
			{
				Panel panel = (Panel)obj;
				panel.Visible = false;
				panel.Enabled = false;
			}
			// Index 0 is the checkbox panel, so the dialog opens on the selection step.
			Panel panel2 = (Panel)this.panels[0];
			panel2.Visible = true;
			panel2.Enabled = true;
			this.currentStep = 0;
		}

		private void EventHandlerbtnNext_Click(object sender, EventArgs e)
		{
			this.RunExport();
		}

		/// <summary>
		/// Runs for every close, including the Cancel button, and any exception is logged and shown
		/// rather than blocking the close.
		/// </summary>
		private void FormTransferData_Closing(object sender, CancelEventArgs e)
		{
			try
			{
				if (this._documentDataTransfer != null)
				{
					// The progress handler sets Cancel's text to StringTable.bv() only on a Level1
					// or Level4 event, so a different text means the job has not reached either
					// state. In that case it is cancelled and the target file is deleted.
					if (Operators.CompareString(this.GetBtnCancel().Text, StringTable.bv(), false) != 0)
					{
						this._documentDataTransfer.Cancel(this);
						this.DeleteExportFile();
					}
					else
					{
						// Reached when a Level1 or Level4 event has relabelled Cancel.
						this._documentDataTransfer.ReadLastSequence();
					}
				}
			}
			catch (Exception ex)
			{
				this.LOG.Error(ex.Message, ex);
				MessageDisplay.ShowWarning(this, ex.Message);
			}
		}

		/// <summary>
		/// Builds, but does not show, a save dialog whose suggested name combines the cleaned file
		/// name, the folder name and a timestamp.
		/// </summary>
		public static SaveFileDialog BuildSaveDialog(string fileName, string folderName, string title = "Экспорт данных по процедуре")
		{
			SaveFileDialog dialog = new SaveFileDialog();
			// Start 1 and count -1 make Strings.Replace change every occurrence in the name.
			fileName = Strings.Replace(fileName, StringTable.nz(), StringTable.ao(), 1, -1, CompareMethod.Binary);
			DateTime now = DateTime.Now;
			// Month, day, hour and second are padded to two digits, and the minute is not: minute
			// 5 gives "5" while second 5 gives "05".
			string text = string.Format(StringTable.Bhn(), new object[]
			{
				now.Year,
				now.Month.ToString().PadLeft(2, '0'),
				now.Day.ToString().PadLeft(2, '0'),
				now.Hour.ToString().PadLeft(2, '0'),
				now.Minute,
				now.Second.ToString().PadLeft(2, '0')
			});
			dialog.FileName = string.Format(StringTable.BhO(), fileName, folderName, text);
			dialog.DefaultExt = StringTable.BdD();
			dialog.Filter = StringTable.Bho();
			dialog.RestoreDirectory = true;
			dialog.Title = title;

			return dialog;
		}

		/// <summary>
		/// Does nothing if the save dialog is cancelled, so the checkbox step stays usable.
		/// </summary>
		public void RunExport()
		{
			SaveFileDialog saveFileDialog = ExportForm.BuildSaveDialog(this.ZipFileName, this.ZipFileFolder, StringTable.BhP());
			if (saveFileDialog.ShowDialog() == DialogResult.OK)
			{
				this.AbsoluteZipFilePath = saveFileDialog.FileName;
				// If none of the six content boxes is checked, Note is unchecked too, so Note is
				// never exported on its own.
				if (!this.GetCheckBoxMassa().Checked && !this.GetCheckBoxCurrentRequest().Checked && !this.GetCheckBoxFinAnaliz().Checked && !this.GetCheckBoxIncome().Checked && !this.GetCheckBoxRegistryCreditor().Checked && !this.GetCheckBoxMail().Checked)
				{
					this.GetCheckBoxNote().Checked = false;
				}
				foreach (object obj in this.panels)
				{
					Panel panel = (Panel)obj;
					panel.Visible = false;
					panel.Enabled = false;
				}
				// Index 1 is the progress panel and needs Load to have filled the list.
				Panel panel2 = (Panel)this.panels[1];
				panel2.Visible = true;
				panel2.Enabled = true;
				this.currentStep = 1;
				// Hiding Next keeps a second job from being started from this form.
				this.GetBtnNext().Visible = false;
				this.GetLblStepDesc().Text = StringTable.Bhp();
				this.GetLblSubStepDesc().Text = this.stepDescriptions[1];
				try
				{
					// currentStep was just set to 1, so this branch is always taken when reached
					// from here.
					int num = this.currentStep;
					if (num == 1)
					{
						// Seven checkboxes feed the flags, and the Assembly checkbox is not among
						// them.
						ReportFlags documentTypeFlags = XmlTableHelper.CreateFlagSet(this.GetCheckBoxNote().Checked, this.GetCheckBoxCurrentRequest().Checked, this.GetCheckBoxRegistryCreditor().Checked, this.GetCheckBoxFinAnaliz().Checked, this.GetCheckBoxMassa().Checked, this.GetCheckBoxIncome().Checked, this.GetCheckBoxMail().Checked);
						this._documentDataTransfer = new ExportJob(this.requestId, this.templateId, this.userId, this.AbsoluteZipFilePath, this.ExportFileName, documentTypeFlags, DebtorRepository.IsDefaultDebtor(DebtorRepository.LoadDebtorDefault(this.templateId).A[0]));
						// The handler wrapped here is _documentDataTransfer_ProgressChanged, which
						// drives the progress panel.
						this._documentDataTransfer.Progress.A(new ItemHandler(this._documentDataTransfer_ProgressChanged));
						this._documentDataTransfer.GetProcessedCount();
					}
				}
				catch (Exception ex)
				{
					// On failure the form stays on the progress panel with Next hidden.
					// _documentDataTransfer is still set if the failure came after the job was
					// created.
					MessageDisplay.ShowWarning(this, ex.Message);
				}
			}
		}

		/// <summary>
		/// Covers the seven selectable boxes and leaves the disabled Assembly checkbox untouched.
		/// </summary>
		private void EventHandlerSelectAll_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			this.checkBoxCurrentRequest.Checked = true;
			this.checkBoxFinAnaliz.Checked = true;
			this.checkBoxIncome.Checked = true;
			this.checkBoxMassa.Checked = true;
			this.checkBoxNote.Checked = true;
			this.checkBoxRegistryCreditor.Checked = true;
			this.checkBoxMail.Checked = true;
		}

		private void EventHandlerUnselectAll_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			this.checkBoxCurrentRequest.Checked = false;
			this.checkBoxFinAnaliz.Checked = false;
			this.checkBoxIncome.Checked = false;
			this.checkBoxMassa.Checked = false;
			this.checkBoxNote.Checked = false;
			this.checkBoxRegistryCreditor.Checked = false;
			this.checkBoxMail.Checked = false;
		}

		/// <summary>
		/// Requires AbsoluteZipFilePath to be set, because Equals on a null path throws. The
		/// Closing handler calls it only after a job exists, which happens after the path was set.
		/// </summary>
		public void DeleteExportFile()
		{
			if (!this.AbsoluteZipFilePath.Equals(string.Empty))
			{
				File.Delete(this.AbsoluteZipFilePath);
			}
		}

		/// <summary>
		/// Maps job progress onto the bar, and on Level1 or Level4 switches the dialog into its
		/// finished state.
		/// </summary>
		private void _documentDataTransfer_ProgressChanged(object sender, ProgressState e)
		{
			// Raises Index to at least Count before it is used as the bar value.
			if (e.Index < e.Count)
			{
				e.Index = e.Count;
			}
			// Clamps to the bar's Maximum because ProgressBar.Value throws when set beyond it. For
			// example, with Maximum 100 an Index of 130 shows as 100.
			if (e.Index <= this.GetProgressBar().Maximum)
			{
				this.GetProgressBar().Value = e.Index;
			}
			else
			{
				this.GetProgressBar().Value = this.GetProgressBar().Maximum;
			}
			switch (e.Style)
			{
			// Fills the bar, enables Cancel with the StringTable.bv() text that the Closing
			// handler checks, and disables Next.
			case Priority.Level1:
				this.GetProgressBar().Value = this.GetProgressBar().Maximum;
				this.GetLblInfo().Text = StringTable.BhQ();
				this.GetBtnCancel().Enabled = true;
				this.GetBtnCancel().Text = StringTable.bv();
				this.GetBtnNext().Enabled = false;
				// A non-empty Caption is shown to the user as a formatted warning.
				if (!string.IsNullOrEmpty(e.Caption))
				{
					MessageDisplay.ShowWarning(this, string.Format(StringTable.Bhq(), e.Caption));
				}
				break;
			// Same finished state as Level1, with a different info text and no warning.
			case Priority.Level4:
				this.GetProgressBar().Value = this.GetProgressBar().Maximum;
				this.GetLblInfo().Text = StringTable.BhR();
				this.GetBtnCancel().Text = StringTable.bv();
				this.GetBtnCancel().Enabled = true;
				this.GetBtnNext().Enabled = false;
				break;
			}
		}
	}
}
