/*
 * Formats a row message from a string-table pattern; the stored zero-based index is shown
 * one-based, so index 0 appears as 1.
 */
using System;
using App.Core2;
using App.Resources;

namespace App.Formats2;

public class IndexedMessage : INamedValue
{
    public IndexedMessage(string label, int index)
    {
        Label = label;
        Index = index;
    }

    protected string Label;
    protected int Index;

    public virtual string GetName()
    {
        return string.Format(StringTable.RowMessageFormat(), Index + 1, Label);
    }
}
