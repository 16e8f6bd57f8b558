/*
 * Uses the same one-based index and label as IndexedMessage with the string table's header
 * pattern; CollectionProcessor uses it for rows whose node threw RecoveryException.
 */
using System;
using App.Formats2;
using App.Resources;

namespace App.Processing;

public class HeaderMessage : IndexedMessage
{
    public HeaderMessage(string label, int index) : base(label, index)
    {
    }

    public override string GetName()
    {
        return string.Format(StringTable.HeaderMessageFormat(), Index + 1, Label);
    }
}
