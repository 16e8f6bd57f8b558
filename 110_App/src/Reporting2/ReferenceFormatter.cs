/*
 * Fills one field from the report's flag table. Fields whose owner is an array, such as the
 * composite addresses, are skipped. Otherwise the owner number is turned into a Guid and used in a
 * filter to select flag rows. The first match's text is loaded into the field unless it is the
 * empty marker or the placeholder text. For the special field key, a blank or placeholder row
 * first clears the field.
 */
using System;
using System.Data;
using System.Linq;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Reporting2
{
    [StandardModule]
    internal sealed class ReferenceFormatter
    {
        private const string SelectPrompt = "Выбрать…";

        public static void ApplyReferenceDefaults(global::App.Appointments.IRecordAccessor field, global::Reports.ReportBase report)
        {
            // Conversions.ToLong below needs a single scalar owner, so an array owner returns here
            // with the field unchanged.
            if (!(field.GetOwner() is Array))
            {
                global::CreditorRegistry.InternalDataSet.FlagTable flags = report.Flags;
                string filterFormat = global::App.Resources.StringTable.IdFilterFormat();
                Guid id = global::AmaCore.CommonHelpers.GuidFromLong(Conversions.ToLong(field.GetOwner()));
                // Only the first matching row is used; when no row matches, the field keeps its
                // value.
                DataRow[] rows = flags.Select(string.Format(filterFormat, id.ToString()));
                if (rows.Length > 0)
                {
                    global::CreditorRegistry.InternalDataSet.FlagRow2 row = (global::CreditorRegistry.InternalDataSet.FlagRow2)rows[0];
                    // CompareString with false does a binary, case-sensitive comparison and
                    // returns 0 on equality. Here the owner's string form is compared with the
                    // special key.
                    if (Operators.CompareString(field.GetOwner().ToString(), global::App.Resources.StringTable.SpecialFieldKey(), false) == 0)
                    {
                        if (string.IsNullOrEmpty(row.Text) || Operators.CompareString(row.Text, global::App.Resources.StringTable.PlaceholderText(), false) == 0)
                        {
                            field.SetData(string.Empty);
                        }
                    }
                    // The empty-marker test uses the raw text, while the placeholder test trims it
                    // first. A placeholder padded with spaces is therefore still not loaded,
                    // although the special-key check above would not treat it as a placeholder.
                    if (Operators.CompareString(row.Text, global::App.Resources.StringTable.EmptyMarker(), false) != 0 && Operators.CompareString(row.Text.Trim(), global::App.Resources.StringTable.PlaceholderText(), false) != 0)
                    {
                        field.Load(row.Text);
                    }
                }
            }
        }
    }
}
