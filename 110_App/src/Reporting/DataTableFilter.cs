/*
 * Pulls enum criteria whose names start with the filter prefix out of a criteria group, then
 * applies them to a DataTable in memory. ExtractMatchingItems returns the name and index pairs
 * that FilterTable takes. FilterTable rewrites the table in place so it holds only matching rows.
 */
namespace Reporting
{
    #region

    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using global::App.Controls2;
    using global::App.Criteria;
    using global::App.Resources;

    #endregion

    public class DataTableFilter
    {
        public static List<Tuple<string, object>> ExtractMatchingItems(NamedGroup group)
        {
            List<Tuple<string, object>> matches = new List<Tuple<string, object>>();
            if (group.Items.Count == 0)
            {
                return matches;
            }

            // Matches are removed in a second loop because removing from group.Items while
            // enumerating it would break the enumeration.
            ArrayList extracted = new ArrayList();
            foreach (object item in group.Items)
            {
                if (item is EnumValue)
                {
                    EnumValue enumValue = (EnumValue) item;
                    if (enumValue.GetName().StartsWith(StringTable.FilterPrefix()))
                    {
                        matches.Add(Tuple.Create<string, object>(enumValue.GetName(), enumValue.IsEnabled()));
                        extracted.Add(item);
                    }
                }
            }

            foreach (object item in extracted)
            {
                group.Items.Remove(item);
            }

            return matches;
        }

        public static void FilterTable(DataTable table, List<Tuple<string, object>> filters)
        {
            if (!string.IsNullOrEmpty(table.DefaultView.RowFilter))
            {
                table.DefaultView.RowFilter = string.Empty;
            }

            string expression = string.Empty;
            int count = 0;
            foreach (Tuple<string, object> filter in filters)
            {
                Type columnType = table.Columns[filter.Item1].DataType;
                // A name with no matching column makes Columns return null, so reading DataType
                // throws. The conversion also runs for filters that the type check then skips.
                object value = Convert.ChangeType(filter.Item2, columnType);
                if (columnType == typeof(int) || columnType == typeof(short))
                {
                    if (count != 0)
                    {
                        expression += StringTable.CachedString772();
                    }

                    expression += string.Format(StringTable.FilterFormat(), filter.Item1, value);
                    count++;
                }
            }

            // An empty expression, which results when no filter hit an int or short column, makes
            // Select return every row.
            DataRow[] rows = table.Select(expression);
            DataTable filtered = null;
            if (rows.Length != 0)
            {
                // Rows are copied before table.Clear() because the selected rows belong to this
                // table. CopyToDataTable also throws on an empty array, hence the length check.
                filtered = rows.CopyToDataTable();
            }

            table.Clear();
            if (filtered != null)
            {
                table.Merge(filtered);
            }

            table.AcceptChanges();
        }
    }
}
