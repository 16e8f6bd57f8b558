/*
 * An icon control that opens a CalendarPopup for whichever control sits directly to its left. On a
 * click, that neighbour is found by screen position and skipped if it is read-only or disabled.
 * The popup starts on the neighbour's date when its text parses under the chosen DateMode. When
 * the popup closes with OK, the neighbour is looked up again and the date is formatted. Registered
 * validating handlers may veto that text. The neighbour then gets the text, unless vetoed, and
 * focus.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using System.Drawing;
using System.Resources;
using System.Threading;
using System.Drawing.Drawing2D;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Resources;

namespace AmaCore
{
	[ComVisible(true)]
	public class DatePickerControl : UserControl
	{
		[AccessedThroughProperty("Popup")]
		private CalendarPopup popup;
		private CommonHelpers.DateMode dateFormat;
		private ValidatingHandler validatingHandler;
		private IContainer components;
		[AccessedThroughProperty("IconBox")]
		private PictureBox iconBox;

		private CalendarPopup Popup
		{
			get
			{
				return this.popup;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				FormClosedEventHandler formClosedEventHandler = new FormClosedEventHandler(this.Popup_FormClosed);
				CalendarPopup current = this.popup;
				if (current != null)
				{
					current.FormClosed -= formClosedEventHandler;
				}
				this.popup = value;
				current = this.popup;
				if (current != null)
				{
					current.FormClosed += formClosedEventHandler;
				}
			}
		}

		public void AddValidatingHandler(ValidatingHandler handler)
		{
			// Lock-free add: the combined delegate is stored only if the field still holds the
			// value it was built from. Otherwise the loop retries with the newer value. Removal
			// below follows the same pattern.
			ValidatingHandler current = this.validatingHandler;
			ValidatingHandler previous;
			do
			{
				previous = current;
				ValidatingHandler combined = (ValidatingHandler)Delegate.Combine(previous, handler);
				current = Interlocked.CompareExchange<ValidatingHandler>(ref this.validatingHandler, combined, previous);
			}
			while (current != previous);
		}

		public void RemoveValidatingHandler(ValidatingHandler handler)
		{
			ValidatingHandler current = this.validatingHandler;
			ValidatingHandler previous;
			do
			{
				previous = current;
				ValidatingHandler remaining = (ValidatingHandler)Delegate.Remove(previous, handler);
				current = Interlocked.CompareExchange<ValidatingHandler>(ref this.validatingHandler, remaining, previous);
			}
			while (current != previous);
		}

		public DatePickerControl()
		{
			base.Load += delegate(object sender, EventArgs e)
			{
				this.DrawIcon();
			};
			this.dateFormat = CommonHelpers.DateMode.Short;
			this.InitializeComponent();
			// Lets the control be resized freely and keeps it from being selected itself.
			this.SetStyle(ControlStyles.FixedHeight, false);
			this.SetStyle(ControlStyles.FixedWidth, false);
			this.SetStyle(ControlStyles.Selectable, false);
		}

		protected override void Dispose(bool disposing)
		{
			bool flag = disposing && this.components != null;
			if (flag)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		internal virtual PictureBox IconBox
		{
			get
			{
				return this.iconBox;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				EventHandler eventHandler = new EventHandler(this.IconBox_Click);
				PictureBox pictureBox = this.iconBox;
				if (pictureBox != null)
				{
					pictureBox.Click -= eventHandler;
				}
				this.iconBox = value;
				pictureBox = this.iconBox;
				if (pictureBox != null)
				{
					pictureBox.Click += eventHandler;
				}
			}
		}

		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			new ResourceManager(typeof(DatePickerControl));
			this.IconBox = new PictureBox();
			this.SuspendLayout();
			this.IconBox.Dock = DockStyle.Fill;
			this.IconBox.Location = new Point(0, 0);
			this.IconBox.Name = StringTable.Mc();
			this.IconBox.Size = new Size(16, 16);
			this.IconBox.TabIndex = 0;
			this.IconBox.TabStop = false;
			this.Controls.AddRange(new Control[]
			{
				this.IconBox
			});
			this.Name = StringTable.MD();
			this.Size = new Size(16, 16);
			this.ResumeLayout(false);
		}

		private void DrawIcon()
		{
			// The resource bitmap is disposed after use, while the scaled copy stays owned by
			// IconBox.Image. The scale uses IconBox's size at Load time.
			Bitmap bitmap = (Bitmap)new ResourceManager(typeof(DatePickerControl)).GetObject(StringTable.MC());
			using (bitmap)
			{
				Bitmap scaled = new Bitmap(this.IconBox.Width, this.IconBox.Height);
				using (Graphics graphics = Graphics.FromImage(scaled))
				{
					// Nearest-neighbour sampling keeps pixel edges sharp when the small icon is
					// enlarged.
					graphics.InterpolationMode = InterpolationMode.NearestNeighbor;
					graphics.DrawImage(bitmap, new Rectangle(Point.Empty, scaled.Size));
					this.IconBox.Image = scaled;
				}
			}
		}

		private Control FindTargetControl()
		{
			// Probes one control-width to the left of this control's left edge, at mid height. For
			// a 16x16 control that is the local point (-16, 8). The point is then mapped into the
			// container's client coordinates, using the parent form when there is no direct
			// parent.
			Point point = base.PointToScreen(new Point(0 - base.Width, base.Height / 2));
			Control result;
			if (base.Parent == null)
			{
				result = base.ParentForm.GetChildAtPoint(base.ParentForm.PointToClient(point));
			}
			else
			{
				result = base.Parent.GetChildAtPoint(base.Parent.PointToClient(point));
			}
			return result;
		}

		private bool IsReadOnly(Control control)
		{
			bool result;
			bool flag = control is TextBox;
			if (flag)
			{
				// A TextBox counts as read-only if ReadOnly is set or it is disabled. Any other
				// control counts only when disabled.
				result = (((TextBox)control).ReadOnly || !control.Enabled);
			}
			else
			{
				result = !control.Enabled;
			}
			return result;
		}

		private void IconBox_Click(object sender, EventArgs e)
		{
			Control c = this.FindTargetControl();
			bool flag = c != null && !this.IsReadOnly(c);
			if (flag)
			{
				bool flag2 = this.Popup == null;
				if (flag2)
				{
					this.Popup = new CalendarPopup();
					// Opens the popup at the target's bottom-right corner.
					this.Popup.DesktopLocation = c.PointToScreen(new Point(c.DisplayRectangle.Width, c.DisplayRectangle.Height));
					this.Popup.Visible = true;
					this.Popup.Font = new Font(c.Font, FontStyle.Regular);
					// If the target's text is not a valid date, the popup keeps the calendar's own
					// default selection.
					bool flag3 = CommonHelpers.IsValidDate(c.Text, this.dateFormat);
					if (flag3)
					{
						this.Popup.SelectedDate = CommonHelpers.ParseDate(c.Text, this.dateFormat);
					}
					this.Popup.Activate();
				}
				else
				{
					this.Popup.Close();
				}
			}
		}

		private void Popup_FormClosed(object sender, EventArgs e)
		{
			bool flag = this.Popup != null && this.Popup.DialogResult == DialogResult.OK;
			if (flag)
			{
				// The target is found again at close time rather than remembered from the click.
				Control control = this.FindTargetControl();
				bool flag2 = control != null && !this.IsReadOnly(control);
				if (flag2)
				{
					string text = CommonHelpers.FormatDate(this.Popup.SelectedDate, this.dateFormat);
					bool flag3 = true;
					// The text goes to every handler with apply starting true. Because apply is
					// passed by reference, each handler sees the value left by the one before, and
					// the last value decides.
					ValidatingHandler handler = this.validatingHandler;
					if (handler != null)
					{
						handler(text, ref flag3);
					}
					bool flag4 = flag3;
					if (flag4)
					{
						control.Text = text;
					}
					// Focus returns to the target even when the text was vetoed.
					control.Focus();
				}
			}
			this.Popup = null;
		}

		public CommonHelpers.DateMode DateFormat
		{
			get
			{
				return this.dateFormat;
			}
			set
			{
				this.dateFormat = value;
			}
		}

		/// <summary>
		/// Handlers receive the proposed date text and set apply to false to keep the target's
		/// current text.
		/// </summary>
		public delegate void ValidatingHandler(string text, ref bool apply);
	}
}
