/*
 * A message box replacement. The constructor scales the text width for the screen DPI, sets an
 * optional stock icon, and maps a MessageBoxButtons value onto three fixed buttons, hiding the
 * unused ones. Each visible button carries its DialogResult and closes the form when clicked. The
 * Shown handler focuses the chosen default button, and callers read OptionChecked afterwards for
 * the state of the checkbox under the text.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using AmaCore;
using App.Resources;

namespace App.Efrsb.CreditorReport
{
    internal class MessageDialog : Form
	{
		/// <summary>
		/// Every branch of the constructor's button switch sets this field, and OnShown focuses it.
		/// It is readonly, so it cannot change after construction.
		/// </summary>
		private readonly Button defaultButton;

		private System.ComponentModel.IContainer components;

		private TableLayoutPanel mainLayout;

		private TableLayoutPanel contentLayout;

		private PictureBox iconBox;

		private Label messageLabel;

		private Button rightButton;

		private Button middleButton;

		private Button leftButton;

		private CheckBox optionCheckBox;

		private TableLayoutPanel buttonLayout;

		private MessageDialog()
		{
			InitializeComponent();
		}

		public bool OptionChecked
		{
			get
			{
				return optionCheckBox.Checked;
			}
		}

		public MessageDialog(string message, string caption = null, MessageBoxIcon icon = MessageBoxIcon.None, MessageBoxButtons buttons = MessageBoxButtons.OK, int maxTextWidth = 450)
			: this()
		{
			// The width limit is given in 96-DPI pixels and scaled to the screen. At 144 DPI the
			// scale is 1.5, so the default 450 becomes 675. A maximum height of 0 leaves the
			// label's height unlimited, so long text wraps downward.
			using (Graphics graphics = CreateGraphics())
			{
				float scale = graphics.DpiX / 96f;
				int width = (int)((float)maxTextWidth * scale);
				messageLabel.MaximumSize = new Size(width, 0);
			}
			// Undefined enum values cast from integers, and None, both leave the icon box empty
			// rather than requesting a stock icon.
			if (Enum.IsDefined(typeof(MessageBoxIcon), icon) && icon != MessageBoxIcon.None)
			{
				iconBox.Image = ShellHelper.GetStockIcon(icon).ToBitmap();
			}
			// Buttons fill from the right, so the rightmost holds the last choice and two-choice
			// layouts hide the left button. The OK branch, which also handles unknown values,
			// shows only the right button and assigns no CancelButton.
			switch (buttons)
			{
			case MessageBoxButtons.OKCancel:
				HideButton(leftButton);
				SetupButton(middleButton, true, StringTable.CachedString8001(), DialogResult.OK);
				SetupButton(rightButton, true, StringTable.CachedString792(), DialogResult.Cancel);
				defaultButton = middleButton;
				CancelButton = rightButton;
				break;
			case MessageBoxButtons.AbortRetryIgnore:
				SetupButton(leftButton, true, StringTable.CachedString8002(), DialogResult.Abort);
				SetupButton(middleButton, true, StringTable.CachedString8003(), DialogResult.Retry);
				SetupButton(rightButton, true, StringTable.CachedString1413(), DialogResult.Ignore);
				defaultButton = leftButton;
				CancelButton = rightButton;
				break;
			case MessageBoxButtons.YesNoCancel:
				SetupButton(leftButton, true, StringTable.CachedString1207(), DialogResult.Yes);
				SetupButton(middleButton, true, StringTable.CachedString1205(), DialogResult.No);
				SetupButton(rightButton, true, StringTable.CachedString792(), DialogResult.Cancel);
				defaultButton = leftButton;
				CancelButton = rightButton;
				break;
			case MessageBoxButtons.YesNo:
				HideButton(leftButton);
				SetupButton(middleButton, true, StringTable.CachedString1207(), DialogResult.Yes);
				SetupButton(rightButton, true, StringTable.CachedString1205(), DialogResult.No);
				defaultButton = middleButton;
				CancelButton = rightButton;
				break;
			case MessageBoxButtons.RetryCancel:
				HideButton(leftButton);
				SetupButton(middleButton, true, StringTable.CachedString8003(), DialogResult.Retry);
				SetupButton(rightButton, true, StringTable.CachedString792(), DialogResult.Cancel);
				defaultButton = middleButton;
				CancelButton = rightButton;
				break;
			case MessageBoxButtons.OK:
			default:
				HideButton(leftButton);
				HideButton(middleButton);
				SetupButton(rightButton, true, StringTable.CachedString8001(), DialogResult.OK);
				defaultButton = rightButton;
				break;
			}
			Text = (string.IsNullOrEmpty(caption) ? Application.ProductName : caption);
			messageLabel.Text = message;
		}

		/// <summary>
		/// A hidden button gets DialogResult.None and no click handler.
		/// </summary>
		private void HideButton(Button button)
		{
			SetupButton(button, false, StringTable.CachedString81(), DialogResult.None);
		}

		private void SetupButton(Button button, bool visible, string text, DialogResult result)
		{
			button.Visible = visible;
			button.Text = text;
			button.DialogResult = result;
			if (visible)
			{
				button.Click += OnButtonClick;
			}
		}

		private void OnButtonClick(object sender, EventArgs e)
		{
			if (sender is Button)
			{
				_ = ((Button)sender).DialogResult;
				Close();
			}
		}

		/// <summary>
		/// Focus is set here rather than in the constructor because a control cannot take focus
		/// before its form is shown.
		/// </summary>
		private void OnShown(object sender, EventArgs e)
		{
			defaultButton.Focus();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			mainLayout = new TableLayoutPanel();
			contentLayout = new TableLayoutPanel();
			iconBox = new PictureBox();
			messageLabel = new Label();
			optionCheckBox = new CheckBox();
			rightButton = new Button();
			middleButton = new Button();
			leftButton = new Button();
			buttonLayout = new TableLayoutPanel();
			mainLayout.SuspendLayout();
			contentLayout.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)iconBox).BeginInit();
			buttonLayout.SuspendLayout();
			SuspendLayout();
			mainLayout.AutoSize = true;
			mainLayout.ColumnCount = 1;
			mainLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
			mainLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20f));
			mainLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20f));
			mainLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20f));
			mainLayout.Controls.Add(contentLayout, 0, 0);
			mainLayout.Controls.Add(buttonLayout, 0, 1);
			mainLayout.Dock = DockStyle.Fill;
			mainLayout.Location = new Point(0, 0);
			mainLayout.Margin = new Padding(0);
			mainLayout.Name = StringTable.CachedString6137();
			mainLayout.RowCount = 2;
			mainLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
			mainLayout.RowStyles.Add(new RowStyle());
			mainLayout.Size = new Size(282, 132);
			mainLayout.TabIndex = 0;
			contentLayout.AutoSize = true;
			contentLayout.BackColor = Color.White;
			contentLayout.ColumnCount = 2;
			contentLayout.ColumnStyles.Add(new ColumnStyle());
			contentLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
			contentLayout.Controls.Add(iconBox, 0, 0);
			contentLayout.Controls.Add(messageLabel, 1, 0);
			contentLayout.Controls.Add(optionCheckBox, 1, 1);
			contentLayout.Dock = DockStyle.Fill;
			contentLayout.Location = new Point(0, 0);
			contentLayout.Margin = new Padding(0);
			contentLayout.Name = StringTable.CachedString8004();
			contentLayout.RowCount = 2;
			contentLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
			contentLayout.RowStyles.Add(new RowStyle());
			contentLayout.Size = new Size(282, 99);
			contentLayout.TabIndex = 1;
			iconBox.Location = new Point(20, 15);
			iconBox.Margin = new Padding(20, 15, 5, 10);
			iconBox.Name = StringTable.CachedString8005();
			iconBox.Size = new Size(32, 32);
			iconBox.TabIndex = 0;
			iconBox.TabStop = false;
			messageLabel.AutoSize = true;
			messageLabel.Dock = DockStyle.Fill;
			messageLabel.Location = new Point(67, 15);
			messageLabel.Margin = new Padding(10, 15, 10, 10);
			messageLabel.Name = StringTable.CachedString1273();
			messageLabel.Size = new Size(205, 42);
			messageLabel.TabIndex = 1;
			messageLabel.Text = StringTable.CachedString1273();
			messageLabel.TextAlign = ContentAlignment.MiddleLeft;
			optionCheckBox.AutoSize = true;
			optionCheckBox.Dock = DockStyle.Fill;
			optionCheckBox.Location = new Point(67, 67);
			optionCheckBox.Margin = new Padding(10, 0, 10, 15);
			optionCheckBox.Name = StringTable.CachedString8006();
			optionCheckBox.Size = new Size(205, 17);
			optionCheckBox.TabIndex = 4;
			optionCheckBox.Text = StringTable.CachedString8007();
			optionCheckBox.UseVisualStyleBackColor = true;
			rightButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			rightButton.DialogResult = DialogResult.Cancel;
			rightButton.Location = new Point(198, 3);
			rightButton.Name = StringTable.CachedString8008();
			rightButton.Size = new Size(75, 21);
			rightButton.TabIndex = 3;
			rightButton.Text = StringTable.CachedString1821();
			rightButton.UseVisualStyleBackColor = true;
			middleButton.Location = new Point(117, 3);
			middleButton.Name = StringTable.CachedString7529();
			middleButton.Size = new Size(75, 21);
			middleButton.TabIndex = 2;
			middleButton.Text = StringTable.CachedString7021();
			middleButton.UseVisualStyleBackColor = true;
			leftButton.Location = new Point(36, 3);
			leftButton.Name = StringTable.CachedString8009();
			leftButton.Size = new Size(75, 21);
			leftButton.TabIndex = 1;
			leftButton.Text = StringTable.CachedString3357();
			leftButton.UseVisualStyleBackColor = true;
			buttonLayout.ColumnCount = 4;
			buttonLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
			buttonLayout.ColumnStyles.Add(new ColumnStyle());
			buttonLayout.ColumnStyles.Add(new ColumnStyle());
			buttonLayout.ColumnStyles.Add(new ColumnStyle());
			buttonLayout.Controls.Add(rightButton, 3, 0);
			buttonLayout.Controls.Add(middleButton, 2, 0);
			buttonLayout.Controls.Add(leftButton, 1, 0);
			buttonLayout.Dock = DockStyle.Bottom;
			buttonLayout.Location = new Point(3, 102);
			buttonLayout.Name = StringTable.CachedString6146();
			buttonLayout.RowCount = 1;
			buttonLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
			buttonLayout.Size = new Size(276, 27);
			buttonLayout.TabIndex = 4;
			AutoScaleDimensions = new SizeF(96f, 96f);
			AutoScaleMode = AutoScaleMode.Dpi;
			AutoSize = true;
			ClientSize = new Size(282, 132);
			Controls.Add(mainLayout);
			FormBorderStyle = FormBorderStyle.FixedSingle;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = StringTable.CachedString8010();
			ShowIcon = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Text = StringTable.CachedString8010();
			Shown += new EventHandler(OnShown);
			mainLayout.ResumeLayout(false);
			mainLayout.PerformLayout();
			contentLayout.ResumeLayout(false);
			contentLayout.PerformLayout();
			((System.ComponentModel.ISupportInitialize)iconBox).EndInit();
			buttonLayout.ResumeLayout(false);
			ResumeLayout(false);
			PerformLayout();
		}
	}

}
