/*
 * Edits a date filter held in an IFilterCriteria object: a match-mode list filled from
 * DateMatchMode, start and end date boxes with calendar buttons, and two check boxes. Unlike a
 * control that builds its result from queryNode, GetEntry writes the controls back into the same
 * object that SetEntry received and returns it, or returns null if none was set. Only mode index 3
 * shows the end row. Changes to the mode, the date text or a check box all notify subscribers
 * added with SetChangeHandler.
 */
using System;
using System.ComponentModel;
using System.Threading;
using System.Windows.Forms;
using App.Core2;
using App.CreditorDemands;
using App.Grid;
using App.Resources;
using App.Storage;
using Reporting;

namespace App.Controls2;

public class RangeFilterControl : UserControl, IStatement, IConfigurable
{
    private QueryNode queryNode;

    private FlagChangedHandler changeHandler;

    private IContainer components;

    internal CalendarButton firstIcon;

    internal TextBox minTextBox;

    internal CalendarButton secondIcon;

    internal TextBox maxTextBox;

    private Label fromLabel;

    private Label toLabel;

    private CheckBox startCheckBox;

    private CheckBox endCheckBox;

    private ComboBox modeComboBox;

    private IFilterCriteria criteria;

    public void SetChangeHandler(FlagChangedHandler handler)
    {
        var current = changeHandler;
        FlagChangedHandler original;

        do
        {
            original = current;

            var combined = (FlagChangedHandler)Delegate.Combine(original, handler);

            current = Interlocked.CompareExchange(ref changeHandler, combined, original);
        }

        while (current != original);
    }

    public void RemoveChangeHandler(FlagChangedHandler handler)
    {
        var current = changeHandler;
        FlagChangedHandler original;

        do
        {
            original = current;

            var remaining = (FlagChangedHandler)Delegate.Remove(original, handler);

            current = Interlocked.CompareExchange(ref changeHandler, remaining, original);
        }

        while (current != original);
    }

    public RangeFilterControl()
    {
        InitializeComponent();

        // Existing items are removed first, so the list holds exactly one entry per DateMatchMode
        // value in Enum.GetValues order. GetEntry and SetEntry treat the list index and the enum
        // value as the same number.
        modeComboBox.Items.Clear();

        foreach (DateMatchMode mode in Enum.GetValues(typeof(DateMatchMode)))
        {
            modeComboBox.Items.Add(EnumDisplay.GetText(mode));
        }

        modeComboBox.TabStop = false;

        modeComboBox.SelectedItem = 0;
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }

        base.Dispose(disposing);
    }

    [System.Diagnostics.DebuggerStepThrough]
    private void InitializeComponent()
    {
        modeComboBox = new ComboBox();
        firstIcon = new CalendarButton();
        minTextBox = new TextBox();
        secondIcon = new CalendarButton();
        maxTextBox = new TextBox();
        fromLabel = new Label();
        toLabel = new Label();
        startCheckBox = new CheckBox();
        endCheckBox = new CheckBox();
        SuspendLayout();
        modeComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
        modeComboBox.Location = new System.Drawing.Point(10, 10);
        modeComboBox.Name = StringTable.ComboBoxName();
        modeComboBox.Size = new System.Drawing.Size(226, 21);
        modeComboBox.TabIndex = 1;
        modeComboBox.SelectedIndexChanged += ModeComboBox_TabIndexChanged;
        modeComboBox.SelectedIndexChanged += ModeComboBox_SelectedIndexChanged;
        firstIcon.Location = new System.Drawing.Point(344, 12);
        firstIcon.Name = StringTable.FirstIconName();
        firstIcon.Size = new System.Drawing.Size(16, 16);
        firstIcon.TabIndex = 9;
        firstIcon.TabStop = false;
        minTextBox.Location = new System.Drawing.Point(256, 10);
        minTextBox.MaxLength = 15;
        minTextBox.Name = StringTable.MinTextBoxName();
        minTextBox.Size = new System.Drawing.Size(84, 21);
        minTextBox.TabIndex = 1;
        minTextBox.Text = StringTable.DefaultText();
        minTextBox.TextChanged += MinTextBox_TextChanged;
        secondIcon.Location = new System.Drawing.Point(344, 38);
        secondIcon.Name = StringTable.SecondIconName();
        secondIcon.Size = new System.Drawing.Size(16, 16);
        secondIcon.TabIndex = 11;
        secondIcon.TabStop = false;
        maxTextBox.Location = new System.Drawing.Point(256, 36);
        maxTextBox.MaxLength = 15;
        maxTextBox.Name = StringTable.MaxTextBoxName();
        maxTextBox.Size = new System.Drawing.Size(84, 21);
        maxTextBox.TabIndex = 2;
        maxTextBox.Text = StringTable.DefaultText();
        maxTextBox.TextChanged += MaxTextBox_TextChanged;
        fromLabel.Font = new System.Drawing.Font(StringTable.FontName(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 204);
        fromLabel.Location = new System.Drawing.Point(244, 12);
        fromLabel.Name = StringTable.FromLabelName();
        fromLabel.Size = new System.Drawing.Size(16, 23);
        fromLabel.TabIndex = 12;
        fromLabel.Text = StringTable.FromLabelText();
        toLabel.Font = new System.Drawing.Font(StringTable.FontName(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 204);
        toLabel.Location = new System.Drawing.Point(236, 38);
        toLabel.Name = StringTable.CachedString938();
        toLabel.Size = new System.Drawing.Size(28, 21);
        toLabel.TabIndex = 13;
        toLabel.Text = StringTable.ToLabelText();
        startCheckBox.Location = new System.Drawing.Point(368, 11);
        startCheckBox.Name = StringTable.StartCheckBoxName();
        startCheckBox.Size = new System.Drawing.Size(80, 21);
        startCheckBox.TabIndex = 3;
        startCheckBox.Text = StringTable.CheckBoxText();
        startCheckBox.CheckedChanged += StartCheckBox_CheckedChanged;
        endCheckBox.Font = new System.Drawing.Font(StringTable.FontName(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
        endCheckBox.Location = new System.Drawing.Point(368, 37);
        endCheckBox.Name = StringTable.EndCheckBoxName();
        endCheckBox.Size = new System.Drawing.Size(80, 20);
        endCheckBox.TabIndex = 4;
        endCheckBox.Text = StringTable.CheckBoxText();
        endCheckBox.CheckedChanged += EndCheckBox_CheckedChanged;
        Controls.Add(endCheckBox);
        Controls.Add(startCheckBox);
        Controls.Add(secondIcon);
        Controls.Add(maxTextBox);
        Controls.Add(firstIcon);
        Controls.Add(minTextBox);
        Controls.Add(modeComboBox);
        Controls.Add(fromLabel);
        Controls.Add(toLabel);
        Font = new System.Drawing.Font(StringTable.FontName(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
        Name = StringTable.RangeFilterControlName();
        Size = new System.Drawing.Size(480, 68);
        ResumeLayout(false);
    }

    /// <summary>
    /// Shows the end date row only at index 3. SetEntry makes the same choice from
    /// DateMatchMode.Between, so that member must sit at position 3.
    /// </summary>
    private void ModeComboBox_SelectedIndexChanged(object sender, EventArgs e)
    {
        var isBetween = modeComboBox.SelectedIndex == 3;

        secondIcon.Visible = isBetween;
        maxTextBox.Visible = isBetween;
        fromLabel.Visible = isBetween;
        toLabel.Visible = isBetween;
        endCheckBox.Visible = isBetween;
    }

    /// <summary>
    /// This handler is subscribed to SelectedIndexChanged in InitializeComponent, not to
    /// TabIndexChanged, so it runs on every mode change.
    /// </summary>
    private void ModeComboBox_TabIndexChanged(object sender, EventArgs e)
    {
        if (changeHandler != null)
        {
            changeHandler(true);
        }
    }

    private void MinTextBox_TextChanged(object sender, EventArgs e)
    {
        if (changeHandler != null)
        {
            changeHandler(true);
        }
    }

    private void MaxTextBox_TextChanged(object sender, EventArgs e)
    {
        if (changeHandler != null)
        {
            changeHandler(true);
        }
    }

    public IReportBundle GetEntry()
    {
        if (criteria != null)
        {
            criteria.SetMatchMode((DateMatchMode)modeComboBox.SelectedIndex);
            criteria.SetStartDate(ConversionHelper.ParseDateOrDefault(minTextBox.Text, true));
            criteria.SetEndDate(ConversionHelper.ParseDateOrDefault(maxTextBox.Text, true));
            // The start check box is stored as IsNegated and the end check box as IsEnabled;
            // SetEntry reads them back in the same pairing.
            criteria.SetIsNegated(startCheckBox.Checked);
            criteria.SetIsEnabled(endCheckBox.Checked);
        }

        return (IReportBundle)criteria;
    }

    public void SetEntry(IReportBundle entry)
    {
        // The cast throws for an entry that is not an IFilterCriteria. A null entry clears
        // criteria and leaves every control as it was.
        criteria = (IFilterCriteria)entry;

        if (criteria != null)
        {
            modeComboBox.SelectedIndex = (int)criteria.GetMatchMode();
            // DateTime.MinValue stands for an unset date and is shown as an empty box.
            minTextBox.Text = criteria.GetStartDate() == DateTime.MinValue ? string.Empty : ConversionHelper.ToShortDateOrEmpty(criteria.GetStartDate());
            maxTextBox.Text = criteria.GetEndDate() == DateTime.MinValue ? string.Empty : ConversionHelper.ToShortDateOrEmpty(criteria.GetEndDate());

            var isBetween = criteria.GetMatchMode() == DateMatchMode.Between;

            maxTextBox.Visible = isBetween;
            secondIcon.Visible = isBetween;
            endCheckBox.Visible = isBetween;

            startCheckBox.CheckState = criteria.GetIsNegated() ? CheckState.Checked : CheckState.Unchecked;
            endCheckBox.CheckState = criteria.GetIsEnabled() ? CheckState.Checked : CheckState.Unchecked;
        }
    }

    public QueryNode GetDetails()
    {
        return queryNode;
    }

    public void SetDetails(QueryNode details)
    {
        queryNode = details;
    }

    public int GetCount()
    {
        return 90;
    }

    public void RegisterHandler(EventHandler handler)
    {
        minTextBox.TextChanged += handler;
        maxTextBox.TextChanged += handler;
    }

    /// <summary>
    /// Follows the same order as the numeric control: required rules on both boxes, then a date
    /// range check on each. The start box takes tab index 1 when the validator is non-empty after
    /// its own check; the end box takes it when the validator only becomes non-empty after the end
    /// check.
    /// </summary>
    public void BindValidator(FormValidator validator)
    {
        validator.RequireValue(minTextBox);
        validator.RequireValue(maxTextBox);

        validator.CheckDateNotOutOfRange(minTextBox);

        var startInvalid = !validator.IsEmpty();

        if (startInvalid)
        {
            SetTabOrder(true);
        }

        validator.CheckDateNotOutOfRange(maxTextBox);

        if (!validator.IsEmpty() & !startInvalid)
        {
            SetTabOrder(false);
        }
    }

    private void SetTabOrder(bool startFirst)
    {
        minTextBox.TabIndex = startFirst ? 1 : 2;
        maxTextBox.TabIndex = startFirst ? 2 : 1;
    }

    /// <summary>
    /// A checked start box disables the start text box, but GetEntry still parses whatever text it
    /// holds.
    /// </summary>
    private void StartCheckBox_CheckedChanged(object sender, EventArgs e)
    {
        minTextBox.Enabled = !startCheckBox.Checked;

        if (changeHandler != null)
        {
            changeHandler(true);
        }
    }

    /// <summary>
    /// Mirrors the start check box, but for the end text box.
    /// </summary>
    private void EndCheckBox_CheckedChanged(object sender, EventArgs e)
    {
        maxTextBox.Enabled = !endCheckBox.Checked;

        if (changeHandler != null)
        {
            changeHandler(true);
        }
    }
}
