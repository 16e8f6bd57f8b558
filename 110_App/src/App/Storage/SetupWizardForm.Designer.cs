using System;
using Microsoft.VisualBasic.CompilerServices;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using App.Resources;

namespace App.Storage
{
    public partial class SetupWizardForm
    {

        //Form overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components is object)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        private IContainer components;
        [AccessedThroughProperty("pnlTop")]
        private Panel _TopPanel;

        internal virtual Panel TopPanel
        {
            get
            {
                return _TopPanel;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _TopPanel = value;
            }
        }

        [AccessedThroughProperty("lblStepDesc")]
        private Label _StepDescLabel;

        internal virtual Label StepDescLabel
        {
            get
            {
                return _StepDescLabel;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _StepDescLabel = value;
            }
        }

        [AccessedThroughProperty("lblStepSubDesc")]
        private Label _StepSubDescLabel;

        internal virtual Label StepSubDescLabel
        {
            get
            {
                return _StepSubDescLabel;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _StepSubDescLabel = value;
            }
        }

        [AccessedThroughProperty("pbGrayTop")]
        private PictureBox _GrayTopPictureBox;

        internal virtual PictureBox GrayTopPictureBox
        {
            get
            {
                return _GrayTopPictureBox;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _GrayTopPictureBox = value;
            }
        }

        [AccessedThroughProperty("pbWhiteTop")]
        private PictureBox _WhiteTopPictureBox;

        internal virtual PictureBox WhiteTopPictureBox
        {
            get
            {
                return _WhiteTopPictureBox;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _WhiteTopPictureBox = value;
            }
        }

        [AccessedThroughProperty("pnlPage3")]
        private Panel _Page3Panel;

        internal virtual Panel Page3Panel
        {
            get
            {
                return _Page3Panel;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Page3Panel = value;
            }
        }

        [AccessedThroughProperty("pnlPage1")]
        private Panel _Page1Panel;

        internal virtual Panel Page1Panel
        {
            get
            {
                return _Page1Panel;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Page1Panel = value;
            }
        }

        [AccessedThroughProperty("btnNext")]
        private Button _NextButton;

        internal virtual Button NextButton
        {
            get
            {
                return _NextButton;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = NextButton_Click;
                if (_NextButton != null)
                {
                    _NextButton.Click -= handler;
                }

                _NextButton = value;
                if (_NextButton != null)
                {
                    _NextButton.Click += handler;
                }
            }
        }

        [AccessedThroughProperty("btnBack")]
        private Button _BackButton;

        internal virtual Button BackButton
        {
            get
            {
                return _BackButton;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = BackButton_Click;
                if (_BackButton != null)
                {
                    _BackButton.Click -= handler;
                }

                _BackButton = value;
                if (_BackButton != null)
                {
                    _BackButton.Click += handler;
                }
            }
        }

        [AccessedThroughProperty("pbWhiteBottom")]
        private PictureBox _WhiteBottomPictureBox;

        internal virtual PictureBox WhiteBottomPictureBox
        {
            get
            {
                return _WhiteBottomPictureBox;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _WhiteBottomPictureBox = value;
            }
        }

        [AccessedThroughProperty("pbGrayBottom")]
        private PictureBox _GrayBottomPictureBox;

        internal virtual PictureBox GrayBottomPictureBox
        {
            get
            {
                return _GrayBottomPictureBox;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _GrayBottomPictureBox = value;
            }
        }

        [AccessedThroughProperty("btnCancel")]
        private Button _AbortButton;

        internal virtual Button AbortButton
        {
            get
            {
                return _AbortButton;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _AbortButton = value;
            }
        }

        [AccessedThroughProperty("pnlBottom")]
        private Panel _BottomPanel;

        internal virtual Panel BottomPanel
        {
            get
            {
                return _BottomPanel;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _BottomPanel = value;
            }
        }

        [AccessedThroughProperty("Label5")]
        private Label _Page3DescriptionLabel;

        internal virtual Label Page3DescriptionLabel
        {
            get
            {
                return _Page3DescriptionLabel;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Page3DescriptionLabel = value;
            }
        }

        [AccessedThroughProperty("Label4")]
        private Label _Page3NoteLabel;

        internal virtual Label Page3NoteLabel
        {
            get
            {
                return _Page3NoteLabel;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Page3NoteLabel = value;
            }
        }

        [AccessedThroughProperty("Button1")]
        private Button _BrowseButton;

        internal virtual Button BrowseButton
        {
            get
            {
                return _BrowseButton;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = BrowseButton_Click;
                if (_BrowseButton != null)
                {
                    _BrowseButton.Click -= handler;
                }

                _BrowseButton = value;
                if (_BrowseButton != null)
                {
                    _BrowseButton.Click += handler;
                }
            }
        }

        [AccessedThroughProperty("ProgressBar")]
        private ProgressBar _ImportProgressBar;

        internal virtual ProgressBar ImportProgressBar
        {
            get
            {
                return _ImportProgressBar;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _ImportProgressBar = value;
            }
        }

        [AccessedThroughProperty("LabelInfo")]
        private Label _InfoLabel;

        internal virtual Label InfoLabel
        {
            get
            {
                return _InfoLabel;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _InfoLabel = value;
            }
        }

        [AccessedThroughProperty("Label1")]
        private Label _TitleLabel;

        internal virtual Label TitleLabel
        {
            get
            {
                return _TitleLabel;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _TitleLabel = value;
            }
        }

        [AccessedThroughProperty("PictureBox1")]
        private PictureBox _Option1Icon;

        internal virtual PictureBox Option1Icon
        {
            get
            {
                return _Option1Icon;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Option1Icon = value;
            }
        }

        [AccessedThroughProperty("Label2")]
        private Label _Option1Label;

        internal virtual Label Option1Label
        {
            get
            {
                return _Option1Label;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Option1Label = value;
            }
        }

        [AccessedThroughProperty("Label3")]
        private Label _Option2Label;

        internal virtual Label Option2Label
        {
            get
            {
                return _Option2Label;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Option2Label = value;
            }
        }

        [AccessedThroughProperty("PictureBox2")]
        private PictureBox _Option2Icon;

        internal virtual PictureBox Option2Icon
        {
            get
            {
                return _Option2Icon;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Option2Icon = value;
            }
        }

        [AccessedThroughProperty("OpenExcelFileDialog")]
        private OpenFileDialog _OpenExcelDialog;

        internal virtual OpenFileDialog OpenExcelDialog
        {
            get
            {
                return _OpenExcelDialog;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _OpenExcelDialog = value;
            }
        }

        [AccessedThroughProperty("TextBoxPathExcel")]
        private TextBox _ExcelPathTextBox;

        public virtual TextBox ExcelPathTextBox
        {
            get
            {
                return _ExcelPathTextBox;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _ExcelPathTextBox = value;
            }
        }

        [AccessedThroughProperty("PictureBox3")]
        private PictureBox _Option3Icon;

        internal virtual PictureBox Option3Icon
        {
            get
            {
                return _Option3Icon;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Option3Icon = value;
            }
        }

        [AccessedThroughProperty("Label6")]
        private Label _Option3Label;

        internal virtual Label Option3Label
        {
            get
            {
                return _Option3Label;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Option3Label = value;
            }
        }

        [AccessedThroughProperty("chbSafeMode")]
        private CheckBox _SafeModeCheckBox;

        public virtual CheckBox SafeModeCheckBox
        {
            get
            {
                return _SafeModeCheckBox;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _SafeModeCheckBox = value;
            }
        }

        [AccessedThroughProperty("ImageList1")]
        private ImageList _StatusImageList;

        internal virtual ImageList StatusImageList
        {
            get
            {
                return _StatusImageList;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _StatusImageList = value;
            }
        }
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new Container();
            ResourceManager resources = new ResourceManager(typeof(SetupWizardForm));
            TopPanel = new Panel();
            StepSubDescLabel = new Label();
            StepDescLabel = new Label();
            GrayTopPictureBox = new PictureBox();
            WhiteTopPictureBox = new PictureBox();
            Page3Panel = new Panel();
            Option3Icon = new PictureBox();
            Option3Label = new Label();
            ImportProgressBar = new ProgressBar();
            Option2Icon = new PictureBox();
            Option2Label = new Label();
            Option1Label = new Label();
            Option1Icon = new PictureBox();
            TitleLabel = new Label();
            InfoLabel = new Label();
            Page1Panel = new Panel();
            BrowseButton = new Button();
            Page3NoteLabel = new Label();
            ExcelPathTextBox = new TextBox();
            SafeModeCheckBox = new CheckBox();
            Page3DescriptionLabel = new Label();
            NextButton = new Button();
            BackButton = new Button();
            WhiteBottomPictureBox = new PictureBox();
            GrayBottomPictureBox = new PictureBox();
            AbortButton = new Button();
            BottomPanel = new Panel();
            OpenExcelDialog = new OpenFileDialog();
            StatusImageList = new ImageList(components);
            TopPanel.SuspendLayout();
            Page3Panel.SuspendLayout();
            Page1Panel.SuspendLayout();
            BottomPanel.SuspendLayout();
            SuspendLayout();
            // 
            // TopPanel
            // 
            TopPanel.BackColor = SystemColors.Window;
            TopPanel.Controls.Add(StepSubDescLabel);
            TopPanel.Controls.Add(StepDescLabel);
            TopPanel.Controls.Add(GrayTopPictureBox);
            TopPanel.Controls.Add(WhiteTopPictureBox);
            TopPanel.Dock = DockStyle.Top;
            TopPanel.Location = new Point(0, 0);
            TopPanel.Name = StringTable.ly();
            TopPanel.Size = new Size(604, 60);
            TopPanel.TabIndex = 4;
            // 
            // StepSubDescLabel
            // 
            StepSubDescLabel.FlatStyle = FlatStyle.System;
            StepSubDescLabel.Location = new Point(58, 28);
            StepSubDescLabel.Name = StringTable.Bgl();
            StepSubDescLabel.Size = new Size(518, 28);
            StepSubDescLabel.TabIndex = 6;
            StepSubDescLabel.Text = StringTable.lz();
            StepSubDescLabel.UseMnemonic = false;
            // 
            // StepDescLabel
            // 
            StepDescLabel.FlatStyle = FlatStyle.System;
            StepDescLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Bold, GraphicsUnit.Point, Conversions.ToByte(204));
            StepDescLabel.Location = new Point(29, 12);
            StepDescLabel.Name = StringTable.BgM();
            StepDescLabel.Size = new Size(456, 16);
            StepDescLabel.TabIndex = 5;
            StepDescLabel.Text = StringTable.lz();
            StepDescLabel.UseMnemonic = false;
            // 
            // GrayTopPictureBox
            // 
            GrayTopPictureBox.BackColor = SystemColors.ControlDark;
            GrayTopPictureBox.Dock = DockStyle.Bottom;
            GrayTopPictureBox.Location = new Point(0, 58);
            GrayTopPictureBox.Name = StringTable.Ma();
            GrayTopPictureBox.Size = new Size(604, 1);
            GrayTopPictureBox.TabIndex = 3;
            GrayTopPictureBox.TabStop = false;
            // 
            // WhiteTopPictureBox
            // 
            WhiteTopPictureBox.BackColor = SystemColors.ControlLightLight;
            WhiteTopPictureBox.Dock = DockStyle.Bottom;
            WhiteTopPictureBox.Location = new Point(0, 59);
            WhiteTopPictureBox.Name = StringTable.MB();
            WhiteTopPictureBox.Size = new Size(604, 1);
            WhiteTopPictureBox.TabIndex = 2;
            WhiteTopPictureBox.TabStop = false;
            // 
            // Page3Panel
            // 
            Page3Panel.Controls.Add(Option3Icon);
            Page3Panel.Controls.Add(Option3Label);
            Page3Panel.Controls.Add(ImportProgressBar);
            Page3Panel.Controls.Add(Option2Icon);
            Page3Panel.Controls.Add(Option2Label);
            Page3Panel.Controls.Add(Option1Label);
            Page3Panel.Controls.Add(Option1Icon);
            Page3Panel.Controls.Add(TitleLabel);
            Page3Panel.Controls.Add(InfoLabel);
            Page3Panel.Location = new Point(0, 60);
            Page3Panel.Name = StringTable.Bgm();
            Page3Panel.Size = new Size(605, 228);
            Page3Panel.TabIndex = 7;
            // 
            // Option3Icon
            // 
            Option3Icon.Location = new Point(60, 112);
            Option3Icon.Name = StringTable.BgN();
            Option3Icon.Size = new Size(16, 16);
            Option3Icon.TabIndex = 12;
            Option3Icon.TabStop = false;
            // 
            // Option3Label
            // 
            Option3Label.AutoSize = true;
            Option3Label.Location = new Point(80, 112);
            Option3Label.Name = StringTable.Bgn();
            Option3Label.Size = new Size(158, 17);
            Option3Label.TabIndex = 11;
            Option3Label.Text = StringTable.BgO();
            // 
            // ImportProgressBar
            // 
            ImportProgressBar.Location = new Point(28, 189);
            ImportProgressBar.Name = StringTable.NS();
            ImportProgressBar.Size = new Size(560, 21);
            ImportProgressBar.TabIndex = 3;
            // 
            // Option2Icon
            // 
            Option2Icon.Location = new Point(60, 88);
            Option2Icon.Name = StringTable.Bgo();
            Option2Icon.Size = new Size(16, 16);
            Option2Icon.TabIndex = 10;
            Option2Icon.TabStop = false;
            // 
            // Option2Label
            // 
            Option2Label.AutoSize = true;
            Option2Label.Location = new Point(80, 88);
            Option2Label.Name = StringTable.CachedString842();
            Option2Label.TabIndex = 9;
            Option2Label.Text = StringTable.BgP();
            // 
            // Option1Label
            // 
            Option1Label.AutoSize = true;
            Option1Label.Location = new Point(80, 64);
            Option1Label.Name = StringTable.CachedString854();
            Option1Label.Size = new Size(156, 17);
            Option1Label.TabIndex = 8;
            Option1Label.Text = StringTable.Bgp();
            // 
            // Option1Icon
            // 
            Option1Icon.Location = new Point(60, 64);
            Option1Icon.Name = StringTable.Mc();
            Option1Icon.Size = new Size(16, 16);
            Option1Icon.TabIndex = 7;
            Option1Icon.TabStop = false;
            // 
            // TitleLabel
            // 
            TitleLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Bold, GraphicsUnit.Point, Conversions.ToByte(204));
            TitleLabel.Location = new Point(28, 36);
            TitleLabel.Name = StringTable.CachedString861();
            TitleLabel.Size = new Size(336, 23);
            TitleLabel.TabIndex = 6;
            TitleLabel.Text = StringTable.BgQ();
            // 
            // InfoLabel
            // 
            InfoLabel.Location = new Point(28, 168);
            InfoLabel.Name = StringTable.Ns();
            InfoLabel.Size = new Size(560, 16);
            InfoLabel.TabIndex = 5;
            // 
            // Page1Panel
            // 
            Page1Panel.Controls.Add(BrowseButton);
            Page1Panel.Controls.Add(Page3NoteLabel);
            Page1Panel.Controls.Add(ExcelPathTextBox);
            Page1Panel.Controls.Add(SafeModeCheckBox);
            Page1Panel.Controls.Add(Page3DescriptionLabel);
            Page1Panel.Location = new Point(0, 60);
            Page1Panel.Name = StringTable.Bgq();
            Page1Panel.Size = new Size(605, 228);
            Page1Panel.TabIndex = 8;
            Page1Panel.Visible = false;
            // 
            // BrowseButton
            // 
            BrowseButton.FlatStyle = FlatStyle.System;
            BrowseButton.Location = new Point(488, 152);
            BrowseButton.Name = StringTable.BgR();
            BrowseButton.TabIndex = 12;
            BrowseButton.Text = StringTable.Bgr();
            // 
            // Page3NoteLabel
            // 
            Page3NoteLabel.AutoSize = true;
            Page3NoteLabel.Location = new Point(32, 128);
            Page3NoteLabel.Name = StringTable.BgS();
            Page3NoteLabel.Size = new Size(282, 17);
            Page3NoteLabel.TabIndex = 11;
            Page3NoteLabel.Text = StringTable.Bgs();
            // 
            // ExcelPathTextBox
            // 
            ExcelPathTextBox.Location = new Point(32, 152);
            ExcelPathTextBox.Name = StringTable.BgT();
            ExcelPathTextBox.Size = new Size(448, 21);
            ExcelPathTextBox.TabIndex = 10;
            ExcelPathTextBox.Text = StringTable.ao();
            // 
            // SafeModeCheckBox
            // 
            SafeModeCheckBox.Checked = true;
            SafeModeCheckBox.CheckState = CheckState.Checked;
            SafeModeCheckBox.FlatStyle = FlatStyle.System;
            SafeModeCheckBox.Location = new Point(32, 88);
            SafeModeCheckBox.Name = StringTable.Bgt();
            SafeModeCheckBox.Size = new Size(400, 20);
            SafeModeCheckBox.TabIndex = 9;
            SafeModeCheckBox.Text = StringTable.BgU();
            // 
            // Page3DescriptionLabel
            // 
            Page3DescriptionLabel.FlatStyle = FlatStyle.System;
            Page3DescriptionLabel.Location = new Point(32, 40);
            Page3DescriptionLabel.Name = StringTable.Bgu();
            Page3DescriptionLabel.Size = new Size(528, 32);
            Page3DescriptionLabel.TabIndex = 8;
            Page3DescriptionLabel.Text = StringTable.BgV();
            // 
            // NextButton
            // 
            NextButton.FlatStyle = FlatStyle.System;
            NextButton.Location = new Point(394, 16);
            NextButton.Name = StringTable.lV();
            NextButton.Size = new Size(91, 23);
            NextButton.TabIndex = 3;
            NextButton.Text = StringTable.lv();
            // 
            // BackButton
            // 
            BackButton.FlatStyle = FlatStyle.System;
            BackButton.Location = new Point(302, 16);
            BackButton.Name = StringTable.lW();
            BackButton.Size = new Size(92, 23);
            BackButton.TabIndex = 2;
            BackButton.Text = StringTable.lw();
            // 
            // WhiteBottomPictureBox
            // 
            WhiteBottomPictureBox.BackColor = SystemColors.ControlLightLight;
            WhiteBottomPictureBox.Dock = DockStyle.Top;
            WhiteBottomPictureBox.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, Conversions.ToByte(204));
            WhiteBottomPictureBox.Location = new Point(0, 1);
            WhiteBottomPictureBox.Name = StringTable.lx();
            WhiteBottomPictureBox.Size = new Size(604, 1);
            WhiteBottomPictureBox.TabIndex = 1;
            WhiteBottomPictureBox.TabStop = false;
            // 
            // GrayBottomPictureBox
            // 
            GrayBottomPictureBox.BackColor = SystemColors.ControlDark;
            GrayBottomPictureBox.Dock = DockStyle.Top;
            GrayBottomPictureBox.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, Conversions.ToByte(204));
            GrayBottomPictureBox.Location = new Point(0, 0);
            GrayBottomPictureBox.Name = StringTable.lY();
            GrayBottomPictureBox.Size = new Size(604, 1);
            GrayBottomPictureBox.TabIndex = 0;
            GrayBottomPictureBox.TabStop = false;
            // 
            // AbortButton
            // 
            AbortButton.DialogResult = DialogResult.Cancel;
            AbortButton.FlatStyle = FlatStyle.System;
            AbortButton.Location = new Point(499, 16);
            AbortButton.Name = StringTable.bV();
            AbortButton.Size = new Size(91, 23);
            AbortButton.TabIndex = 4;
            AbortButton.Text = StringTable.CachedString792();
            // 
            // BottomPanel
            // 
            BottomPanel.Controls.Add(NextButton);
            BottomPanel.Controls.Add(BackButton);
            BottomPanel.Controls.Add(WhiteBottomPictureBox);
            BottomPanel.Controls.Add(GrayBottomPictureBox);
            BottomPanel.Controls.Add(AbortButton);
            BottomPanel.Dock = DockStyle.Bottom;
            BottomPanel.Location = new Point(0, 292);
            BottomPanel.Name = StringTable.lt();
            BottomPanel.Size = new Size(604, 48);
            BottomPanel.TabIndex = 0;
            // 
            // OpenExcelDialog
            // 
            OpenExcelDialog.Filter = StringTable.Bgv();
            // 
            // StatusImageList
            // 
            StatusImageList.ImageSize = new Size(16, 16);
            StatusImageList.ImageStream = (ImageListStreamer)resources.GetObject(StringTable.BgW());
            StatusImageList.TransparentColor = Color.Transparent;
            // 
            // SetupWizardForm
            // 
            AcceptButton = NextButton;
            AutoScaleBaseSize = new Size(5, 14);
            CancelButton = AbortButton;
            ClientSize = new Size(604, 340);
            Controls.Add(BottomPanel);
            Controls.Add(TopPanel);
            Controls.Add(Page3Panel);
            Controls.Add(Page1Panel);
            Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, Conversions.ToByte(204));
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = StringTable.Bgw();
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = StringTable.BgK();
            TopPanel.ResumeLayout(false);
            Page3Panel.ResumeLayout(false);
            Page1Panel.ResumeLayout(false);
            BottomPanel.ResumeLayout(false);
            ResumeLayout(false);

        }
    }
}
