/*
 * Two modal WinForms dialogs. The first is a yes/no confirmation that shows a question icon next
 * to a message and widens itself when the message is too long for one line. The second reports an
 * exception. It shows the message and the inner exception's message, plus a collapsible read-only
 * details box that it fills when the form loads, writes to the error log and beeps. Its result is
 * OK or Cancel, depending on a check box. In both dialogs, controls are stored through
 * synchronized setters that unhook event handlers from the old control and hook them onto the new
 * one. That is why InitializeComponent creates controls through the setters rather than by
 * assigning the fields.
 */
namespace AmaCore {
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using Microsoft.VisualBasic.CompilerServices;
    using App.Resources;

    [Microsoft.VisualBasic.CompilerServices.DesignerGenerated, ComVisible(true)]
    public class ConfirmDialog : Form
    {
        private System.ComponentModel.IContainer components;
        private Button yesButton;
        private Button noButton;
        private ToolTip toolTip;
        private Panel buttonPanel;
        private Panel iconTextPanel;
        private Label messageLabel;
        private PictureBox iconBox;

        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            // The finally block makes sure the base form is disposed even if disposing the
            // components container throws.
            try
            {
                if (disposing && (this.components != null))
                {
                    this.components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// The icon box is not created here. The constructor must call SetIconBox first; otherwise
        /// GetIconBox returns null and the ISupportInitialize cast below throws
        /// NullReferenceException. Layout is suspended on both panels and the form, then resumed at
        /// the end, so the many size and dock changes are laid out once.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConfirmDialog));
            this.SetYesButton(new Button());
            this.SetNoButton(new Button());
            this.SetButtonPanel(new Panel());
            this.SetIconTextPanel(new Panel());
            this.SetMessageLabel(new Label());
            ((System.ComponentModel.ISupportInitialize)(this.GetIconBox())).BeginInit();
            this.GetButtonPanel().SuspendLayout();
            this.GetIconTextPanel().SuspendLayout();
            this.SuspendLayout();
            this.GetIconBox().BackColor = System.Drawing.SystemColors.Window;
            this.GetIconBox().BackgroundImageLayout = ImageLayout.Center;
            this.GetIconBox().Dock = DockStyle.Fill;
            this.GetIconBox().InitialImage = null;
            this.GetIconBox().Location = new System.Drawing.Point(0, 0);
            this.GetIconBox().Name = StringTable.Mc();
            this.GetIconBox().Size = new System.Drawing.Size(50, 93);
            this.GetIconBox().SizeMode = PictureBoxSizeMode.StretchImage;
            this.GetIconBox().TabIndex = 1;
            this.GetIconBox().TabStop = false;
            this.GetYesButton().FlatStyle = FlatStyle.System;
            this.GetYesButton().Location = new System.Drawing.Point(198, 10);
            this.GetYesButton().Name = StringTable.NH();
            this.GetYesButton().Size = new System.Drawing.Size(89, 26);
            this.GetYesButton().TabIndex = 0;
            this.GetYesButton().Text = StringTable.lf();
            this.GetYesButton().UseVisualStyleBackColor = true;
            this.GetNoButton().DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.GetNoButton().FlatStyle = FlatStyle.System;
            this.GetNoButton().Location = new System.Drawing.Point(300, 10);
            this.GetNoButton().Name = StringTable.Ng();
            this.GetNoButton().Size = new System.Drawing.Size(89, 26);
            this.GetNoButton().TabIndex = 1;
            this.GetNoButton().Text = StringTable.le();
            this.GetNoButton().UseVisualStyleBackColor = true;
            this.GetButtonPanel().Controls.Add(this.GetNoButton());
            this.GetButtonPanel().Controls.Add(this.GetYesButton());
            this.GetButtonPanel().Dock = DockStyle.Bottom;
            this.GetButtonPanel().Font = new System.Drawing.Font(StringTable.NK(), 8.6f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0xcc);
            this.GetButtonPanel().Location = new System.Drawing.Point(0, 93);
            this.GetButtonPanel().Name = StringTable.Nk();
            this.GetButtonPanel().Size = new System.Drawing.Size(397, 48);
            this.GetButtonPanel().TabIndex = 3;
            this.GetIconTextPanel().BackgroundImage = (System.Drawing.Image)resources.GetObject(StringTable.NL());
            this.GetIconTextPanel().Controls.Add(this.GetIconBox());
            this.GetIconTextPanel().Controls.Add(this.GetMessageLabel());
            this.GetIconTextPanel().Dock = DockStyle.Fill;
            this.GetIconTextPanel().Location = new System.Drawing.Point(0, 0);
            this.GetIconTextPanel().Name = StringTable.Nl();
            this.GetIconTextPanel().Width = 397; this.GetIconTextPanel().TabIndex = 4;
            this.GetIconTextPanel().AutoSize = true;
            this.GetMessageLabel().BackColor = System.Drawing.SystemColors.Window;
            this.GetMessageLabel().Dock = DockStyle.Right;
            this.GetMessageLabel().Font = new System.Drawing.Font(StringTable.NK(), 9f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0xcc);
            this.GetMessageLabel().Location = new System.Drawing.Point(80, 0);
            this.GetMessageLabel().Name = StringTable.NM();
            this.GetMessageLabel().Height = this.GetMessageLabel().PreferredHeight; this.GetMessageLabel().Width = 335; this.GetMessageLabel().TabIndex = 0;
            this.GetMessageLabel().TextAlign = ContentAlignment.MiddleLeft;
            AcceptButton = this.GetYesButton();
            this.AccessibleRole = AccessibleRole.Alert;
            this.AllowDrop = true;
            AutoSize = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackgroundImageLayout = ImageLayout.Center;
            CancelButton = this.GetNoButton();
            Size = new System.Drawing.Size(416, 173);
            ControlBox = false;
            this.Controls.Add(this.GetIconTextPanel());
            this.Controls.Add(this.GetButtonPanel());
            this.Font = new System.Drawing.Font(StringTable.NK(), 9.5f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0xcc);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            SizeGripStyle = SizeGripStyle.Hide;
            StartPosition = FormStartPosition.CenterParent;
            ((System.ComponentModel.ISupportInitialize)(this.GetIconBox())).EndInit();
            this.GetButtonPanel().ResumeLayout(false);
            this.GetIconTextPanel().ResumeLayout(false);
            this.ResumeLayout(false);
            this.ResizeRedraw = true;
        }

        /// <summary>
        /// The handler is rebuilt on each call, but delegates with the same target and method
        /// compare equal. So the -= on the previous button removes the handler attached earlier,
        /// and only the current button raises YesButton_Click.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
        internal virtual void SetYesButton(Button value)
        {
            EventHandler handler = new EventHandler(this.YesButton_Click);
            Button button = this.yesButton;
            if (button != null)
            {
                button.Click -= handler;
            }
            this.yesButton = value;
            button = this.yesButton;
            if (button != null)
            {
                button.Click += handler;
            }
        }

        [DebuggerNonUserCode]
        internal virtual Button GetYesButton()
        {
            return this.yesButton;
        }

        /// <summary>
        /// This follows the same swap pattern as SetYesButton. The designer gives this button
        /// DialogResult.Cancel, and it is also the CancelButton, so Esc clicks it. The Click
        /// handler then sets DialogResult to No.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
        internal virtual void SetNoButton(Button value)
        {
            EventHandler handler = new EventHandler(this.NoButton_Click);
            Button button = this.noButton;
            if (button != null)
            {
                button.Click -= handler;
            }
            this.noButton = value;
            button = this.noButton;
            if (button != null)
            {
                button.Click += handler;
            }
        }

        [DebuggerNonUserCode]
        internal virtual Button GetNoButton()
        {
            return this.noButton;
        }

        [DebuggerNonUserCode, MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetToolTip(ToolTip value)
        {
            this.toolTip = value;
        }

        [DebuggerNonUserCode]
        internal virtual ToolTip GetToolTip()
        {
            return this.toolTip;
        }

        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
        internal virtual void SetButtonPanel(Panel value)
        {
            this.buttonPanel = value;
        }

        [DebuggerNonUserCode]
        internal virtual Panel GetButtonPanel()
        {
            return this.buttonPanel;
        }

        [DebuggerNonUserCode, MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetIconTextPanel(Panel value)
        {
            this.iconTextPanel = value;
        }

        [DebuggerNonUserCode]
        internal virtual Panel GetIconTextPanel()
        {
            return this.iconTextPanel;
        }

        [DebuggerNonUserCode, MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetMessageLabel(Label value)
        {
            this.messageLabel = value;
        }

        [DebuggerNonUserCode]
        internal virtual Label GetMessageLabel()
        {
            return this.messageLabel;
        }

        [DebuggerNonUserCode]
        internal virtual PictureBox GetIconBox()
        {
            return this.iconBox;
        }

        /// <summary>
        /// Hooking Paint here means the question icon is redrawn over the picture box on every
        /// repaint, whatever image the box holds.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
        internal virtual void SetIconBox(PictureBox value)
        {
            PaintEventHandler handler = new PaintEventHandler(this.IconBox_Paint);
            PictureBox box = this.iconBox;
            if (box != null)
            {
                box.Paint -= handler;
            }
            this.iconBox = value;
            box = this.iconBox;
            if (box != null)
            {
                box.Paint += handler;
            }
        }

        /// <summary>
        /// ExtraInfo becomes the window caption and MessageText the label text. SetIconBox must run
        /// before InitializeComponent, because InitializeComponent configures the icon box without
        /// creating it.
        /// </summary>
        [DebuggerNonUserCode]
        public ConfirmDialog(string ExtraInfo, string MessageText)
        {
            this.SetIconBox(new PictureBox());
            this.InitializeComponent();
            this.GetMessageLabel().Text = MessageText;
            Text = ExtraInfo;
            // The text is measured as a single unwrapped line. If it is at least as wide as the
            // label (335 at design size), the dialog is widened. For example, with the panel 397
            // wide, the label becomes round(357.3) = 357 with 30 pixels of right padding, and the
            // form becomes round(436.7) = 437. The height becomes the panel height plus 1.2 times
            // the text height wrapped at 357. A wrapped height of 40 adds 48.
            Graphics graphics = this.GetMessageLabel().CreateGraphics();
            if (Conversions.ToInteger(Math.Round((double)graphics.MeasureString(this.GetMessageLabel().Text, this.GetMessageLabel().Font).Width)) >= this.GetMessageLabel().Width)
            {
                this.GetMessageLabel().Padding = new Padding(0, 0, 30, 0);
                this.GetMessageLabel().Width = Conversions.ToInteger(Math.Round((double)(this.GetIconTextPanel().Width * 0.9)));
                this.Width = Conversions.ToInteger(Math.Round((double)(this.GetIconTextPanel().Width * 1.1)));
                this.Height = this.GetIconTextPanel().Height + Conversions.ToInteger(Math.Round((double)(graphics.MeasureString(this.GetMessageLabel().Text, this.GetMessageLabel().Font, this.GetMessageLabel().Width).Height * 1.2)));
                AutoSize = true;
            }
            // The scaling mode is switched to DPI only after the sizes above have been computed in
            // the designer's font-based units.
            this.AutoScaleDimensions = new System.Drawing.SizeF(8f, 16f);
            this.AutoScaleMode = AutoScaleMode.Dpi;
        }

        /// <summary>
        /// The system question icon is drawn unstretched at (23, 26) in a 40 by 40 rectangle, on
        /// top of the box's background.
        /// </summary>
        private void IconBox_Paint(object sender, PaintEventArgs e)
        {
            e.Graphics.DrawIconUnstretched(SystemIcons.Question, new Rectangle(new Point(0x17, 0x1a), new Size(40, 40)));
        }

        /// <summary>
        /// Setting DialogResult on a form shown modally closes it, and the caller receives Yes.
        /// </summary>
        private void YesButton_Click(object sender, EventArgs e)
        {
            this.DialogResult = System.Windows.Forms.DialogResult.Yes;
        }

        private void NoButton_Click(object sender, EventArgs e)
        {
            this.DialogResult = System.Windows.Forms.DialogResult.No;
        }
    }
}

namespace AmaCore
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using log4net;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using System.Resources;
    using System.Windows.Forms;
    using App.Resources;

    [ComVisible(true)]
    public class ExceptionDialog : Form
    {
        private System.ComponentModel.IContainer components;
        private Button closeButton;
        private Label titleLabel;
        private Label messageLabel;
        private Panel mainPanel;
        private CheckBox detailsCheckBox;
        private Panel detailPanel;
        private System.Windows.Forms.TextBox detailTextBox;
        private PictureBox iconBox;
        private Label innerMessageLabel;
        private CheckBox sendErrorCheckBox;
        /// <summary>
        /// There is one logger for the type, shared by all instances. ExceptionDialog_Load uses it
        /// to write the full details text.
        /// </summary>
        private static ILog log = LogManager.GetLogger(typeof(ExceptionDialog));
        /// <summary>
        /// This field and message are set only by the two-argument constructor and read in
        /// ExceptionDialog_Load. That handler reads exception.InnerException directly, so the form
        /// expects that constructor to have run.
        /// </summary>
        private Exception exception;
        private string message;

        [DebuggerNonUserCode]
        public ExceptionDialog()
        {
            // Load is hooked before the controls exist, but it does not fire until the form is
            // shown. By then both the controls and the fields are in place.
            base.Load += new EventHandler(this.ExceptionDialog_Load);
            this.InitializeComponent();
        }

        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        [DebuggerNonUserCode]
        internal virtual Button GetCloseButton()
        {
            return this.closeButton;
        }

        /// <summary>
        /// A click on the close button always goes through CloseDialog, which chooses the result
        /// from the send-error check box.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
        internal virtual void SetCloseButton(Button value)
        {
            EventHandler handler = (sender, e) => this.CloseDialog();
            Button button = this.closeButton;
            if (button != null)
            {
                button.Click -= handler;
            }
            this.closeButton = value;
            button = this.closeButton;
            if (button != null)
            {
                button.Click += handler;
            }
        }

        [DebuggerNonUserCode]
        internal virtual Label GetTitleLabel()
        {
            return this.titleLabel;
        }

        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
        internal virtual void SetTitleLabel(Label value)
        {
            this.titleLabel = value;
        }

        [DebuggerNonUserCode]
        internal virtual Label GetMessageLabel()
        {
            return this.messageLabel;
        }

        [DebuggerNonUserCode, MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetMessageLabel(Label value)
        {
            this.messageLabel = value;
        }

        [DebuggerNonUserCode]
        internal virtual Panel GetMainPanel()
        {
            return this.mainPanel;
        }

        [DebuggerNonUserCode, MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetMainPanel(Panel value)
        {
            this.mainPanel = value;
        }

        /// <summary>
        /// The details toggle is the only control here whose event is hooked through a setter. Its
        /// CheckedChanged event grows or shrinks the form to show or hide the details panel.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
        internal virtual void SetDetailsCheckBox(CheckBox value)
        {
            EventHandler handler = new EventHandler(this.DetailsCheckBox_CheckedChanged);
            CheckBox box = this.detailsCheckBox;
            if (box != null)
            {
                box.CheckedChanged -= handler;
            }
            this.detailsCheckBox = value;
            box = this.detailsCheckBox;
            if (box != null)
            {
                box.CheckedChanged += handler;
            }
        }

        [DebuggerNonUserCode]
        internal virtual CheckBox GetDetailsCheckBox()
        {
            return this.detailsCheckBox;
        }

        [DebuggerNonUserCode, MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetDetailPanel(Panel value)
        {
            this.detailPanel = value;
        }

        [DebuggerNonUserCode]
        internal virtual Panel GetDetailPanel()
        {
            return this.detailPanel;
        }

        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
        internal virtual void SetDetailTextBox(TextBox value)
        {
            this.detailTextBox = value;
        }

        [DebuggerNonUserCode]
        internal virtual TextBox GetDetailTextBox()
        {
            return this.detailTextBox;
        }

        [DebuggerNonUserCode, MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetIconBox(PictureBox value)
        {
            this.iconBox = value;
        }

        [DebuggerNonUserCode]
        internal virtual PictureBox GetIconBox()
        {
            return this.iconBox;
        }

        [DebuggerNonUserCode, MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetInnerMessageLabel(Label value)
        {
            this.innerMessageLabel = value;
        }

        [DebuggerNonUserCode]
        internal virtual Label GetInnerMessageLabel()
        {
            return this.innerMessageLabel;
        }

        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
        internal virtual void SetSendErrorCheckBox(CheckBox value)
        {
            this.sendErrorCheckBox = value;
        }

        [DebuggerNonUserCode]
        internal virtual CheckBox GetSendErrorCheckBox()
        {
            return this.sendErrorCheckBox;
        }

        /// <summary>
        /// The icon image comes from the resources attached to this type. The main panel is docked
        /// to the top at 128 high, and the details panel fills the rest. The send-error box starts
        /// checked, so closing returns OK unless the user clears it.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            ResourceManager resources = new ResourceManager(typeof(ExceptionDialog));
            this.SetMainPanel(new Panel());
            this.SetInnerMessageLabel(new Label());
            this.SetIconBox(new PictureBox());
            this.SetMessageLabel(new Label());
            this.SetDetailsCheckBox(new CheckBox());
            this.SetTitleLabel(new Label());
            this.SetCloseButton(new Button());
            this.SetDetailPanel(new Panel());
            this.SetDetailTextBox(new System.Windows.Forms.TextBox());
            this.SetSendErrorCheckBox(new CheckBox());
            this.GetMainPanel().SuspendLayout();
            this.GetDetailPanel().SuspendLayout();
            base.SuspendLayout();
            this.GetMainPanel().Controls.Add(this.GetInnerMessageLabel());
            this.GetMainPanel().Controls.Add(this.GetIconBox());
            this.GetMainPanel().Controls.Add(this.GetMessageLabel());
            this.GetMainPanel().Controls.Add(this.GetDetailsCheckBox());
            this.GetMainPanel().Controls.Add(this.GetTitleLabel());
            this.GetMainPanel().Controls.Add(this.GetCloseButton());
            this.GetMainPanel().Controls.Add(this.GetSendErrorCheckBox());
            this.GetMainPanel().Dock = DockStyle.Top;
            this.GetMainPanel().Location = new System.Drawing.Point(8, 8);
            this.GetMainPanel().Name = StringTable.Ml();
            this.GetMainPanel().Size = new System.Drawing.Size(550, 128);
            this.GetMainPanel().TabIndex = 0;
            this.GetInnerMessageLabel().BackColor = SystemColors.Control;
            this.GetInnerMessageLabel().Location = new System.Drawing.Point(0x48, 0x38);
            this.GetInnerMessageLabel().Name = StringTable.MM();
            this.GetInnerMessageLabel().Size = new System.Drawing.Size(470, 0x24);
            this.GetInnerMessageLabel().TabIndex = 5;
            this.GetInnerMessageLabel().UseMnemonic = false;
            this.GetIconBox().Image = (System.Drawing.Image)resources.GetObject(StringTable.MC());
            this.GetIconBox().Location = new System.Drawing.Point(10, 8);
            this.GetIconBox().Name = StringTable.Mc();
            this.GetIconBox().Size = new System.Drawing.Size(0x26, 0x20);
            this.GetIconBox().TabIndex = 4;
            this.GetIconBox().TabStop = false;
            this.GetMessageLabel().Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0xcc);
            this.GetMessageLabel().Location = new System.Drawing.Point(0x48, 0x18);
            this.GetMessageLabel().Name = StringTable.Mm();
            this.GetMessageLabel().Size = new System.Drawing.Size(470, 0x20);
            this.GetMessageLabel().TabIndex = 3;
            this.GetMessageLabel().Text = StringTable.MN();
            this.GetMessageLabel().UseMnemonic = false;
            this.GetDetailsCheckBox().Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            this.GetDetailsCheckBox().Appearance = System.Windows.Forms.Appearance.Button;
            this.GetDetailsCheckBox().FlatStyle = FlatStyle.System;
            this.GetDetailsCheckBox().Location = new System.Drawing.Point(0, 0x60);
            this.GetDetailsCheckBox().Name = StringTable.Mn();
            this.GetDetailsCheckBox().Size = new System.Drawing.Size(120, 0x18);
            this.GetDetailsCheckBox().TabIndex = 2;
            this.GetDetailsCheckBox().Text = StringTable.MO();
            this.GetDetailsCheckBox().TextAlign = ContentAlignment.MiddleCenter;
            this.GetTitleLabel().AutoSize = true;
            this.GetTitleLabel().FlatStyle = FlatStyle.System;
            this.GetTitleLabel().Location = new System.Drawing.Point(0x48, 4);
            this.GetTitleLabel().Name = StringTable.CachedString861();
            this.GetTitleLabel().Size = new System.Drawing.Size(0xb1, 0x11);
            this.GetTitleLabel().TabIndex = 1;
            this.GetTitleLabel().Text = StringTable.Mo();
            this.GetCloseButton().Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            this.GetCloseButton().FlatStyle = FlatStyle.System;
            this.GetCloseButton().Location = new System.Drawing.Point(0x1ab, 0x60);
            this.GetCloseButton().Name = StringTable.CachedString793();
            this.GetCloseButton().Size = new System.Drawing.Size(120, 0x17);
            this.GetCloseButton().TabIndex = 0;
            this.GetCloseButton().Text = StringTable.MP();
            this.GetSendErrorCheckBox().Text = StringTable.Nm();
            this.GetSendErrorCheckBox().Location = new System.Drawing.Point(200, 96);
            this.GetSendErrorCheckBox().Checked = true;
            this.GetSendErrorCheckBox().Size = new System.Drawing.Size(300, 23);
            this.GetDetailPanel().Controls.Add(this.GetDetailTextBox());
            this.GetDetailPanel().Dock = DockStyle.Fill;
            this.GetDetailPanel().DockPadding.Bottom = 8;
            this.GetDetailPanel().DockPadding.Top = 8;
            this.GetDetailPanel().Location = new System.Drawing.Point(8, 0x88);
            this.GetDetailPanel().Name = StringTable.Mp();
            this.GetDetailPanel().Size = new System.Drawing.Size(550, 0x11b);
            this.GetDetailPanel().TabIndex = 1;
            this.GetDetailTextBox().Dock = DockStyle.Fill;
            this.GetDetailTextBox().Location = new System.Drawing.Point(0, 8);
            this.GetDetailTextBox().Multiline = true;
            this.GetDetailTextBox().Name = StringTable.MQ();
            this.GetDetailTextBox().ReadOnly = true;
            this.GetDetailTextBox().ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.GetDetailTextBox().Size = new System.Drawing.Size(550, 0x10b);
            this.GetDetailTextBox().TabIndex = 1;
            this.GetDetailTextBox().Text = StringTable.ao();
            this.GetDetailTextBox().WordWrap = false;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
            base.ClientSize = new System.Drawing.Size(0x23a, 0x1ab);
            base.Controls.Add(this.GetDetailPanel());
            base.Controls.Add(this.GetMainPanel());
            base.DockPadding.All = 8;
            this.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0xcc);
            base.FormBorderStyle = FormBorderStyle.FixedDialog;
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = StringTable.Mr();
            base.ShowInTaskbar = false;
            base.StartPosition = FormStartPosition.CenterScreen;
            this.Text = StringTable.MS();
            this.GetMainPanel().ResumeLayout(false);
            this.GetDetailPanel().ResumeLayout(false);
            base.ResumeLayout(false);
        }

        /// <summary>
        /// The caption is a fixed prefix followed by the application's product name.
        /// </summary>
        [DebuggerStepThrough]
        public ExceptionDialog(string message, Exception exception)
            : this()
        {
            this.message = message;
            this.exception = exception;
            this.Text = StringTable.NN() + Application.ProductName;
            // This collapses the form so that only the 8-pixel padding and the main panel are
            // visible. With design sizes, the client height is 427 and the main panel is 128. The
            // form shrinks by 427 - 8 - 128 = 291, leaving a client height of 136 and hiding the
            // details panel.
            this.Height -= base.ClientSize.Height - 8 - this.GetMainPanel().Height;
        }

        /// <summary>
        /// IIf evaluates both branches and returns an object, which is converted to an integer and
        /// then cast back to DialogResult. The result is OK when the send-error box is checked and
        /// Cancel otherwise. Close is called after setting the result.
        /// </summary>
        private void CloseDialog()
        {
            this.DialogResult = (DialogResult)Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(Interaction.IIf(((bool)this.GetSendErrorCheckBox().Checked), DialogResult.OK, DialogResult.Cancel));
            this.Close();
        }

        /// <summary>
        /// The details text is appended to the text that InitializeComponent set. The order is: the
        /// current local time, the exception's full ToString (which includes the stack trace), the
        /// product name and version, the OS version, and the runtime version. All but the last are
        /// followed by the same separator string.
        /// </summary>
        private void ExceptionDialog_Load(object sender, EventArgs e)
        {
            this.GetMessageLabel().Text = this.message;
            if (this.exception.InnerException != null)
            {
                this.GetInnerMessageLabel().Text = this.exception.InnerException.Message;
            }

            this.detailTextBox.Text += DateAndTime.Now.ToString() + StringTable.CachedString745();
            this.detailTextBox.Text += this.exception.ToString() + StringTable.CachedString745();
            this.detailTextBox.Text += StringTable.Nn() + System.Windows.Forms.Application.ProductName + StringTable.d() + System.Windows.Forms.Application.ProductVersion + StringTable.CachedString745();
            this.detailTextBox.Text += StringTable.NO() + System.Environment.OSVersion.ToString() + StringTable.CachedString745();
            this.detailTextBox.Text += StringTable.No() + System.Environment.Version.ToString();
            // The whole details box is logged as one error entry, only when error logging is
            // enabled. The beep sounds either way.
            if (log.IsErrorEnabled)
            {
                log.Error(this.GetDetailTextBox().Text);
            }

            Interaction.Beep();
        }

        /// <summary>
        /// The form grows by twice the main panel's height, 256 at design size, when the box is
        /// checked, and shrinks by the same amount when it is cleared. Repeated toggling returns to
        /// the starting height only if the main panel's height does not change in between.
        /// </summary>
        private void DetailsCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            int height = this.GetMainPanel().Height * 2;
            if (!this.GetDetailsCheckBox().Checked)
            {
                height = -height;
            }

            this.Height += height;
        }
    }
}
