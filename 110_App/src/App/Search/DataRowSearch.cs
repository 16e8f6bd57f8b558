/*
 * Lazily scans rows for cells containing the search value's text, ignoring case, and yields
 * matching rows in batches of requiredMatches plus a final remainder. E.g. 25 matches with the
 * default 10 give batches of 10, 10 and 5. Every batch is the same List, cleared when the consumer
 * resumes, so it must be copied first. OnCompleted runs only if enumeration reaches the end.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;

namespace App.Search
{
	public class DataRowSearch : App.Quarters.IRowEnumerator, IDisposable, App.Quarters.IRowSearch
	{
		private IEnumerable<DataRow> rows;

		protected List<string> columnNames;

		private int limit;

		protected int requiredMatches = 10;

		public int Limit()
		{
			return 	limit;
		}

		public void Limit(int value)
		{
			limit = value;
		}

		public DataRowSearch()
			{
			}

		public DataRowSearch(IEnumerable<DataRow> rows)
		{
			this.rows = rows;
		}

		public DataRowSearch(DataRowCollection rows)
		{
			this.rows = rows.Cast<DataRow>().ToArray();
		}

		public void LoadRows(DataRowCollection rows, List<string> columns)
		{
			this.rows = rows.Cast<DataRow>().ToArray();
			columnNames = columns;
		}

		public IEnumerable Enumerate(object value)
		{
			string filter = value.ToString().ToLower();
			List<DataRow> matches = new List<DataRow>();

			foreach (DataRow row in rows)
			{
				// With no column names, only the first column is searched.
				if (columnNames == null || columnNames.Count == 0)
				{
					foreach (object batch in FindMatches(row, "0", filter, matches))
					{
						yield return batch;
					}
				}
				else
				{
					foreach (string columnName in columnNames)
					{
						// A row that matches in several columns is added once, at its first
						// matching column.
						int countBefore = matches.Count;
						// A completed batch clears the list, which can bring its count back to
						// countBefore, e.g. with requiredMatches of 1.
						bool batched = false;
						foreach (object batch in FindMatches(row, columnName, filter, matches))
						{
							batched = true;
							yield return batch;
						}

						if (batched || matches.Count != countBefore)
						{
							break;
						}
					}
				}
			}

			if (matches.Count != 0)
			{
				yield return matches;
			}

			OnCompleted();
		}

		public virtual void OnCompleted()
		{
		}

		private IEnumerable FindMatches(DataRow row, string columnName, string filter, ICollection<DataRow> matches)
		{
			int index;
			// A name that parses as an integer selects the column by position.
			object cell = int.TryParse(columnName, out index) ? row[index] : row[columnName];

			if (cell.ToString().ToLower().IndexOf(filter.ToLower()) >= 0)
			{
				matches.Add(row);

				if (requiredMatches == matches.Count)
				{
					yield return matches;
					matches.Clear();
				}
			}
		}

		public void Dispose()
		{
		}
	}
}
