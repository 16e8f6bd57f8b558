/*
 * Asks the user for one line of text and returns it trimmed, or an empty string on cancel.
 * ShowInput and ShowInputWithCheckBox configure a fresh dialog, load the duplicate list and flags
 * before setting the text, and then show it. Every text change reruns ValidateInput, and OK is
 * enabled only when the validator reports nothing. On Load, text that already parses as a short
 * date switches the dialog into date mode, with a picker beside a narrower box, and validation
 * then checks the date format instead of duplicates. The checkbox variant also returns the box's
 * checked state through its ref parameter.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using App.Resources;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace AmaCore
{
    [ComVisible(true)]
    public class InputDialog : Form
    {

        private IContainer components;

        [AccessedThroughProperty("txtParam")]
        private TextBox _txtParam;

        [AccessedThroughProperty("btnOK")]
        private Button _btnOK;

        [AccessedThroughProperty("btnCancel")]
        private Button _btnCancel;

        [AccessedThroughProperty("dtPicker")]
        private DatePickerControl _dtPicker;

        [AccessedThroughProperty("tipValidation")]
        private ToolTip _tipValidation;

        [AccessedThroughProperty("cbNonVoting")]
        private CheckBox _cbNonVoting;

        /// <summary>
        /// Only chooses which duplicate message ValidateInput shows.
        /// </summary>
        internal bool IsNonVoting;

        /// <summary>
        /// When set, Load keeps the date picker hidden even for date-like text, so validation stays
        /// on the duplicate and required checks.
        /// </summary>
        internal bool SkipValidation;

        /// <summary>
        /// Lower-cased copy built by SetExistingValues; while it is null and the picker is hidden,
        /// ValidateInput runs no check at all.
        /// </summary>
        internal List<string> ExistingValues;

        public InputDialog()
      {
            // Load is subscribed here but fires only when the dialog is shown, so it sees the text
            // set before ShowDialog.
            Load += InputDialog_Load;
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if ((disposing && (components != null)))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        public virtual TextBox GetInputBox() => _txtParam;

        /// <summary>
        /// Moves the TextChanged validation handler to the new box. InitializeComponent calls this
        /// and SetOkButton before assigning the box's text, so the handler's GetOkButton() is
        /// already non-null when that first TextChanged fires.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        public virtual void SetInputBox(TextBox value)
        {
            EventHandler handler = new EventHandler(InputBox_TextChanged);
            var current = _txtParam;
            if ((current != null))
            {
                current.TextChanged -= handler;
            }
            _txtParam = value;
            current = _txtParam;
            if ((current != null))
            {
                current.TextChanged += handler;
            }
        }

        internal virtual Button GetOkButton() => _btnOK;

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetOkButton(Button value) => _btnOK = value;

        internal virtual Button GetCancelButton() => _btnCancel;

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetCancelButton(Button value) => _btnCancel = value;

        internal virtual DatePickerControl GetDatePicker() => _dtPicker;

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetDatePicker(DatePickerControl value) => _dtPicker = value;

        internal virtual ToolTip GetToolTip() => _tipValidation;

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetToolTip(ToolTip value) => _tipValidation = value;

        public virtual CheckBox GetNonVotingCheckBox() => _cbNonVoting;

        [MethodImpl(MethodImplOptions.Synchronized)]
        public virtual void SetNonVotingCheckBox(CheckBox value) => _cbNonVoting = value;

        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            components = new Container();
            this.SetInputBox(new TextBox());
            this.SetOkButton(new Button());
            this.SetCancelButton(new Button());
            this.SetDatePicker(new DatePickerControl());
            this.SetNonVotingCheckBox(new CheckBox());
            this.SetToolTip(new ToolTip(components));
            SuspendLayout();
            this.GetInputBox().Location = new Point(8, 10);
            this.GetInputBox().MaxLength = 255;
            this.GetInputBox().Name = StringTable.InputBoxName();
            this.GetInputBox().Size = new Size(388, 21);
            this.GetInputBox().TabIndex = 0;
            this.GetInputBox().Text = StringTable.InputBoxText();
            this.GetOkButton().Anchor = (AnchorStyles)(AnchorStyles.Bottom | AnchorStyles.Right);
            this.GetOkButton().DialogResult = DialogResult.OK;
            this.GetOkButton().FlatStyle = FlatStyle.System;
            this.GetOkButton().Location = new Point(408, 8);
            this.GetOkButton().Name = StringTable.OkButtonName();
            this.GetOkButton().Size = new Size(96, 24);
            this.GetOkButton().TabIndex = 1;
            this.GetOkButton().Text = StringTable.CachedString865();
            this.GetCancelButton().Anchor = (AnchorStyles)(AnchorStyles.Bottom | AnchorStyles.Right);
            this.GetCancelButton().DialogResult = DialogResult.Cancel;
            this.GetCancelButton().FlatStyle = FlatStyle.System;
            this.GetCancelButton().Location = new Point(408, 40);
            this.GetCancelButton().Name = StringTable.CancelButtonName();
            this.GetCancelButton().Size = new Size(96, 24);
            this.GetCancelButton().TabIndex = 2;
            this.GetCancelButton().Text = StringTable.CachedString792();
            this.GetDatePicker().DateFormat = CommonHelpers.DateMode.Short;
            this.GetDatePicker().Location = new Point(247, 12);
            this.GetDatePicker().Name = StringTable.DatePickerName();
            this.GetDatePicker().Size = new Size(16, 16);
            this.GetDatePicker().TabIndex = 6;
            this.GetDatePicker().Visible = false;
            this.GetNonVotingCheckBox().AutoSize = true;
            this.GetNonVotingCheckBox().FlatStyle = FlatStyle.System;
            this.GetNonVotingCheckBox().Location = new Point(8, 40);
            this.GetNonVotingCheckBox().Name = StringTable.NonVotingCheckBoxName();
            this.GetNonVotingCheckBox().Size = new Size(159, 18);
            this.GetNonVotingCheckBox().TabIndex = 7;
            this.GetNonVotingCheckBox().Text = StringTable.NonVotingCheckBoxText();
            this.GetNonVotingCheckBox().UseVisualStyleBackColor = true;
            this.GetNonVotingCheckBox().Visible = false;
            this.GetToolTip().AutoPopDelay = 5000;
            this.GetToolTip().InitialDelay = 500;
            this.GetToolTip().ReshowDelay = 500;
            AcceptButton = GetOkButton();
            AutoScaleMode = AutoScaleMode.Font;
            AutoScaleBaseSize = new Size(5, 14);
            CancelButton = GetCancelButton();
            ClientSize = new Size(510, 71);
            Controls.Add(GetDatePicker());
            Controls.Add(GetCancelButton());
            Controls.Add(GetOkButton());
            Controls.Add(GetInputBox());
            Controls.Add(GetNonVotingCheckBox());
            Font = new Font(StringTable.FontName(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte)(204));
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = StringTable.InputDialogName();
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = StringTable.InputDialogTitle();
            ResumeLayout(false);
        }

        /// <summary>
        /// The flags and duplicate list are applied before the text, so the TextChanged validation
        /// triggered by that assignment already sees them. The date picker is still hidden at that
        /// point because Load has not run.
        /// </summary>
        public static string ShowInput(
          IWin32Window owner,
          string caption,
          string text,
          bool isNonVoting = false,
          List<string> existingValues = null,
          bool skipValidation = false)
        {
            InputDialog dialog = new InputDialog();
            dialog.IsNonVoting = isNonVoting;
            dialog.SkipValidation = skipValidation;
            dialog.Text = caption;
            if (existingValues != null)
            {
                dialog.SetExistingValues(existingValues);
            }

            dialog.GetInputBox().Text = text;
            // Both operands of | are evaluated and ShowDialog runs first. Cancel or an exactly
            // empty box gives an empty string, otherwise the trimmed text: "  abc " becomes "abc",
            // and "   " also ends up empty.
            return dialog.ShowDialog(owner) == DialogResult.Cancel | Operators.CompareString(dialog.GetInputBox().Text, string.Empty, false) == 0 ? string.Empty : dialog.GetInputBox().Text.Trim();
        }

        /// <summary>
        /// Follows the same flow as ShowInput with SkipValidation forced off. The checkbox is shown
        /// only when showCheckBox is true and starts from the caller's isChecked.
        /// </summary>
        public static string ShowInputWithCheckBox(
          IWin32Window owner,
          string caption,
          string text,
          ref bool isChecked,
          bool isNonVoting = false,
          List<string> existingValues = null,
          bool showCheckBox = false)
        {
            InputDialog dialog = new InputDialog();
            dialog.IsNonVoting = isNonVoting;
            dialog.SkipValidation = false;
            dialog.Text = caption;
            if (existingValues != null)
            {
                dialog.SetExistingValues(existingValues);
            }

            dialog.GetInputBox().Text = text;
            dialog.GetNonVotingCheckBox().Visible = showCheckBox;
            dialog.GetNonVotingCheckBox().Checked = isChecked;
            if (dialog.ShowDialog(owner) == DialogResult.Cancel | Operators.CompareString(dialog.GetInputBox().Text, string.Empty, false) == 0)
            {
                return string.Empty;
            }
            // Written back only on an accepted, non-empty entry, so on cancel the caller's
            // isChecked stays as it was passed in.
            isChecked = dialog.GetNonVotingCheckBox().Checked;
            return dialog.GetInputBox().Text.Trim();
        }

        private void InputDialog_Load(object sender, EventArgs e)
        {
            // Because of |, IsValidDate is evaluated even when SkipValidation is set. Either a
            // non-date or the skip flag keeps the picker hidden.
            if (!CommonHelpers.IsValidDate(GetInputBox().Text.Trim(), CommonHelpers.DateMode.Short) | SkipValidation)
            {
                this.GetDatePicker().Visible = false;
            }
            else
            {
                this.GetDatePicker().Visible = true;
                // The box shrinks from 388 to 234 pixels and so ends at x=242, just left of the
                // picker at x=247, while the form loses 136 pixels of width. checked makes an
                // underflow throw OverflowException instead of wrapping.
                GetInputBox().Width = 234;
                this.Width = checked(this.Width - 136);
            }
        }

        /// <summary>
        /// Lower-cases each entry so the lookup in ValidateInput ignores case: "Alpha" in the list
        /// matches a typed " alpha ". values must not be null, which both callers above check.
        /// </summary>
        public void SetExistingValues(List<string> values) => ExistingValues = values.Select(value => value.ToString().ToLower()).ToList();

        /// <summary>
        /// A new validator is built on each call, so errors from earlier keystrokes are not carried
        /// over. The result comes from validator.IsEmpty(), and InputBox_TextChanged uses it to
        /// enable OK.
        /// </summary>
        private bool ValidateInput()
        {
            FormValidation.ControlValidator validator = new FormValidation.ControlValidator(GetToolTip());
            if (GetDatePicker().Visible)
            {
                validator.ValidateDateText(GetInputBox(), false);
            }
            else if (ExistingValues != null)
            {
                // Trims and lower-cases the text to match the form stored by SetExistingValues.
                if (ExistingValues.Contains(GetInputBox().Text.Trim().ToLower()))
                {
                    if (IsNonVoting)
                    {
                        validator.ShowError(GetInputBox(), StringTable.DuplicateNonVotingMessage());
                    }
                    else
                    {
                        validator.ShowError(GetInputBox(), StringTable.DuplicateValueMessage());
                    }
                }
                else
                {
                    // Only text that is not a duplicate reaches the required check.
                    validator.ValidateRequired(GetInputBox(), -1, false);
                }
            }
            return validator.IsEmpty();
        }

        private void InputBox_TextChanged(object sender, EventArgs e) => GetOkButton().Enabled = ValidateInput();
    }
}
