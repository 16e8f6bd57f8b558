/*
 * Filters the rows of a list source's table by search text and hands out the matches in batches.
 * On the first enumeration after SetSchema, EnumeratePages builds a copy of the source table with
 * the list-source and standard columns. It keeps each original row in sourceRows at the same index
 * as its copy, and it yields the table with that list as its first item. Later items are
 * collections of copy/original row pairs whose list-source values contain every search token,
 * released every BatchSize matches. Enumerate wraps this and ends quietly on a
 * NullReferenceException, and Dispose stops further copying and matching.
 */
using App.Grid;
using App.Quarters;
using App.Resources;
using Dialogs2;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Search
{
    [ComVisible(true)]
    public class ReportBuilder : IRowEnumerator
    {
        public ReportBuilder()
        {
            this.log = LogManager.GetLogger(StringTable.djj());
        }

        [SpecialName]
        private ArrayList GetSourceRows()
        {
            return this.sourceRows;
        }

        [SpecialName]
        private void SetSourceRows(ArrayList value)
        {
            this.sourceRows = value;
        }

        /// <summary>
        /// Clearing table and sourceRows makes the next enumeration rebuild the copy from the new
        /// source and yield it again as the first item.
        /// </summary>
        public void SetSchema(ListSource listSource)
        {
            this.listSource = listSource;
            this.table = null;
            this.SetSourceRows(null);
        }

        public IEnumerable Enumerate(object filter)
        {
            // MoveNext sits in its own try because C# does not allow yield return inside a try
            // block that has a catch clause. Only the fetch of the next page is guarded.
            IEnumerator pages = this.EnumeratePages(filter).GetEnumerator();
            try
            {
                for (; ; )
                {
                    object page;
                    try
                    {
                        if (!pages.MoveNext())
                        {
                            break;
                        }
                        page = pages.Current;
                    }
                    catch (NullReferenceException ex)
                    {
                        // The exception is logged at debug level and ends the enumeration instead
                        // of propagating. For example, a null filter on a call after the table
                        // exists makes filter.ToString() throw here.
                        this.log.Debug(ex);
                        break;
                    }
                    yield return page;
                }
            }
            finally
            {
                // Disposing the inner iterator runs any finally blocks it is suspended in, even
                // when the caller stops early.
                IDisposable disposable = pages as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }
        }

        private IEnumerable EnumeratePages(object filter)
        {
            if (this.table == null)
            {
                this.SetSourceRows(new ArrayList());
                this.table = this.BuildTable(this.listSource);
                // The first item pairs the copied table with its parallel list of original rows,
                // so the caller gets the full data before any filtering. With an empty filter,
                // nothing more follows.
                yield return new KeyValuePair<DataTable, ArrayList>(this.table, this.GetSourceRows());
                if (string.IsNullOrEmpty(Conversions.ToString(filter)))
                {
                    yield break;
                }
            }
            // searchText is lowercased once here. FilterRow also lowercases cell text and each
            // token, so matching ignores case.
            string searchText = filter.ToString().ToLower();
            List<KeyValuePair<DataRow, DataRow>> matchedPairs = new List<KeyValuePair<DataRow, DataRow>>();
            int lastRow = checked(this.table.Rows.Count - 1);
            for (int rowIndex = 0; rowIndex <= lastRow; rowIndex = checked(rowIndex + 1))
            {
                if (this.disposed)
                {
                    continue;
                }
                // table.Rows[i] and sourceRows[i] are paired by index. This holds because CopyRows
                // adds to both in the same order.
                foreach (object item in this.FilterRow(this.table.Rows[rowIndex], (DataRow)this.GetSourceRows()[rowIndex], searchText, matchedPairs, this.listSource.Columns))
                {
                    ICollection<KeyValuePair<DataRow, DataRow>> collection = (ICollection<KeyValuePair<DataRow, DataRow>>)item;
                    if (this.disposed)
                    {
                        continue;
                    }
                    yield return collection;
                }
            }
            // The last partial batch is yielded only when it is non-empty. With 2,500 matches, the
            // caller gets items at 1,000 and 2,000 matches and then the remaining 500 here.
            if (this.disposed || Information.IsNothing(matchedPairs) || matchedPairs.Count == 0)
            {
                yield break;
            }
            yield return matchedPairs;
        }

        private IEnumerable FilterRow(DataRow row, DataRow sourceRow, string searchText, ICollection<KeyValuePair<DataRow, DataRow>> pairSink, ColumnDefinition[] columns)
        {
            bool flag = false;
            // Each token must occur in at least one list-source column. The inner loop stops at
            // the first column containing the token, and the outer loop stops with flag false at
            // the first token found in no column. For tokens ab and cd, a row with ab in one
            // column and cd in another matches. Standard columns are never searched.
            string[] array = searchText.Split(StringTable.d().ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < checked(array.Length); i++)
            {
                string text = array[i];
                for (int j = 0; j < checked(columns.Length); j++)
                {
                    ColumnDefinition column = columns[j];
                    flag = (row[column.FieldName].ToString().ToLower().IndexOf(text.ToLower().Trim(), StringComparison.Ordinal) >= 0);
                    if (flag)
                    {
                        break;
                    }
                }
                if (!flag)
                {
                    break;
                }
            }
            // An empty searchText matches every row. Text made only of separator characters yields
            // no tokens, leaves flag false and matches no row.
            if (flag || Operators.CompareString(searchText, string.Empty, false) == 0)
            {
                pairSink.Add(new KeyValuePair<DataRow, DataRow>(row, sourceRow));
                // Each full batch yields the shared list itself, and Clear runs only when
                // iteration resumes. Every batch item is therefore the same list object, and the
                // caller must use or copy the pairs before requesting the next item.
                if (BatchSize == pairSink.Count)
                {
                    yield return pairSink;
                    pairSink.Clear();
                }
            }
        }

        private DataTable BuildTable(ListSource source)
        {
            DataTable dataTable = new DataTable();
            if (!Information.IsNothing(source))
            {
                ColumnDefinition[] columns = source.Columns;
                for (int i = 0; i < checked(columns.Length); i++)
                {
                    ColumnDefinition column = columns[i];
                    this.AddColumn(dataTable, column);
                }
            }
            ColumnDefinition[] standardColumns = ListSource.StandardColumns;
            for (int j = 0; j < checked(standardColumns.Length); j++)
            {
                ColumnDefinition column = standardColumns[j];
                this.AddColumn(dataTable, column);
            }
            DataTable sourceTable;
            // With no list source, an empty table is copied, so CopyRows adds nothing and never
            // reads listSource.Columns. A null GetTable result leaves the copy without rows.
            if (!Information.IsNothing(source))
            {
                sourceTable = source.GetTable();
            }
            else
            {
                sourceTable = new DataTable();
            }
            if (sourceTable != null)
            {
                this.CopyRows(dataTable, sourceTable, source);
            }
            return dataTable;
        }

        private void AddColumn(DataTable target, ColumnDefinition column)
        {
            // Check columns hold bool values. A field name already present is skipped, so a name
            // shared by both column lists is added once, typed by its first definition.
            if (column.Action == ColumnAction.Check)
            {
                if (target.Columns.IndexOf(column.FieldName) < 0)
                {
                    target.Columns.Add(column.FieldName, typeof(bool));
                    return;
                }
            }
            else if (target.Columns.IndexOf(column.FieldName) < 0)
            {
                target.Columns.Add(column.FieldName);
            }
        }

        private void CopyRows(DataTable target, DataTable source, ListSource listSource)
        {
            IEnumerator enumerator = default(IEnumerator);
            try
            {
                enumerator = source.Rows.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    DataRow dataRow = (DataRow)enumerator.Current;
                    // Dispose stops copying before the next row and keeps the rows already added
                    // to both the copy and sourceRows.
                    if (this.disposed)
                    {
                        return;
                    }
                    DataRow dataRow2 = target.NewRow();
                    ColumnDefinition[] columns = listSource.Columns;
                    for (int i = 0; i < checked(columns.Length); i++)
                    {
                        ColumnDefinition column = columns[i];
                        dataRow2[column.FieldName] = RuntimeHelpers.GetObjectValue(dataRow[column.FieldName]);
                    }
                    // Standard columns are set after the list-source values, so a field in both
                    // lists ends with the standard value: true for Check columns and an empty
                    // string otherwise.
                    ColumnDefinition[] standardColumns = ListSource.StandardColumns;
                    for (int j = 0; j < checked(standardColumns.Length); j++)
                    {
                        ColumnDefinition column = standardColumns[j];
                        if (column.Action == ColumnAction.Check)
                        {
                            dataRow2[column.FieldName] = true;
                        }
                        else
                        {
                            dataRow2[column.FieldName] = string.Empty;
                        }
                    }
                    if (Information.IsNothing(this.GetSourceRows()))
                    {
                        this.SetSourceRows(new ArrayList());
                    }
                    // The copy and the original are added together so that their indexes stay
                    // aligned for EnumeratePages.
                    target.Rows.Add(dataRow2);
                    this.GetSourceRows().Add(dataRow);
                }
            }
            finally
            {
                if (enumerator is IDisposable)
                {
                    (enumerator as IDisposable).Dispose();
                }
            }
        }

        public void Dispose()
        {
            this.disposed = true;
        }

        private const int BatchSize = 1000;

        private ArrayList sourceRows;

        private readonly ILog log;

        private DataTable table;

        private ListSource listSource;

        private bool disposed;
    }
}
