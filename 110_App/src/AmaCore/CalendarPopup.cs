/*
 * A borderless form outside the taskbar that holds one MonthCalendar and works as a drop-down date
 * picker. The form keeps its size equal to the calendar's. It closes itself on a date click,
 * Enter, Escape or loss of activation. Only a date click or Enter set DialogResult to OK, so an
 * owner listens for FormClosed and reads SelectedDate only when the result is OK.
 */
using System;
using System.Windows.Forms;
using System.Resources;
using System.Drawing.Drawing2D;
using System.Globalization;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;

namespace AmaCore
{
	internal class CalendarPopup : Form
	{
		[AccessedThroughProperty("Calendar")]
		private MonthCalendar calendar;

		internal virtual MonthCalendar Calendar
		{
			get
			{
				return this.calendar;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				// Handlers are detached from the old calendar before they are attached to the new
				// one, so replacing the control never leaves its events feeding this form twice.
				EventHandler eventHandler = new EventHandler(this.Calendar_SizeChanged);
				DateRangeEventHandler dateRangeEventHandler = new DateRangeEventHandler(this.Calendar_DateSelected);
				KeyEventHandler keyEventHandler = new KeyEventHandler(this.Calendar_KeyDown);
				MonthCalendar monthCalendar = this.calendar;
				if (monthCalendar != null)
				{
					monthCalendar.SizeChanged -= eventHandler;
					monthCalendar.DateSelected -= dateRangeEventHandler;
					monthCalendar.KeyDown -= keyEventHandler;
				}
				this.calendar = value;
				monthCalendar = this.calendar;
				if (monthCalendar != null)
				{
					monthCalendar.SizeChanged += eventHandler;
					monthCalendar.DateSelected += dateRangeEventHandler;
					monthCalendar.KeyDown += keyEventHandler;
				}
			}
		}

		public CalendarPopup()
		{
			this.Calendar = new MonthCalendar();
			this.AutoScaleMode = AutoScaleMode.Inherit;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.Manual;
			this.FormBorderStyle = FormBorderStyle.None;
			this.ControlBox = false;
			base.Controls.Add(this.Calendar);
			base.Width = this.Calendar.Width;
			base.Height = this.Calendar.Height;
			// Limits selection to one day, so SelectionStart alone identifies the chosen date.
			this.Calendar.MaxSelectionCount = 1;
		}

		/// <summary>
		/// Clicking anywhere outside the popup closes it without setting DialogResult, which owners
		/// treat as a cancel.
		/// </summary>
		protected override void OnDeactivate(EventArgs e)
		{
			this.Close();
		}

		private void Calendar_SizeChanged(object sender, EventArgs e)
		{
			// Setting Font after the form is shown can resize the calendar, and this keeps the
			// form matching it.
			base.Width = this.Calendar.Width;
			base.Height = this.Calendar.Height;
		}

		private void Calendar_DateSelected(object sender, DateRangeEventArgs e)
		{
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		private void Calendar_KeyDown(object sender, KeyEventArgs e)
		{
			Keys keyCode = e.KeyCode;
			if (keyCode != Keys.Return)
			{
				if (keyCode == Keys.Escape)
				{
					this.Close();
				}
			}
			else
			{
				this.DialogResult = DialogResult.OK;
				this.Close();
			}
		}

		public DateTime SelectedDate
		{
			get
			{
				return this.Calendar.SelectionStart.Date;
			}
			set
			{
				// Start and end are both set so that the selection stays a single day.
				this.Calendar.SelectionStart = value;
				this.Calendar.SelectionEnd = value;
			}
		}
	}
}
