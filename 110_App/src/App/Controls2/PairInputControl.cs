/*
 * Edits a numeric comparison criterion for the NumericColumn supplied through SetDetails: an
 * operator list filled from CompareOperator, plus a lower and an upper value box. The column's
 * RangeKind decides how the box text is parsed in GetEntry, formatted in SetEntry and checked in
 * BindValidator: whole numbers for Lower, decimals for Upper and currency for Both. An operator's
 * list position is stored as its enum value, and only position 5 shows the second box and its
 * labels. Operator changes notify subscribers added with SetChangeHandler, while text changes
 * reach only the handlers given to RegisterHandler.
 */
using System;
using System.ComponentModel;
using System.Threading;
using System.Windows.Forms;
using App.Builders;
using App.Core2;
using App.CreditorDemands;
using App.Criteria;
using App.Grid;
using App.Resources;
using App.Storage;
using Reporting;

namespace App.Controls2;

public class PairInputControl : UserControl, IStatement, IConfigurable
{
    private QueryNode queryNode;

    private FlagChangedHandler changeHandler;

    private IContainer components;

    internal TextBox minTextBox;

    internal TextBox maxTextBox;

    private Label fromLabel;

    private Label toLabel;

    private ComboBox operatorComboBox;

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

    /// <summary>
    /// Casts queryNode, so SetDetails must have been given a NumericColumn before any method that
    /// reads the range kind runs.
    /// </summary>
    private NumericColumn.RangeKind GetRangeKind()
    {
        return ((NumericColumn)queryNode).OwnerName();
    }

    public PairInputControl()
    {
        InitializeComponent();

        // Items follow Enum.GetValues order, and GetEntry and SetEntry cast between list index and
        // CompareOperator. The enum must therefore number its members 0, 1, 2 and so on for the
        // two to match.
        foreach (CompareOperator op in Enum.GetValues(typeof(CompareOperator)))
        {
            operatorComboBox.Items.Add(EnumDisplay.GetText(op));
        }

        operatorComboBox.TabStop = false;

        // Setting the index fires OperatorComboBox_SelectedIndexChanged, which hides the upper box
        // and labels because 0 is not 5. No subscriber exists yet, so none is called.
        operatorComboBox.SelectedIndex = 0;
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
        operatorComboBox = new ComboBox();
        minTextBox = new TextBox();
        maxTextBox = new TextBox();
        fromLabel = new Label();
        toLabel = new Label();
        SuspendLayout();
        operatorComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
        operatorComboBox.Location = new System.Drawing.Point(10, 10);
        operatorComboBox.Name = StringTable.ComboBoxName();
        operatorComboBox.Size = new System.Drawing.Size(190, 21);
        operatorComboBox.TabIndex = 1;
        operatorComboBox.SelectedIndexChanged += OperatorComboBox_SelectedIndexChanged;
        minTextBox.Location = new System.Drawing.Point(220, 10);
        minTextBox.MaxLength = 30;
        minTextBox.Name = StringTable.MinValueTextBoxName();
        minTextBox.Size = new System.Drawing.Size(90, 21);
        minTextBox.TabIndex = 2;
        minTextBox.Text = StringTable.DefaultText();
        maxTextBox.Location = new System.Drawing.Point(340, 10);
        maxTextBox.MaxLength = 30;
        maxTextBox.Name = StringTable.MaxValueTextBoxName();
        maxTextBox.Size = new System.Drawing.Size(90, 21);
        maxTextBox.TabIndex = 3;
        maxTextBox.Text = StringTable.DefaultText();
        fromLabel.Font = new System.Drawing.Font(StringTable.FontName(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 204);
        fromLabel.Location = new System.Drawing.Point(204, 9);
        fromLabel.Name = StringTable.FromLabelName();
        fromLabel.Size = new System.Drawing.Size(20, 21);
        fromLabel.TabIndex = 0;
        fromLabel.Text = StringTable.FromLabelText();
        fromLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        toLabel.Font = new System.Drawing.Font(StringTable.FontName(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 204);
        toLabel.Location = new System.Drawing.Point(320, 9);
        toLabel.Name = StringTable.CachedString938();
        toLabel.Size = new System.Drawing.Size(20, 21);
        toLabel.TabIndex = 10;
        toLabel.Text = StringTable.ToLabelText();
        toLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        Controls.Add(maxTextBox);
        Controls.Add(minTextBox);
        Controls.Add(operatorComboBox);
        Controls.Add(fromLabel);
        Controls.Add(toLabel);
        Font = new System.Drawing.Font(StringTable.FontName(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
        Name = StringTable.PairInputControlName();
        Size = new System.Drawing.Size(470, 40);
        ResumeLayout(false);
    }

    private void OperatorComboBox_SelectedIndexChanged(object sender, EventArgs e)
    {
        var isRange = operatorComboBox.SelectedIndex == 5;

        maxTextBox.Visible = isRange;
        fromLabel.Visible = isRange;
        toLabel.Visible = isRange;

        if (changeHandler != null)
        {
            changeHandler(true);
        }
    }

    public IReportBundle GetEntry()
    {
        // A new criterion is built on each call. For a RangeKind not listed below, the bounds keep
        // whatever the constructor set.
        var criterion = new RangeCriterion((NumericColumn)queryNode, true);

        criterion.Kind = (CompareOperator)operatorComboBox.SelectedIndex;

        switch (GetRangeKind())
        {
            case NumericColumn.RangeKind.Lower:

                criterion.MinValue = (decimal)ConversionHelper.ParseInt(minTextBox.Text);
                criterion.MaxValue = (decimal)ConversionHelper.ParseInt(maxTextBox.Text.Trim());

                break;

            case NumericColumn.RangeKind.Upper:

                // decimal.Parse follows the current culture and throws FormatException on text it
                // cannot read, so BindValidator's decimal checks are meant to have passed first.
                criterion.MinValue = decimal.Parse(minTextBox.Text);
                criterion.MaxValue = decimal.Parse(maxTextBox.Text.Trim());

                break;

            case NumericColumn.RangeKind.Both:

                criterion.MinValue = ConversionHelper.ParseCurrency(minTextBox.Text);
                criterion.MaxValue = ConversionHelper.ParseCurrency(maxTextBox.Text.Trim());

                break;
        }

        return criterion;
    }

    public void SetEntry(IReportBundle entry)
    {
        var criterion = entry != null
            ? (RangeCriterion)entry
            : new RangeCriterion((NumericColumn)queryNode, true);

        // Assigning the index also refreshes the upper box's visibility and, if the index changed,
        // notifies subscribers.
        operatorComboBox.SelectedIndex = (int)criterion.Kind;

        switch (GetRangeKind())
        {
            case NumericColumn.RangeKind.Lower:

                minTextBox.Text = criterion.MinValue.ToString();
                maxTextBox.Text = criterion.MaxValue.ToString();

                break;

            case NumericColumn.RangeKind.Upper:

                minTextBox.Text = criterion.MinValue.ToString();
                maxTextBox.Text = criterion.MaxValue.ToString();

                break;

            case NumericColumn.RangeKind.Both:

                // FormatDecimal pairs with ParseCurrency in GetEntry, so a currency value shown
                // here reads back through the matching helper.
                minTextBox.Text = ConversionHelper.FormatDecimal(criterion.MinValue);
                maxTextBox.Text = ConversionHelper.FormatDecimal(criterion.MaxValue);

                break;
        }

        entry = criterion;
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
        return 70;
    }

    public void RegisterHandler(EventHandler handler)
    {
        minTextBox.TextChanged += handler;
        maxTextBox.TextChanged += handler;
    }

    /// <summary>
    /// Both boxes are marked required first, so IsEmpty reflects those rules as well as the type
    /// checks. If the validator is not empty after the lower-box check, the lower box goes first in
    /// tab order. If it only becomes non-empty after the upper-box check, the upper box gets tab
    /// index 1. Example: IsEmpty is true after the lower check and false after the upper one, so
    /// minInvalid is false and SetTabOrder(false) runs.
    /// </summary>
    public void BindValidator(FormValidator validator)
    {
        validator.RequireValue(minTextBox);
        validator.RequireValue(maxTextBox);

        switch (GetRangeKind())
        {
            // Kinds not listed get only the required-value rules.
            default:

                return;

            case NumericColumn.RangeKind.Lower:

                validator.CheckInteger(minTextBox);

                var minInvalid = !validator.IsEmpty();

                if (minInvalid)
                {
                    SetTabOrder(true);
                }

                validator.CheckInteger(maxTextBox);

                if (!validator.IsEmpty() && !minInvalid)
                {
                    SetTabOrder(false);

                    return;
                }

                break;

            case NumericColumn.RangeKind.Upper:

                validator.CheckDecimal(minTextBox);

                minInvalid = !validator.IsEmpty();

                if (minInvalid)
                {
                    SetTabOrder(true);
                }

                validator.CheckDecimal(maxTextBox);

                if (!validator.IsEmpty() && !minInvalid)
                {
                    SetTabOrder(false);

                    return;
                }

                break;

            case NumericColumn.RangeKind.Both:

                validator.CheckMoney(minTextBox);

                minInvalid = !validator.IsEmpty();

                if (minInvalid)
                {
                    SetTabOrder(true);
                }

                validator.CheckMoney(maxTextBox);

                if (!validator.IsEmpty() && !minInvalid)
                {
                    SetTabOrder(false);
                }

                break;
        }
    }

    /// <summary>
    /// Swaps tab indexes 1 and 2 between the two boxes. The operator list also has index 1, but its
    /// TabStop is off, so the Tab key never lands on it.
    /// </summary>
    private void SetTabOrder(bool minFirst)
    {
        minTextBox.TabIndex = minFirst ? 1 : 2;
        maxTextBox.TabIndex = minFirst ? 2 : 1;
    }
}
