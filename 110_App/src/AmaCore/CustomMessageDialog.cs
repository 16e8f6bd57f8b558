/*
 * Shows a message box with a title, a wrapped message, a hand-painted icon and up to three buttons
 * whose captions the caller supplies. The constructor runs the designer layout first, then resizes
 * the form, caps the label width so the text wraps, centres the label and icon vertically in the
 * content panel, and repositions the buttons depending on whether Cancel is shown. Each button's
 * Click handler records which button was pressed in Result, which starts as Cancel. Callers read
 * Result after the dialog closes, because the first two buttons both report DialogResult.OK.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using App.Resources;

namespace AmaCore
{
	[ComVisible(true)]
	public class CustomMessageDialog : Form
	{
		/// <summary>
		/// These values are recorded in Result; Cancel is also what stays there when the form
		/// closes without a button press.
		/// </summary>
		public enum CustomButton
		{
			FirstButton,
			SecondButton,
			Cancel
		}

		private IContainer components;

		private Panel _buttonPanel;

		private Button _cancelButton;

		private Button _secondButton;

		private Button _firstButton;

		private Label _messageLabel;

		private PictureBox _iconPicture;

		private Panel _contentPanel;

		private CustomMessageDialog.CustomButton _result;

		private readonly Icon _icon;

		[DebuggerNonUserCode]
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && components != null)
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		/// <summary>
		/// Creates controls through the properties below, so each assignment also wires up that
		/// property's Click or Paint handler.
		/// </summary>
		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.ButtonPanel = new Panel();
			this.FirstButton = new Button();
			this.CancelButton = new Button();
			this.SecondButton = new Button();
			this.MessageLabel = new Label();
			this.IconPicture = new PictureBox();
			this.ContentPanel = new Panel();
			this.ButtonPanel.SuspendLayout();
			((ISupportInitialize)this.IconPicture).BeginInit();
			this.ContentPanel.SuspendLayout();
			this.SuspendLayout();
			this.ButtonPanel.BackColor = SystemColors.Control;
			this.ButtonPanel.Controls.Add(this.FirstButton);
			this.ButtonPanel.Controls.Add(this.CancelButton);
			this.ButtonPanel.Controls.Add(this.SecondButton);
			this.ButtonPanel.Dock = DockStyle.Bottom;
			this.ButtonPanel.Location = new Point(0, 85);
			this.ButtonPanel.Name = StringTable.CachedString1356();
			this.ButtonPanel.Size = new Size(333, 48);
			this.ButtonPanel.TabIndex = 3;
			this.FirstButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			this.FirstButton.DialogResult = DialogResult.OK;
			this.FirstButton.FlatStyle = FlatStyle.System;
			this.FirstButton.Location = new Point(12, 13);
			this.FirstButton.Name = StringTable.CachedString1357();
			this.FirstButton.Size = new Size(96, 24);
			this.FirstButton.TabIndex = 1;
			this.FirstButton.AutoSize = true;
			this.FirstButton.Text = StringTable.CachedString1358();
			this.CancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.CancelButton.DialogResult = DialogResult.Cancel;
			this.CancelButton.FlatStyle = FlatStyle.System;
			this.CancelButton.Location = new Point(225, 13);
			this.CancelButton.Name = StringTable.CachedString198();
			this.CancelButton.Size = new Size(96, 24);
			this.CancelButton.TabIndex = 3;
			this.CancelButton.Text = StringTable.CachedString792();
			this.SecondButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.SecondButton.DialogResult = DialogResult.OK;
			this.SecondButton.FlatStyle = FlatStyle.System;
			this.SecondButton.Location = new Point(119, 13);
			this.SecondButton.Name = StringTable.CachedString1359();
			this.SecondButton.Size = new Size(96, 24);
			this.SecondButton.TabIndex = 2;
			this.SecondButton.AutoSize = true;
			this.SecondButton.Text = StringTable.CachedString1360();
			this.MessageLabel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.MessageLabel.AutoSize = true;
			this.MessageLabel.Location = new Point(58, 37);
			this.MessageLabel.Name = StringTable.CachedString1361();
			this.MessageLabel.Size = new Size(107, 13);
			this.MessageLabel.TabIndex = 4;
			this.MessageLabel.Text = StringTable.CachedString1362();
			this.MessageLabel.AutoSize = true;
			this.MessageLabel.TextAlign = ContentAlignment.MiddleLeft;
			this.MessageLabel.Font = new Font(StringTable.CachedString193(), 10f, FontStyle.Regular, GraphicsUnit.Point, 204);
			this.IconPicture.Location = new Point(12, 23);
			this.IconPicture.Name = StringTable.CachedString1363();
			this.IconPicture.Size = new Size(40, 40);
			this.IconPicture.TabIndex = 5;
			this.IconPicture.TabStop = false;
			this.ContentPanel.Controls.Add(this.MessageLabel);
			this.ContentPanel.Controls.Add(this.IconPicture);
			this.ContentPanel.Dock = DockStyle.Fill;
			this.ContentPanel.AutoSize = true;
			this.ContentPanel.Location = new Point(0, 0);
			this.ContentPanel.Name = StringTable.CachedString863();
			this.ContentPanel.Size = new Size(333, 85);
			this.ContentPanel.TabIndex = 6;
			this.AutoScaleDimensions = new SizeF(96f, 96f);
			this.AutoScaleMode = AutoScaleMode.Dpi;
			this.BackColor = Color.White;
			base.ClientSize = new Size(333, 133);
			this.Controls.Add(this.ContentPanel);
			this.Controls.Add(this.ButtonPanel);
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			this.MinimumSize = new Size(349, 171);
			base.AutoSize = true;
			this.Name = StringTable.CachedString1364();
			base.ShowIcon = false;
			base.ShowInTaskbar = false;
			base.StartPosition = FormStartPosition.CenterParent;
			this.Text = StringTable.CachedString1364();
			this.ButtonPanel.ResumeLayout(false);
			((ISupportInitialize)this.IconPicture).EndInit();
			this.ContentPanel.ResumeLayout(false);
			this.ContentPanel.PerformLayout();
			this.ResumeLayout(false);
		}

		internal virtual Panel ButtonPanel
		{
			get
			{
				return _buttonPanel;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				_buttonPanel = value;
			}
		}

		/// <summary>
		/// Hides Form.CancelButton, so here the name means this field, not the form's Escape-key
		/// button.
		/// </summary>
		internal virtual new Button CancelButton
		{
			get
			{
				return _cancelButton;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				// Unhooks the handler from the old button before hooking up the new one, so
				// replacing a control never leaves a double subscription; the other button setters
				// and IconPicture do the same.
				EventHandler handler = new EventHandler(this.CancelButton_Click);
				Button button = _cancelButton;
				if (button != null)
				{
					button.Click -= handler;
				}
				_cancelButton = value;
				button = _cancelButton;
				if (button != null)
				{
					button.Click += handler;
				}
			}
		}

		internal virtual Button SecondButton
		{
			get
			{
				return _secondButton;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				EventHandler handler = new EventHandler(this.SecondButton_Click);
				Button button = _secondButton;
				if (button != null)
				{
					button.Click -= handler;
				}
				_secondButton = value;
				button = _secondButton;
				if (button != null)
				{
					button.Click += handler;
				}
			}
		}

		internal virtual Button FirstButton
		{
			get
			{
				return _firstButton;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				EventHandler handler = new EventHandler(this.FirstButton_Click);
				Button button = _firstButton;
				if (button != null)
				{
					button.Click -= handler;
				}
				_firstButton = value;
				button = _firstButton;
				if (button != null)
				{
					button.Click += handler;
				}
			}
		}

		internal virtual Label MessageLabel
		{
			get
			{
				return _messageLabel;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				_messageLabel = value;
			}
		}

		internal virtual PictureBox IconPicture
		{
			get
			{
				return _iconPicture;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				PaintEventHandler handler = new PaintEventHandler(this.IconPicture_Paint);
				PictureBox picture = _iconPicture;
				if (picture != null)
				{
					picture.Paint -= handler;
				}
				_iconPicture = value;
				picture = _iconPicture;
				if (picture != null)
				{
					picture.Paint += handler;
				}
			}
		}

		internal virtual Panel ContentPanel
		{
			get
			{
				return _contentPanel;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				_contentPanel = value;
			}
		}

		public CustomMessageDialog.CustomButton Result
		{
			get
			{
				return _result;
			}
			set
			{
				_result = value;
			}
		}

		/// <summary>
		/// A width or height of zero or less keeps the designer size; icon must not be null, since
		/// its Size is read below.
		/// </summary>
		public CustomMessageDialog(string title, string message, string firstButtonText, string secondButtonText, Icon icon, int width = 0, int height = 0, bool showCancel = true, bool showFirstButton = true)
		{
			this.InitializeComponent();
			this.Text = title;
			if (width > 0)
			{
				base.Width = width;
			}
			if (height > 0)
			{
				base.Height = height;
			}
			// A maximum height of 0 means unlimited, so the autosized label wraps at this width: a
			// 500-wide form with the 40-pixel designer icon gives 500 - 40 - 45 = 415.
			this.MessageLabel.MaximumSize = new Size(checked(base.Width - this.IconPicture.Width - 45), 0);
			this.AutoScaleDimensions = new SizeF(96f, 96f);
			this.AutoScaleMode = AutoScaleMode.Dpi;
			this.MessageLabel.Text = message;
			// Centres the label vertically: a panel height of 85 and a label height of 13 give Y =
			// (85 - 13) / 2 = 36.
			this.MessageLabel.Location = new Point(this.MessageLabel.Location.X, checked(this.ContentPanel.Height - this.MessageLabel.Height) / 2);
			this.FirstButton.Text = firstButtonText;
			this.SecondButton.Text = secondButtonText;
			_icon = icon;
			this.IconPicture.Size = _icon.Size;
			this.IconPicture.Location = new Point(this.IconPicture.Location.X, checked(this.ContentPanel.Height - this.IconPicture.Height) / 2);
			this.CancelButton.Visible = showCancel;
			this.FirstButton.Visible = showFirstButton;
			// Without Cancel the other buttons shift right: in a 333-wide panel with 96-wide
			// buttons, Second lands at 333 - 96 - 12 = 225 and First at 225 - 96 - 12 = 117.
			if (!showCancel)
			{
				int left = checked(this.ButtonPanel.Width - this.SecondButton.Width - 12);
				this.SecondButton.Location = new Point(left, this.SecondButton.Location.Y);
				this.FirstButton.Location = new Point(checked(left - this.FirstButton.Width - 12), this.FirstButton.Location.Y);
			}
			else
			{
				// With Cancel shown, Second follows the possibly autosized First with a 12-pixel
				// gap, for example 12 + 96 + 12 = 120.
				this.SecondButton.Location = new Point(checked(this.FirstButton.Location.X + this.FirstButton.Width + 12), this.SecondButton.Location.Y);
			}
			this.Result = CustomMessageDialog.CustomButton.Cancel;
		}

		/// <summary>
		/// Scales a 96-DPI value to the control's horizontal DPI: at 144 DPI, 10 becomes 15;
		/// Math.Round rounds halves to even, so at 120 DPI 12.5 becomes 12, and checked turns an
		/// out-of-range result into OverflowException.
		/// </summary>
		public static int ScaleByDpi(Control control, int value)
		{
			int scaled;
			using (Graphics graphics = control.CreateGraphics())
			{
				scaled = checked((int)Math.Round((double)(graphics.DpiX / 96f) * (double)value));
			}
			return scaled;
		}

		/// <summary>
		/// Focuses the first or second button; Cancel, the default, matches no case and changes
		/// nothing.
		/// </summary>
		public void SelectButton(CustomMessageDialog.CustomButton button = CustomMessageDialog.CustomButton.Cancel)
		{
			CustomMessageDialog.CustomButton selected = button;
			switch (selected)
			{
			case CustomMessageDialog.CustomButton.FirstButton:
				this.FirstButton.Select();
				break;
			case CustomMessageDialog.CustomButton.SecondButton:
				this.SecondButton.Select();
				break;
			}
		}

		/// <summary>
		/// Both non-cancel buttons return DialogResult.OK, so these handlers are what tells them
		/// apart.
		/// </summary>
		private void FirstButton_Click(object sender, EventArgs e)
		{
			this.Result = CustomMessageDialog.CustomButton.FirstButton;
		}

		private void SecondButton_Click(object sender, EventArgs e)
		{
			this.Result = CustomMessageDialog.CustomButton.SecondButton;
		}

		private void CancelButton_Click(object sender, EventArgs e)
		{
			this.Result = CustomMessageDialog.CustomButton.Cancel;
		}

		private void IconPicture_Paint(object sender, PaintEventArgs e)
		{
			e.Graphics.DrawIcon(_icon, 0, 0);
		}
	}
}
