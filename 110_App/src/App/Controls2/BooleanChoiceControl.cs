/*
 * Edits one boolean flag of an expression clause through a pair of radio buttons. SetDetails
 * supplies the QueryNode whose CreateClause builds the clauses. SetEntry copies a clause's flag
 * into the buttons, and GetEntry builds a fresh clause from the true button's state. Subscribers
 * added with SetChangeHandler are called with true whenever either button changes.
 */
using System;
using System.ComponentModel;
using System.Threading;
using System.Windows.Forms;
using App.Criteria;
using App.Grid;
using App.Resources;
using App.Storage;

namespace App.Controls2;

public class BooleanChoiceControl : UserControl, IStatement, IConfigurable
{
    private QueryNode queryNode;

    private FlagChangedHandler changeHandler;

    private IContainer components;

    internal RadioButton trueButton;

    internal RadioButton falseButton;

    /// <summary>
    /// Adds a subscriber without a lock. The handler is combined with a snapshot of the field, and
    /// CompareExchange stores the result only if no other thread changed the field meanwhile;
    /// otherwise the loop retries with the newer value.
    /// </summary>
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

    /// <summary>
    /// Uses the same compare-exchange loop as SetChangeHandler, but with Delegate.Remove. Removing
    /// a handler that is not subscribed leaves the list unchanged.
    /// </summary>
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

    public BooleanChoiceControl()
    {
        InitializeComponent();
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
        trueButton = new RadioButton();
        falseButton = new RadioButton();
        SuspendLayout();
        trueButton.Checked = true;
        trueButton.Dock = DockStyle.Top;
        trueButton.FlatStyle = FlatStyle.System;
        trueButton.Location = new System.Drawing.Point(0, 0);
        trueButton.Name = StringTable.TrueButtonName();
        trueButton.Size = new System.Drawing.Size(376, 24);
        trueButton.TabIndex = 0;
        trueButton.TabStop = true;
        trueButton.Text = StringTable.TrueButtonText();
        trueButton.CheckedChanged += TrueButton_CheckedChanged;
        falseButton.Dock = DockStyle.Top;
        falseButton.FlatStyle = FlatStyle.System;
        falseButton.Location = new System.Drawing.Point(0, 24);
        falseButton.Name = StringTable.FalseButtonName();
        falseButton.Size = new System.Drawing.Size(376, 24);
        falseButton.TabIndex = 1;
        falseButton.Text = StringTable.FalseButtonText();
        falseButton.CheckedChanged += FalseButton_CheckedChanged;
        Controls.Add(falseButton);
        Controls.Add(trueButton);
        Font = new System.Drawing.Font(StringTable.FontName(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
        Name = StringTable.BooleanChoiceControlName();
        Size = new System.Drawing.Size(376, 88);
        ResumeLayout(false);
    }

    private void TrueButton_CheckedChanged(object sender, EventArgs e)
    {
        if (changeHandler != null)
        {
            changeHandler(true);
        }
    }

    private void FalseButton_CheckedChanged(object sender, EventArgs e)
    {
        if (changeHandler != null)
        {
            changeHandler(true);
        }
    }

    public IReportBundle GetEntry()
    {
        // Each call builds a new clause, so queryNode must be set through SetDetails first.
        var node = (ExpressionNode)queryNode.CreateClause();
        // The flag is taken from trueButton alone; falseButton is never read here.
        node.Flag = trueButton.Checked;

        return node;
    }

    public void SetEntry(IReportBundle entry)
    {
        // A null entry falls back to a default clause from queryNode, so the buttons then show
        // that clause's default flag.
        var node = entry != null
            ? (ExpressionNode)entry
            : (ExpressionNode)queryNode.CreateClause();

        trueButton.Checked = node.Flag;
        // The false button is set explicitly as the inverse so that both buttons reflect the flag.
        falseButton.Checked = !trueButton.Checked;

        entry = node;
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
        return 75;
    }

    /// <summary>
    /// These two methods are empty: this control registers no text-change handler and adds no
    /// validation rules.
    /// </summary>
    public void RegisterHandler(EventHandler handler) { }

    public void BindValidator(FormValidator validator) { }
}
