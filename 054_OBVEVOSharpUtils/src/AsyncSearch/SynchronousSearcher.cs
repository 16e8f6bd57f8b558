/*
 * Searches rows for a text, ignoring case, and returns the matching rows in batches of at most
 * max_portion_size. Find is an iterator: it checks each row against the chosen columns, or against
 * column 0 when none are set. FindInColumn adds a matching row to a shared list and yields that
 * list when it fills. The remaining rows are yielded as a last batch, then EndFind serves as a
 * hook for derived classes.
 */
using log4net.Core;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace OBVEVO.SharpUtils.AsyncSearch
{
    public class SynchronousSearcher : ISearcher, ICustomPaused
    {
        private IEnumerable<DataRow> _rows;
        protected List<String> m_Columns;
        private int _pause = 0;
        public int pause
        {
            get
            {
                return _pause;
            }
            set
            {
                _pause = value;
            }
        }

        protected int max_portion_size = 10;

        public SynchronousSearcher()
        {
        }

        public SynchronousSearcher(IEnumerable<DataRow> rows)
        {
            _rows = rows;
        }
        /// <summary>
        /// Copies the rows into an array, so later additions to or removals from the collection do
        /// not change what is searched.
        /// </summary>
        public SynchronousSearcher(DataRowCollection rows)
        {
            _rows = rows.Cast<DataRow>().ToArray();
        }
        public void LoadRows(DataRowCollection rows, List<String> columns)
        {
            _rows = rows.Cast<DataRow>().ToArray();
            this.m_Columns = columns;
        }
        /// <summary>
        /// Nothing runs until enumeration starts; _rows must first be set by a constructor or by
        /// LoadRows.
        /// </summary>
        public IEnumerable Find(Object otxt)
        {
            var txt = otxt.ToString().ToLower();
            var list = new List<DataRow>();
            foreach (var row in _rows)
            {
                if (m_Columns == null || m_Columns.Count == 0)
                {
                    foreach (var o in FindInColumn(row, 0.ToString(), txt, list))
                    {
                        yield return o;
                    }
                }
                else
                {
                    // A row is added at most once, because the loop stops at the first column that
                    // matched.
                    foreach (var column in m_Columns)
                    {
                        var before = list.Count;
                        var found = false;
                        foreach (var o in FindInColumn(row, column, txt, list))
                        {
                            found = true;
                            yield return o;
                        }
                        // Both checks are needed: with max_portion_size 1, a match adds the row,
                        // yields and clears the list, so Count equals before again and only found
                        // shows the match.
                        if (found || list.Count != before)
                        {
                            break;
                        }
                    }
                }
            }
            if (list.Count > 0)
            {
                yield return list;
            }
            // Reached only if the caller enumerates to the end; an abandoned enumeration skips
            // EndFind.
            EndFind();
        }

        public virtual void EndFind()
        {
        }

        IEnumerable FindInColumn(DataRow row, string column_no_or_name, string txt_lower, ICollection<DataRow> list)
        {
            int colNo;
            // A column name that parses as an integer is read by position; any other name is read
            // by name.
            if ((int.TryParse(column_no_or_name, out colNo) ? row[colNo] : row[column_no_or_name])
                .ToString().ToLower().IndexOf(txt_lower.ToLower()) > -1)
            {
                list.Add(row);
                if (max_portion_size == list.Count)
                {
                    // The same list object is yielded each time and cleared when enumeration
                    // resumes, so a consumer must copy it before asking for the next portion.
                    yield return list;
                    list.Clear();
                }
            }
        }

        public void Dispose()
        {
        }
    }
}
