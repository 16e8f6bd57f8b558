/*
 * A small image control that opens a calendar popup for whatever control sits just to its left,
 * found by hit-testing a point 16 pixels left of the control's vertical middle. A click on the
 * image builds the popup under that control and seeds it with the control's text parsed as a date,
 * falling back to now. A click while a popup exists closes it instead. When the popup closes with
 * OK, the date is written back in short date form and the control is focused. _popup is cleared
 * after every close, so the next click builds a fresh popup.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace OBVEVO.Common.CS.UI.Controls
{
	/// <summary>
	/// Summary description for DatePicker1.
	/// </summary>
	public class DatePickerWF : System.Windows.Forms.UserControl
	{
		protected FormCalendarPopup _popup;
		private System.Windows.Forms.PictureBox PictureBox1;
		private System.ComponentModel.Container components = null;

		public DatePickerWF()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// Prevent Autosizing
			SetStyle( ControlStyles.FixedHeight, true );
			SetStyle( ControlStyles.FixedWidth, true );
			SetStyle( ControlStyles.Selectable, false );
		}

		
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DatePickerWF));
			this.PictureBox1 = new System.Windows.Forms.PictureBox();
			this.SuspendLayout();
			// 
			// PictureBox1
			// 
			this.PictureBox1.Image = ((System.Drawing.Bitmap)(resources.GetObject("PictureBox1.Image")));
			this.PictureBox1.Name = "PictureBox1";
			this.PictureBox1.Size = new System.Drawing.Size(16, 16);
			this.PictureBox1.TabIndex = 0;
			this.PictureBox1.TabStop = false;
			this.PictureBox1.Click += new System.EventHandler(this.PictureBox1_Click);
			// 
			// DatePicker1
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.PictureBox1});
			this.Name = "DatePicker1";
			this.Size = new System.Drawing.Size(16, 16);
			this.ResumeLayout(false);

		}
		
		private Control GetMyTextControl()
		{
			// For a 16-pixel-high picker this is client point (-16, 8), converted to screen
			// coordinates so it can be mapped into the parent's client space.
			Point pt = PointToScreen(new Point(-16, this.Height/2));
			if (Parent == null) 
			{
				return ParentForm.GetChildAtPoint(ParentForm.PointToClient(pt));
			}
			else 
			{
				// GetChildAtPoint yields null when nothing is there, which the callers treat as
				// "no target".
				return Parent.GetChildAtPoint(Parent.PointToClient(pt));
			}
		}

		/// <summary>
		/// A TextBox counts as locked when read-only or disabled; any other control only when
		/// disabled.
		/// </summary>
		private bool IsMyControlReadOnly(Control ctl)
		{
			if (ctl is TextBox)
			{
				return (((TextBox)ctl).ReadOnly || !ctl.Enabled);
			}		
			else 
			{
				return (!ctl.Enabled);
			}
		}

		private void PictureBox1_Click(object sender, System.EventArgs e)
		{
			Control ctl = GetMyTextControl();
			if(ctl == null) 
			{
				return;
			}
			if(IsMyControlReadOnly(ctl)) 
			{
				return;
			}
			if(_popup == null) 
			{
				_popup = new FormCalendarPopup();
				// The popup opens at the target's bottom-left corner in screen coordinates.
				_popup.DesktopLocation = ctl.PointToScreen(new Point(0, ctl.DisplayRectangle.Height));
				_popup.Visible = true;
				_popup.Font = new Font(ctl.Font, FontStyle.Regular);
				try 
				{
					// Any parse failure, including empty text, lands in the catch and shows today.
					_popup.Value =  DateTime.Parse(ctl.Text);
				}
				catch 
				{
					_popup.Value = DateTime.Now;
				}
				_popup.Activate();
				
				_popup.Closed += new EventHandler(this.Popup_Closed);
			}
			else 
			{
				_popup.Close();
			}
		}

		private void Popup_Closed(object sender, EventArgs e) 
		{
			if (_popup != null) 
			{
				// Only Enter or a date selection sets OK; Escape or losing activation leaves the
				// text unchanged.
				if (_popup.DialogResult == DialogResult.OK) 
				{
					// The target is looked up again at close time, so it must still be at the same
					// spot beside the picker.
					Control ctl = GetMyTextControl();
					if(ctl != null && !IsMyControlReadOnly(ctl)) 
					{
						try 
						{
							ctl.Text = _popup.Value.ToShortDateString();
						}
						catch 
						{
							ctl.Text = string.Empty;
						}
						ctl.Focus();
					}
				}
			}
			_popup = null;
		}

		#region Popup-calss
		/// <summary>
		/// The actual alendar form.
		/// </summary>
		protected class FormCalendarPopup : Form 
		{
			private MonthCalendar _calendar;
		
			protected override void Dispose(bool disposing)
			{
				base.Dispose(false);
			}

			public FormCalendarPopup()
			{
				_calendar = new MonthCalendar();
				_calendar.SizeChanged += new EventHandler(this.Calendar_SizeChanged);
				_calendar.DateSelected += new DateRangeEventHandler(this.Calendar_DateSelected);
				_calendar.KeyDown += new KeyEventHandler(this.Calendar_KeyDown);
				// A one-day selection keeps the Value getter, which reads SelectionStart, in step
				// with what the user picked.
				_calendar.MaxSelectionCount = 1;

				this.ShowInTaskbar = false;
				this.StartPosition = FormStartPosition.Manual;
				this.FormBorderStyle = FormBorderStyle.FixedSingle;
				this.ControlBox = false;

				this.Controls.Add(_calendar);
				// The form is sized to the calendar, and Calendar_SizeChanged keeps it that way.
				Width = _calendar.Width;
				Height = _calendar.Height;
			}

			/// <summary>
			/// Clicking anywhere outside the popup dismisses it without a result.
			/// </summary>
			protected override void OnDeactivate(EventArgs e)
			{
				this.Close ();
			}

			private void Calendar_SizeChanged(object sender, EventArgs e)
			{
				Width = _calendar.Width;
				Height = _calendar.Height;
			}

			private void Calendar_DateSelected(object sender, DateRangeEventArgs e)
			{
				DialogResult = DialogResult.OK;
				Close();
			}
			private void Calendar_KeyDown(object sender, KeyEventArgs e)
			{
				Keys key = e.KeyCode;
				if (key == Keys.Return)
				{
					DialogResult = DialogResult.OK;
					Close();
				}
				else if(key == Keys.Escape)
				{
					Close();
				}
			}

			public DateTime Value
			{
				get
				{
					// Date drops the time part, so the value written back is midnight of the
					// chosen day.
					return _calendar.SelectionStart.Date;
				}

				set
				{
					_calendar.SelectionStart = value;
					_calendar.SelectionEnd = value;
				}
			}
		}
		#endregion Popup-class
	}
}
