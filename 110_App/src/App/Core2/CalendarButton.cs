/*
 * Shows a 16 by 16 calendar icon. Clicking it opens a small month-calendar popup under whatever
 * control lies just to its left, and the chosen date is written back into that control's text. The
 * target is found by screen position, not by reference, both when the popup opens and again when
 * it closes. The Popup field carries the popup's state: it is set on opening and cleared in the
 * Closed handler, so null means no popup is showing. The popup signals acceptance through
 * DialogResult, which the shown code sets to OK only on Enter or a date selection.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using App.Resources;

namespace App.Core2
{
    public class CalendarButton : UserControl
    {
        protected CalendarPopup Popup;
        private PictureBox iconBox;
        private IContainer components;

        public CalendarButton()
        {
            this.InitializeComponent();
            // Fixed height and width hold the control at the size set in InitializeComponent, and
            // turning off Selectable means the button itself cannot receive focus.
            this.SetStyle(ControlStyles.FixedHeight, true);
            this.SetStyle(ControlStyles.FixedWidth, true);
            this.SetStyle(ControlStyles.Selectable, false);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
                this.components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = (IContainer)new Container();
            this.iconBox = new PictureBox();
            this.SuspendLayout();
            ResourceManager resourceManager = new ResourceManager(typeof(CalendarButton));
            this.iconBox.Image = (Image)resourceManager.GetObject(StringTable.MC());
            this.iconBox.Name = StringTable.Mc();
            this.iconBox.Size = new Size(16, 16);
            this.iconBox.TabIndex = 0;
            this.iconBox.TabStop = false;
            this.iconBox.Click += new EventHandler(this.OnIconClick);
            this.Controls.AddRange(new Control[1]
            {
        (Control) this.iconBox
            });
            this.Name = StringTable.MD();
            this.Size = new Size(16, 16);
            this.ResumeLayout(false);
        }

        private Control FindTargetControl()
        {
            // Picks a point 16 pixels left of the button's left edge at half its height. With the
            // button at x=100 in its parent, the point lands at x=84, inside whatever control sits
            // there.
            Point point = this.PointToScreen(new Point(-16, this.Height / 2));
            // GetChildAtPoint searches only direct children and returns null when nothing is at
            // the point; callers then do nothing.
            return this.Parent != null ? this.Parent.GetChildAtPoint(this.Parent.PointToClient(point)) : this.ParentForm.GetChildAtPoint(this.ParentForm.PointToClient(point));
        }

        private bool IsReadOnly(Control control)
        {
            // A TextBox counts as read-only when ReadOnly is set or it is disabled; any other
            // control counts only when disabled.
            return control is TextBox tb ? tb.ReadOnly || !control.Enabled : !control.Enabled;
        }

        private void OnIconClick(object sender, EventArgs e)
        {
            Control control = this.FindTargetControl();
            if (control == null || this.IsReadOnly(control))
                return;
            // A click with no popup open creates and shows one. Otherwise the click closes the
            // current popup, and OnPopupClosed then clears the field.
            if (this.Popup == null)
            {
                this.Popup = new CalendarPopup();
                this.Popup.DesktopLocation = control.PointToScreen(new Point(0, control.DisplayRectangle.Height));
                this.Popup.Visible = true;
                this.Popup.Font = new Font(control.Font, FontStyle.Regular);
                try
                {
                    // Starts on the date already in the field, parsed with the current culture.
                    // Empty or unparsable text makes Parse throw, and the popup falls back to now.
                    this.Popup.SetSelectedDate(DateTime.Parse(control.Text));
                }
                catch
                {
                    this.Popup.SetSelectedDate(DateTime.Now);
                }
                this.Popup.Activate();
                this.Popup.Closed += new EventHandler(this.OnPopupClosed);
            }
            else
                this.Popup.Close();
        }

        private void OnPopupClosed(object sender, EventArgs e)
        {
            // Only an OK result writes back. Escape and loss of activation close the popup without
            // setting DialogResult, so the field stays unchanged.
            if (this.Popup != null && this.Popup.DialogResult == DialogResult.OK)
            {
                Control control = this.FindTargetControl();
                if (control != null && !this.IsReadOnly(control))
                {
                    try
                    {
                        // ToShortDateString writes in the current culture, the same culture
                        // DateTime.Parse reads with when the popup next opens.
                        control.Text = this.Popup.GetSelectedDate().ToShortDateString();
                    }
                    catch
                    {
                        control.Text = string.Empty;
                    }
                    control.Focus();
                }
            }
            // Cleared on every close, accepted or not, so the next click builds a fresh popup.
            this.Popup = (CalendarPopup)null;
        }

        protected class CalendarPopup : Form
        {
            private MonthCalendar calendar;

            protected override void Dispose(bool disposing)
            {
                base.Dispose(false);
            }

            public CalendarPopup()
            {
                this.calendar = new MonthCalendar();
                this.calendar.SizeChanged += new EventHandler(this.OnCalendarSizeChanged);
                this.calendar.DateSelected += new DateRangeEventHandler(this.OnDateSelected);
                this.calendar.KeyDown += new KeyEventHandler(this.OnCalendarKeyDown);
                this.calendar.MaxSelectionCount = 1;
                this.ShowInTaskbar = false;
                this.StartPosition = FormStartPosition.Manual;
                this.FormBorderStyle = FormBorderStyle.FixedSingle;
                this.ControlBox = false;
                this.Controls.Add((Control)this.calendar);
                this.Width = this.calendar.Width;
                this.Height = this.calendar.Height;
            }

            /// <summary>
            /// Closing on deactivation lets a click outside the popup dismiss it without a result.
            /// </summary>
            protected override void OnDeactivate(EventArgs e)
            {
                this.Close();
            }

            private void OnCalendarSizeChanged(object sender, EventArgs e)
            {
                this.Width = this.calendar.Width;
                this.Height = this.calendar.Height;
            }

            private void OnDateSelected(object sender, DateRangeEventArgs e)
            {
                this.DialogResult = DialogResult.OK;
                this.Close();
            }

            private void OnCalendarKeyDown(object sender, KeyEventArgs e)
            {
                switch (e.KeyCode)
                {
                    case Keys.Return:
                        this.DialogResult = DialogResult.OK;
                        this.Close();
                        break;
                    case Keys.Escape:
                        this.Close();
                        break;
                }
            }

            public DateTime GetSelectedDate()
            {
                // Returns only the date part, dropping any time of day, such as the one
                // DateTime.Now carries when the field could not be parsed.
                return this.calendar.SelectionStart.Date;
            }

            public void SetSelectedDate(DateTime date)
            {
                this.calendar.SelectionStart = date;
                this.calendar.SelectionEnd = date;
            }
        }
    }
}
