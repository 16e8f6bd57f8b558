/*
 * Shows a message box built from Windows Forms controls, with an extra "Не показывать больше"
 * checkbox whose state the caller reads through DontShowAgain after the dialog closes. The public
 * constructor first runs InitializeComponent through the private one. It then scales the text
 * width to the screen DPI, loads a system icon and maps a MessageBoxButtons value onto three fixed
 * button slots. Clicked buttons close the form, and on Shown the chosen default button takes
 * focus.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using OBVEVO.Common;

namespace MessageDialogs
{
    /// <summary>
    /// Форма вывода сообщения с чекбоксом "Не показывать больше(dont show again)".
    /// </summary>
    internal class CheckBoxMessageDialog : Form
    {
        /// <summary>
        /// Set in every branch of the constructor's button switch; the Shown handler focuses it.
        /// </summary>
        private readonly Button defaultFocusButton;
        private TableLayoutPanel tlpMain;
        private TableLayoutPanel tlpMessage;
        private PictureBox pbIcon;
        private Label lblMessage;
        private Button button3;
        private Button button2;
        private Button button1;
        /// <summary>
        /// Backs DontShowAgain; nothing in this class sets it, so it reflects only the user's
        /// click.
        /// </summary>
        private CheckBox cbDoNotShowAgain;
        private TableLayoutPanel tlpButtons;
        private IContainer components = null;

        /// <summary>
        /// Конструктор.
        /// </summary>
        private CheckBoxMessageDialog()
        {
            // Creates the controls; the public constructor chains here so every control exists
            // before it configures them.
            InitializeComponent();
        }

        /// <summary>
        /// Состояние чекбокса: Проставлен/не проставлен.
        /// </summary>
        public bool DontShowAgain { get { return cbDoNotShowAgain.Checked; } }

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="messageText">Текст сообщения.</param>
        /// <param name="caption">Заголовок окна.</param>
        /// <param name="msgIcon">Значок сообщения.</param>
        /// <param name="msgButtons">Набор кнопок.</param>
        /// <param name="maxWidthMessage">Максимальная ширина текста сообщения.</param>
        public CheckBoxMessageDialog(string messageText, string caption = null
            , MessageBoxIcon msgIcon = MessageBoxIcon.None, MessageBoxButtons msgButtons = MessageBoxButtons.OK
            , int maxWidthMessage = 450)
            : this()
        {
            using (var graphics = CreateGraphics())
            {
                // Scales the logical width to the screen: at 144 DPI the factor is 1.5, and the
                // default 450 becomes 675 pixels.
                var idpi = graphics.DpiX / 96f;
                var iMaxWidth = (int)(maxWidthMessage * idpi);

                // A height of 0 leaves the height unbounded, so long text wraps at this width and
                // the AutoSize label grows downward.
                lblMessage.MaximumSize = new Size(iMaxWidth, 0);
            }

            // Values outside the enum, and None, leave the picture box empty.
            if (Enum.IsDefined(typeof(MessageBoxIcon), msgIcon) && msgIcon != MessageBoxIcon.None)
            {
                pbIcon.Image = WinAPIWrapper.GetSystemIcon(msgIcon).ToBitmap();
            }

            // Buttons fill from the right: button3 is always visible and rightmost, two-button
            // sets also use button2, and only three-button sets show button1.
            switch (msgButtons)
            {
                case MessageBoxButtons.OKCancel:
                    BindFormControlWithMsgButton(this.button1);
                    BindFormControlWithMsgButton(this.button2, true, "OK", DialogResult.OK);
                    BindFormControlWithMsgButton(this.button3, true, "Отмена", DialogResult.Cancel);
                    this.defaultFocusButton = this.button2;
                    // Pressing Esc clicks button3; the OK-only case leaves CancelButton unset.
                    this.CancelButton = this.button3;
                    break;
                case MessageBoxButtons.AbortRetryIgnore:
                    BindFormControlWithMsgButton(this.button1, true, "Прервать", DialogResult.Abort);
                    BindFormControlWithMsgButton(this.button2, true, "Повторить", DialogResult.Retry);
                    BindFormControlWithMsgButton(this.button3, true, "Пропустить", DialogResult.Ignore);
                    this.defaultFocusButton = this.button1;
                    this.CancelButton = this.button3;
                    break;
                case MessageBoxButtons.YesNoCancel:
                    BindFormControlWithMsgButton(this.button1, true, "Да", DialogResult.Yes);
                    BindFormControlWithMsgButton(this.button2, true, "Нет", DialogResult.No);
                    BindFormControlWithMsgButton(this.button3, true, "Отмена", DialogResult.Cancel);
                    this.defaultFocusButton = this.button1;
                    this.CancelButton = this.button3;
                    break;
                case MessageBoxButtons.YesNo:
                    BindFormControlWithMsgButton(this.button1);
                    BindFormControlWithMsgButton(this.button2, true, "Да", DialogResult.Yes);
                    BindFormControlWithMsgButton(this.button3, true, "Нет", DialogResult.No);
                    this.defaultFocusButton = this.button2;
                    this.CancelButton = this.button3;
                    break;
                case MessageBoxButtons.RetryCancel:
                    BindFormControlWithMsgButton(this.button1);
                    BindFormControlWithMsgButton(this.button2, true, "Повторить", DialogResult.Retry);
                    BindFormControlWithMsgButton(this.button3, true, "Отмена", DialogResult.Cancel);
                    this.defaultFocusButton = this.button2;
                    this.CancelButton = this.button3;
                    break;
                case MessageBoxButtons.OK:
                // Unknown MessageBoxButtons values are shown as a single OK button.
                default:
                    BindFormControlWithMsgButton(this.button1);
                    BindFormControlWithMsgButton(this.button2);
                    BindFormControlWithMsgButton(this.button3, true, "OK", DialogResult.OK);
                    this.defaultFocusButton = this.button3;
                    break;
            }

            // An empty or null caption falls back to the application product name.
            Text = string.IsNullOrEmpty(caption) ? Application.ProductName : caption;
            lblMessage.Text = messageText;
        }

        /// <summary>
        /// Hides an unused slot, clearing its text and result and attaching no click handler.
        /// </summary>
        private void BindFormControlWithMsgButton(Button button) => BindFormControlWithMsgButton(button, false, "", DialogResult.None);

        private void BindFormControlWithMsgButton(Button button, bool visible, string text, DialogResult result)
        {
            button.Visible = visible;
            button.Text = text;
            button.DialogResult = result;

            if (visible)
            {
                button.Click += ButtonResultClick;
            }
        }

        /// <summary>
        /// Closes the form after a result button is clicked; a sender that is not a Button is
        /// ignored.
        /// </summary>
        private void ButtonResultClick(object sender, EventArgs e)
        {
            if (!(sender is Button))
                return;

            Close();
        }

        /// <summary>
        /// Обработка события отображения формы
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void FormMessagesWithCheckBox_Shown(object sender, EventArgs e)
        {
            // Focus is set on Shown because a control can take focus only once the form is
            // visible.
            this.defaultFocusButton.Focus();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out a white message area above a button row. The icon column is auto-sized, with
        /// the label beside it and the checkbox below the label. The first column of tlpButtons is
        /// 100% wide, which pushes the buttons to the right. This method also wires the Shown
        /// handler.
        /// </summary>
        private void InitializeComponent()
        {
            this.tlpMain = new TableLayoutPanel();
            this.tlpMessage = new TableLayoutPanel();
            this.pbIcon = new PictureBox();
            this.lblMessage = new Label();
            this.cbDoNotShowAgain = new CheckBox();
            this.button3 = new Button();
            this.button2 = new Button();
            this.button1 = new Button();
            this.tlpButtons = new TableLayoutPanel();
            this.tlpMain.SuspendLayout();
            this.tlpMessage.SuspendLayout();
            ((ISupportInitialize)this.pbIcon).BeginInit();
            this.tlpButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // tlpMain
            // 
            this.tlpMain.AutoSize = true;
            this.tlpMain.ColumnCount = 1;
            this.tlpMain.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tlpMain.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
            this.tlpMain.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
            this.tlpMain.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
            this.tlpMain.Controls.Add(this.tlpMessage, 0, 0);
            this.tlpMain.Controls.Add(this.tlpButtons, 0, 1);
            this.tlpMain.Dock = DockStyle.Fill;
            this.tlpMain.Location = new Point(0, 0);
            this.tlpMain.Margin = new Padding(0);
            this.tlpMain.Name = "tlpMain";
            this.tlpMain.RowCount = 2;
            this.tlpMain.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tlpMain.RowStyles.Add(new RowStyle());
            this.tlpMain.Size = new Size(282, 132);
            this.tlpMain.TabIndex = 0;
            // 
            // tlpMessage
            // 
            this.tlpMessage.AutoSize = true;
            this.tlpMessage.BackColor = Color.White;
            this.tlpMessage.ColumnCount = 2;
            this.tlpMessage.ColumnStyles.Add(new ColumnStyle());
            this.tlpMessage.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tlpMessage.Controls.Add(this.pbIcon, 0, 0);
            this.tlpMessage.Controls.Add(this.lblMessage, 1, 0);
            this.tlpMessage.Controls.Add(this.cbDoNotShowAgain, 1, 1);
            this.tlpMessage.Dock = DockStyle.Fill;
            this.tlpMessage.Location = new Point(0, 0);
            this.tlpMessage.Margin = new Padding(0);
            this.tlpMessage.Name = "tlpMessage";
            this.tlpMessage.RowCount = 2;
            this.tlpMessage.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tlpMessage.RowStyles.Add(new RowStyle());
            this.tlpMessage.Size = new Size(282, 99);
            this.tlpMessage.TabIndex = 1;
            // 
            // pbIcon
            // 
            this.pbIcon.Location = new Point(20, 15);
            this.pbIcon.Margin = new Padding(20, 15, 5, 10);
            this.pbIcon.Name = "pbIcon";
            this.pbIcon.Size = new Size(32, 32);
            this.pbIcon.TabIndex = 0;
            this.pbIcon.TabStop = false;
            // 
            // lblMessage
            // 
            this.lblMessage.AutoSize = true;
            this.lblMessage.Dock = DockStyle.Fill;
            this.lblMessage.Location = new Point(67, 15);
            this.lblMessage.Margin = new Padding(10, 15, 10, 10);
            this.lblMessage.Name = "lblMessage";
            this.lblMessage.Size = new Size(205, 42);
            this.lblMessage.TabIndex = 1;
            this.lblMessage.Text = "lblMessage";
            this.lblMessage.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // cbDoNotShowAgain
            // 
            this.cbDoNotShowAgain.AutoSize = true;
            this.cbDoNotShowAgain.Dock = DockStyle.Fill;
            this.cbDoNotShowAgain.Location = new Point(67, 67);
            this.cbDoNotShowAgain.Margin = new Padding(10, 0, 10, 15);
            this.cbDoNotShowAgain.Name = "cbDoNotShowAgain";
            this.cbDoNotShowAgain.Size = new Size(205, 17);
            this.cbDoNotShowAgain.TabIndex = 4;
            this.cbDoNotShowAgain.Text = "Не показывать больше";
            this.cbDoNotShowAgain.UseVisualStyleBackColor = true;
            // 
            // button3
            // 
            this.button3.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.button3.DialogResult = DialogResult.Cancel;
            this.button3.Location = new Point(198, 3);
            this.button3.Name = "button3";
            this.button3.Size = new Size(75, 21);
            this.button3.TabIndex = 3;
            this.button3.Text = "3";
            this.button3.UseVisualStyleBackColor = true;
            // 
            // button2
            // 
            this.button2.Location = new Point(117, 3);
            this.button2.Name = "button2";
            this.button2.Size = new Size(75, 21);
            this.button2.TabIndex = 2;
            this.button2.Text = "2";
            this.button2.UseVisualStyleBackColor = true;
            // 
            // button1
            // 
            this.button1.Location = new Point(36, 3);
            this.button1.Name = "button1";
            this.button1.Size = new Size(75, 21);
            this.button1.TabIndex = 1;
            this.button1.Text = "1";
            this.button1.UseVisualStyleBackColor = true;
            // 
            // tlpButtons
            // 
            this.tlpButtons.ColumnCount = 4;
            this.tlpButtons.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tlpButtons.ColumnStyles.Add(new ColumnStyle());
            this.tlpButtons.ColumnStyles.Add(new ColumnStyle());
            this.tlpButtons.ColumnStyles.Add(new ColumnStyle());
            this.tlpButtons.Controls.Add(this.button3, 3, 0);
            this.tlpButtons.Controls.Add(this.button2, 2, 0);
            this.tlpButtons.Controls.Add(this.button1, 1, 0);
            this.tlpButtons.Dock = DockStyle.Bottom;
            this.tlpButtons.Location = new Point(3, 102);
            this.tlpButtons.Name = "tlpButtons";
            this.tlpButtons.RowCount = 1;
            this.tlpButtons.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tlpButtons.Size = new Size(276, 27);
            this.tlpButtons.TabIndex = 4;
            // 
            // CheckBoxMessageDialog
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.AutoSize = true;
            this.ClientSize = new Size(282, 132);
            this.Controls.Add(this.tlpMain);
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormMessageWithCheckBox";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "FormMessageWithCheckBox";
            this.Shown += new EventHandler(this.FormMessagesWithCheckBox_Shown);
            this.tlpMain.ResumeLayout(false);
            this.tlpMain.PerformLayout();
            this.tlpMessage.ResumeLayout(false);
            this.tlpMessage.PerformLayout();
            ((ISupportInitialize)this.pbIcon).EndInit();
            this.tlpButtons.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
