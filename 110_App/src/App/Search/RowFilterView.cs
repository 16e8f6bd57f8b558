/*
 * Adds an optional row predicate to a grid view and combines it with text search. Setting the
 * predicate, rebinding data and clearing the search all reapply it through ShowAllRows, which
 * hides failing rows and deselects them. FilterRows splits the search text into terms. A row shows
 * only if it passes the predicate and the searched column contains every term. Group visibility is
 * then recomputed from the rows left visible.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using App.Grid;
using App.Resources;
using Dialogs2;
using Microsoft.VisualBasic.CompilerServices;
using Xceed.Grid;

namespace App.Search
{
	[ComVisible(true)]
	public class RowFilterView : Dialogs2.GridView
	{
		private Predicate<DataRow> rowFilter;

		public new Predicate<DataRow> ColumnManagerRow()
		{
			return this.rowFilter;
		}

		public void SetRowFilter(Predicate<DataRow> value)
		{
			this.rowFilter = value;
			this.ShowAllRows();
		}

		public override void BindData(GridLayout layout, IPathResolver resolver, object dataSource, bool refresh = true)
		{
			base.BindData(layout, resolver, dataSource, refresh);
			if (this.ColumnManagerRow() != null)
			{
				this.ShowAllRows();
			}
		}

		public override void FilterRows(string text, string columnName)
		{
			if (text != null && !string.IsNullOrEmpty(columnName))
			{
				// Groups are reset before rows are filtered, so groups hidden by an earlier search
				// can show again.
				foreach (Xceed.Grid.Group group in this.Grid().Groups)
				{
					base.ResetGroupVisibility(group);
				}
				// Regex.Split reads the separator as a regular expression pattern, not as literal
				// text.
				string[] array = Regex.Split(text, StringTable.SearchTermSeparator());
				foreach (DataRow dataRow in this.Grid().DataRows)
				{
					Cell cell = dataRow.Cells[columnName];
					if (cell != null)
					{
						string str = base.GetCellText(cell);
						dataRow.Visible = (this.MatchesRowFilter(dataRow) && this.ContainsAllTerms(str, array));
					}
					// In the name column, a row that failed gets a second check against the
					// alternate column, so a match in either column shows it.
					if (Operators.CompareString(columnName, StringTable.NameColumnKey(), false) == 0 && !dataRow.Visible)
					{
						cell = dataRow.Cells[StringTable.AlternateColumnKey()];
						if (cell != null)
						{
							string str2 = base.GetCellText(cell);
							dataRow.Visible = (this.MatchesRowFilter(dataRow) && this.ContainsAllTerms(str2, array));
						}
					}
				}
				// The visible-row array is rebuilt for each group. Each group is then shown or
				// hidden by UpdateGroupVisibility and expanded.
				foreach (Xceed.Grid.Group group2 in this.Grid().Groups)
				{
					DataRow[] visibleRows = (from row in this.Grid().DataRows.Cast<DataRow>()
					where row.Visible
					select row).ToArray<DataRow>();
					group2.Visible = this.UpdateGroupVisibility(group2, visibleRows);
					group2.Expand();
				}
			}
			else
			{
				// Null text or an empty column name clears the search, and only the predicate
				// applies.
				this.ShowAllRows();
			}
		}

		private bool MatchesRowFilter(DataRow row)
		{
			bool result;
			// With no predicate every row passes.
			if (this.ColumnManagerRow() == null)
			{
				result = true;
			}
			else
			{
				result = this.ColumnManagerRow().Invoke(row);
			}
			return result;
		}

		public override void ShowAllRows()
		{
			base.ShowAllRows();
			if (this.ColumnManagerRow() != null)
			{
				foreach (DataRow dataRow in this.Grid().DataRows)
				{
					dataRow.Visible = this.ColumnManagerRow().Invoke(dataRow);
					if (!dataRow.Visible)
					{
						dataRow.IsSelected = false;
					}
				}
			}
		}
	}
}
