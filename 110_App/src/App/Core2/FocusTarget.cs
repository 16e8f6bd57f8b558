/*
 * Stores a panel with two strings, a flag, a further string and an optional control. Focus moves
 * keyboard focus to that control when one was given, and to the panel otherwise.
 */
using System.Windows.Forms;
using App.Resources;

namespace App.Core2
{
    public class FocusTarget
    {
        public Panel Anchor;
        public string Title;
        public string Hint;
        public bool AutoFocus;

        public string Caption;

        public Control FallbackControl;

        public FocusTarget()
        {
        }

        /// <summary>
        /// Each shorter constructor chains to the six-argument one. The second and third arguments
        /// go to Title and Hint, the bool to AutoFocus (default true), the fifth to Caption, and
        /// the control to FallbackControl (default null).
        /// </summary>
        public FocusTarget(Panel p) : this(p, StringTable.ao(), StringTable.ao())
        {
        }
        public FocusTarget(Panel p, string OldColor, string NewColor)
          : this(p, OldColor, NewColor, true)
        {
        }
        public FocusTarget(Panel p, string OldColor, string NewColor, bool hideOnDeactivate)
          : this(p, OldColor, NewColor, hideOnDeactivate, StringTable.lv(), (Control)null)
        {
        }
        public FocusTarget(Panel p, string OldColor, string NewColor, bool hideOnDeactivate, string FontName)
          : this(p, OldColor, NewColor, hideOnDeactivate, FontName, (Control)null)
        {
        }
        public FocusTarget(Panel p, string OldColor, string NewColor, Control focusedControl)
          : this(p, OldColor, NewColor, true, StringTable.lv(), focusedControl)
        {
        }
        public FocusTarget(Panel p, string OldColor, string NewColor, bool hideOnDeactivate, string FontName, Control focusedControl)
        {
            this.Anchor = p;
            this.Title = OldColor;
            this.Hint = NewColor;
            this.AutoFocus = hideOnDeactivate;
            this.Caption = FontName;
            this.FallbackControl = focusedControl;
        }

        public void Focus()
        {
            // With no fallback control, Anchor must be non-null or Focus throws.
            if (this.FallbackControl != null)
                this.FallbackControl.Focus();
            else
                this.Anchor.Focus();
        }
    }
}
