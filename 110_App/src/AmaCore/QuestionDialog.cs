/*
 * Asks a yes/no question with a Cancel option, showing the caller's message beside the system
 * question icon, which carries a tooltip. The designer layout is built first, then the constructor
 * fills in the message and icon and sets Result to Cancel. Each button's Click handler overwrites
 * Result, and callers read it after the form closes, since Yes and No both return DialogResult.OK.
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
	public class QuestionDialog : Form
	{
		public enum YesNoButton
		{
			Yes,
			No,
			Cancel
		}

		private IContainer components;

		private Panel _buttonPanel;

		private Button _cancelButton;

		private Button _noButton;

		private Button _yesButton;

		private Label _messageLabel;

		private PictureBox _iconPicture;

		/// <summary>
		/// Created inside components, so the form's Dispose releases it together with the
		/// container.
		/// </summary>
		private ToolTip _infoTooltip;

		private QuestionDialog.YesNoButton _result;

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
		/// Assigns controls through the properties so that their setters hook up the Click and
		/// Paint handlers.
		/// </summary>
		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			components = new Container();
			this.ButtonPanel = new Panel();
			this.CancelButton = new Button();
			this.NoButton = new Button();
			this.YesButton = new Button();
			this.MessageLabel = new Label();
			this.IconPicture = new PictureBox();
			this.InfoTooltip = new ToolTip(components);
			this.ButtonPanel.SuspendLayout();
			((ISupportInitialize)this.IconPicture).BeginInit();
			base.SuspendLayout();
			this.ButtonPanel.Controls.Add(this.CancelButton);
			this.ButtonPanel.Controls.Add(this.NoButton);
			this.ButtonPanel.Controls.Add(this.YesButton);
			this.ButtonPanel.Location = new Point(2, 134);
			this.ButtonPanel.Name = StringTable.CachedString863();
			this.ButtonPanel.Size = new Size(498, 36);
			this.ButtonPanel.TabIndex = 0;
			this.CancelButton.DialogResult = DialogResult.Cancel;
			this.CancelButton.Location = new Point(414, 3);
			this.CancelButton.Name = StringTable.CachedString198();
			this.CancelButton.Size = new Size(75, 23);
			this.CancelButton.TabIndex = 2;
			this.CancelButton.Text = StringTable.CachedString792();
			this.CancelButton.UseVisualStyleBackColor = true;
			this.NoButton.DialogResult = DialogResult.OK;
			this.NoButton.Location = new Point(322, 4);
			this.NoButton.Name = StringTable.CachedString1365();
			this.NoButton.Size = new Size(75, 23);
			this.NoButton.TabIndex = 1;
			this.NoButton.Text = StringTable.CachedString1205();
			this.NoButton.UseVisualStyleBackColor = true;
			this.YesButton.DialogResult = DialogResult.OK;
			this.YesButton.Location = new Point(226, 4);
			this.YesButton.Name = StringTable.CachedString1366();
			this.YesButton.Size = new Size(75, 23);
			this.YesButton.TabIndex = 0;
			this.YesButton.Text = StringTable.CachedString1207();
			this.YesButton.UseVisualStyleBackColor = true;
			this.MessageLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.MessageLabel.Font = new Font(StringTable.CachedString193(), 10f, FontStyle.Regular, GraphicsUnit.Point, 204);
			this.MessageLabel.Location = new Point(12, 9);
			this.MessageLabel.Name = StringTable.CachedString1367();
			this.MessageLabel.Size = new Size(408, 119);
			this.MessageLabel.TabIndex = 4;
			this.MessageLabel.Text = StringTable.CachedString1368();
			this.MessageLabel.TextAlign = ContentAlignment.MiddleLeft;
			this.IconPicture.Location = new Point(426, 58);
			this.IconPicture.Name = StringTable.CachedString1253();
			this.IconPicture.Size = new Size(53, 53);
			this.IconPicture.TabIndex = 2;
			this.IconPicture.TabStop = false;
			this.IconPicture.WaitOnLoad = true;
			this.AutoScaleDimensions = new SizeF(96f, 96f);
			this.AutoScaleMode = AutoScaleMode.Dpi;
			base.ClientSize = new Size(502, 173);
			this.Controls.Add(this.IconPicture);
			this.Controls.Add(this.MessageLabel);
			this.Controls.Add(this.ButtonPanel);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.StartPosition = FormStartPosition.CenterParent;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = StringTable.CachedString1369();
			this.ShowIcon = false;
			this.Text = StringTable.CachedString1370();
			this.ButtonPanel.ResumeLayout(false);
			((ISupportInitialize)this.IconPicture).EndInit();
			base.ResumeLayout(false);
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
		/// Hides Form.CancelButton; inside this class the name refers to this field.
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

		internal virtual Button NoButton
		{
			get
			{
				return _noButton;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				// Moves the handler from the old button to the new one, so a replaced control is
				// never subscribed twice.
				EventHandler handler = new EventHandler(this.NoButton_Click);
				Button button = _noButton;
				if (button != null)
				{
					button.Click -= handler;
				}
				_noButton = value;
				button = _noButton;
				if (button != null)
				{
					button.Click += handler;
				}
			}
		}

		internal virtual Button YesButton
		{
			get
			{
				return _yesButton;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				EventHandler handler = new EventHandler(this.YesButton_Click);
				Button button = _yesButton;
				if (button != null)
				{
					button.Click -= handler;
				}
				_yesButton = value;
				button = _yesButton;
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

		internal virtual ToolTip InfoTooltip
		{
			get
			{
				return _infoTooltip;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				_infoTooltip = value;
			}
		}

		public QuestionDialog.YesNoButton Result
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
		/// Replaces the designer's 53 by 53 picture size with the icon's own size so that painting
		/// at 0,0 covers it; Result starts as Cancel so that closing without any button press reads
		/// as Cancel.
		/// </summary>
		public QuestionDialog(string message)
		{
			this.InitializeComponent();
			this.MessageLabel.Text = message;
			_icon = SystemIcons.Question;
			this.IconPicture.Size = _icon.Size;
			this.InfoTooltip.SetToolTip(this.IconPicture, StringTable.CachedString1371());
			this.Result = QuestionDialog.YesNoButton.Cancel;
		}

		/// <summary>
		/// Yes and No both close with DialogResult.OK, so only Result tells them apart.
		/// </summary>
		private void YesButton_Click(object sender, EventArgs e)
		{
			this.Result = QuestionDialog.YesNoButton.Yes;
		}

		private void NoButton_Click(object sender, EventArgs e)
		{
			this.Result = QuestionDialog.YesNoButton.No;
		}

		private void CancelButton_Click(object sender, EventArgs e)
		{
			this.Result = QuestionDialog.YesNoButton.Cancel;
		}

		/// <summary>
		/// Draws the question icon at the picture box's top-left corner on every repaint.
		/// </summary>
		private void IconPicture_Paint(object sender, PaintEventArgs e)
		{
			e.Graphics.DrawIcon(_icon, 0, 0);
		}
	}
}
