/*
 * A LinkLabel that shows a date between optional leading and trailing text, with only the date
 * part clickable. Clicking the link toggles a CalendarPopup placed under the label. When the popup
 * closes with OK, the picked date is formatted, passed through the Text setter and parsed again
 * with DateFormat. The setters of TextBefore, TextAfter and SelectedDate each rebuild the
 * displayed text through UpdateText.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Resources;
using System.Drawing.Drawing2D;
using System.Globalization;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Resources;

namespace AmaCore
{
	[ComVisible(true)]
	public class DateLinkLabel : LinkLabel
	{
		[AccessedThroughProperty("Popup")]
		private CalendarPopup popup;
		private DateTimeStyles dateStyles;
		private CultureInfo culture;
		private string dateFormat;
		private string textBefore;
		private string textAfter;
		private DateTime selectedDate;

		public DateLinkLabel()
		{
			this.dateStyles = DateTimeStyles.None;
			this.culture = CultureInfo.InvariantCulture;
			this.DateFormat = StringTable.ci();
			this.textBefore = string.Empty;
			this.textAfter = string.Empty;
			// Starts on today's date with no time part.
			this.selectedDate = DateTime.Now.Date;
		}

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

		public string DateFormat
		{
			get
			{
				return this.dateFormat;
			}
			set
			{
				// Changing the format does not rebuild the displayed text. It takes effect at the
				// next UpdateText.
				this.dateFormat = value;
			}
		}

		public string TextBefore
		{
			get
			{
				return this.textBefore;
			}
			set
			{
				this.textBefore = value;
				this.UpdateText();
			}
		}

		public string TextAfter
		{
			get
			{
				return this.textAfter;
			}
			set
			{
				this.textAfter = value;
				this.UpdateText();
			}
		}

		public DateTime SelectedDate
		{
			get
			{
				// The stored value may carry a time, but callers only ever see its date part.
				return this.selectedDate.Date;
			}
			set
			{
				this.selectedDate = value;
				this.UpdateText();
			}
		}

		public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				string text = value;
				string format = this.DateFormat;
				CultureInfo provider = this.culture;
				DateTimeStyles styles = this.dateStyles;
				DateTime now = this.SelectedDate;
				DateTime parsed;
				// Assigned text is parsed exactly with DateFormat under the invariant culture. If
				// parsing fails, the current date is kept. In both cases the label text is rebuilt
				// rather than taking the assigned string.
				if (DateTime.TryParseExact(text, format, provider, styles, out parsed))
				{
					now = parsed;
				}
				this.SelectedDate = now;
			}
		}

		protected override void OnLinkClicked(LinkLabelLinkClickedEventArgs e)
		{
			base.OnLinkClicked(e);
			this.TogglePopup();
		}

		protected override void OnTextChanged(EventArgs e)
		{
			// Text that no longer contains the formatted date, such as a string written straight
			// to the base, is replaced by a rebuilt one. UpdateText's assignment to base.Text
			// re-enters this handler.
			bool flag = base.Text.Contains(this.SelectedDate.ToString(this.DateFormat));
			if (flag)
			{
				base.OnTextChanged(e);
			}
			else
			{
				this.UpdateText();
			}
		}

		private void UpdateText()
		{
			base.Text = string.Format(StringTable.st(), this.textBefore, this.SelectedDate.ToString(this.DateFormat), this.textAfter);
			// The link starts right after textBefore and is as long as the date string, so only
			// the date responds to clicks.
			base.LinkArea = new LinkArea(this.textBefore.Length, this.SelectedDate.ToString(this.DateFormat).Length);
		}

		private void Popup_FormClosed(object sender, EventArgs e)
		{
			bool flag = this.Popup != null && this.Popup.DialogResult == DialogResult.OK;
			if (flag)
			{
				this.Text = this.Popup.SelectedDate.ToString(this.DateFormat, this.culture);
			}
			// Clearing the property detaches the FormClosed handler, so the next click opens a
			// fresh popup.
			this.Popup = null;
		}

		private void TogglePopup()
		{
			bool flag = this.Popup == null;
			if (flag)
			{
				this.Popup = new CalendarPopup();
				// Puts the popup's top-left corner at the label's bottom-left corner on screen.
				this.Popup.DesktopLocation = base.PointToScreen(new Point(0, base.DisplayRectangle.Height));
				this.Popup.Visible = true;
				this.Popup.Font = new Font(this.Font, FontStyle.Regular);
				this.Popup.SelectedDate = this.SelectedDate;
				this.Popup.Activate();
			}
			else
			{
				this.Popup.Close();
			}
		}
	}
}
