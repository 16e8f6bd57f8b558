/*
 * Builds a multi-line error message: the one-based index and quoted label, then each entry of the
 * enumerable on its own CRLF line, indented by four spaces.
 */
using System;
using System.Collections;
using System.Text;
using App.Formats2;

namespace App.Processing;

/// <summary>
/// Формируемое сообщение об ошибке
/// </summary>
public class ListMessage : IndexedMessage
{
    public ListMessage(string label, int index, System.Collections.IEnumerable items) : base(label, index)
    {
        this.items = items;
    }

    private System.Collections.IEnumerable items;

    public override string GetName()
    {
        System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder();
        stringBuilder.AppendFormat("{0}) '{1}': ", Index + 1, Label);
        // Every entry is cast to string; an empty enumerable leaves only the header, e.g. index 2
        // and label Name give "3) 'Name': ".
        foreach (string value in items)
        {
            stringBuilder.Append("\r\n");
            stringBuilder.Append("    ");
            stringBuilder.Append(value);
        }

        return stringBuilder.ToString();
    }
}
