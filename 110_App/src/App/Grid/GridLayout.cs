/*
 * Wraps one layout row of the store's dataset and the column rows selected for it by Key, and
 * copies column settings between layouts and an Xceed grid. Columns are loaded lazily into a list
 * sorted by MinWidth; AddColumn appends to that list, while FindColumn queries the table afresh. A
 * layout can point to a BaseLayout, from which Synchronize and RefreshFromParent take column
 * settings. Key is Section, Name and Owner joined by StringTable.Separator(), and lookups, Rename
 * and the store rely on that form.
 */
using System;
using System.Collections;
using System.Data;
using App.Resources;

namespace App.Grid
{
	public class GridLayout
	{
		/// <summary>
		/// Must be set before Synchronize or RefreshFromParent, since both read from it.
		/// </summary>
		public GridLayout BaseLayout;

		private StoreDataSet.LayoutRow lDataRequest;
		private StoreDataSet.LayoutTable lDataFilters;
		/// <summary>
		/// Set by the first Synchronize and never cleared, so each instance synchronizes only once.
		/// </summary>
		private bool lIsGroup = false;
		private ArrayList lColumns;

		internal StoreDataSet DataSet
		{
			get
			{
				return (StoreDataSet)lDataRequest.Table.DataSet;
			}
		}

		public string Key
		{
			get
			{
				return lDataRequest.GetKey();
			}
		}

		public string Section
		{
			get
			{
				return lDataRequest.GetSection();
			}
		}

		public string Name
		{
			get
			{
				return lDataRequest.GetName();
			}
		}

		public string Owner
		{
			get
			{
				return lDataRequest.GetOwner();
			}
		}

		public bool IsDefault
		{
			get
			{
				return lDataRequest.GetIsDefault();
			}
		}

		//--------------------------------------------------------

		internal GridLayout(StoreDataSet.LayoutRow newRow)
		{
			lDataRequest = newRow;
			lDataFilters = ((StoreDataSet)newRow.Table.DataSet).Orders;
		}

		/// <summary>
		/// Builds the row in a new dataset of its own, not the store's; the store sees it only
		/// after MergeLayout.
		/// </summary>
		public GridLayout(string xml_cell, string value, string display, bool aContainsDate)
		{
			StoreDataSet newXmlRequests  = new StoreDataSet();
			lDataRequest = newXmlRequests.Accounts.NewLayoutRow();

			lDataRequest.SetKey(xml_cell + StringTable.Separator() + value + StringTable.Separator() + display);
			
			lDataRequest.SetSection(xml_cell);
			lDataRequest.SetName(value);
			lDataRequest.SetOwner(display);
			lDataRequest.SetIsDefault(aContainsDate);

			lDataFilters = newXmlRequests.Orders ;

			newXmlRequests.Accounts.AddLayoutRow(lDataRequest);
		}

		/// <summary>
		/// Same as the public constructor but adds the row to the given dataset, which lets the
		/// upgrader collect many layouts in one dataset.
		/// </summary>
		internal GridLayout(StoreDataSet newXmlRequests, string xml_cell, string value, string display, bool aContainsDate)
		{
			lDataRequest = newXmlRequests.Accounts.NewLayoutRow();

			lDataRequest.SetKey(xml_cell + StringTable.Separator() + value + StringTable.Separator() + display);
			
			lDataRequest.SetSection(xml_cell);
			lDataRequest.SetName(value);
			lDataRequest.SetOwner(display);
			lDataRequest.SetIsDefault(aContainsDate);

			lDataFilters = newXmlRequests.Orders ;

			newXmlRequests.Accounts.AddLayoutRow(lDataRequest);
		}
		//--------------------------------------------------------

		public GridLayout Clone()
		{
			// The copy has the same Key, is never default and lives in a new dataset; each column
			// is recreated by name and then gets all settings through CopyColumnSettings.
			GridLayout newRequest = new GridLayout(Section,Name,Owner,false);
			foreach(GridRowProxy filter in Columns)
			{
				GridRowProxy newFilter = newRequest.AddColumn(filter.Name);
				newRequest.CopyColumnSettings(filter, newFilter);
			}
			return newRequest;
		}

		public void Rename(string aComment)
		{
			// Columns are loaded while Key still holds its old value, because LoadColumns selects
			// column rows by Key.
			this.LoadColumns();
			lDataRequest.SetKey(lDataRequest.GetSection() + StringTable.Separator() + lDataRequest.GetName() + StringTable.Separator() + aComment);
			lDataRequest.SetOwner(aComment);
			
			foreach(GridRowProxy param in this.Columns)
			{
				param.Name = lDataRequest.GetKey();
			}
		}

		//--------------------------------------------------------

		public ArrayList Columns
		{
			get
			{
				if(lColumns == null)
				{
					this.LoadColumns();
				}
				return lColumns;
			}
		}

		public ArrayList SortedColumns
		{
			get
			{
				// A new list is sorted on each read, so sorting does not reorder Columns, which
				// can hold unsorted columns appended by AddColumn.
				ArrayList results = new ArrayList(this.Columns);
				results.Sort(new PositionComparer());
				return results;
			}
		}

		private void LoadColumns()
		{
			lColumns = new ArrayList();
			// The key's single quotes are doubled so the value stays one literal in the filter.
			System.Data.DataRow[] rows = lDataFilters.Select(StringTable.ColumnsOfLayoutFilter() + this.Key.Replace("'", "''") + StringTable.FilterEnd());
			if(rows == null)
			{
				return;
			}
			foreach(StoreDataSet.GridColumnRow fil in rows)
			{
				lColumns.Add(new GridRowProxy(fil));
			}
			
			lColumns.Sort(new PositionComparer());
		}

		public GridRowProxy AddColumn(string name)
		{
			if(lColumns == null)
			{
				this.LoadColumns();
			}
			GridRowProxy fil = GridRowProxy.CreateRow((StoreDataSet)this.lDataRequest.Table.DataSet,name,this.Key);
			lColumns.Add(fil);
			return fil;
		}

		public GridRowProxy FindColumn(string aFieldName)
		{
			// Only the key is quote-doubled here; the result is a new wrapper over the first
			// match, separate from the object in Columns.
			System.Data.DataRow[] rows = lDataFilters.Select(StringTable.ColumnByNameFilter() + aFieldName + StringTable.ColumnLayoutFilterPart() + this.Key.Replace("'", "''") + StringTable.FilterEnd());
			if(rows.Length != 0)
			{
				return new GridRowProxy((StoreDataSet.GridColumnRow)rows[0]);
			}
			return null;
		}

		public ArrayList GetVisibleColumns()
		{
			ArrayList results = new ArrayList();
			foreach(GridRowProxy column in this.Columns)
			{
				if(column.Visible == true)
				{
					results.Add(column);
				}
			}
			results.Sort(new PositionComparer());
			return results;
		}

		public ArrayList GetSortedColumns()
		{
			ArrayList results = new ArrayList();
			foreach(GridRowProxy column in this.Columns)
			{
				// A Depth of -1 leaves a column out; the rest are ordered by Depth ascending.
				if(column.Depth != -1)
				{
					results.Add(column);
				}
			}
			results.Sort(new SortIndexComparer());
			return results;
		}

		public ArrayList GetGroupedColumns()
		{
			ArrayList results = new ArrayList();
			foreach(GridRowProxy column in this.Columns)
			{
				// A MaxWidth of -1 leaves a column out; the rest are ordered by MaxWidth
				// ascending.
				if(column.MaxWidth != -1)
				{
					results.Add(column);
				}
			}
			results.Sort(new GroupIndexComparer());
			return results;
		}

		public ArrayList GetGroupedUnsorted()
		{
			ArrayList results = new ArrayList();
			foreach(GridRowProxy column in this.Columns)
			{
				if(column.MaxWidth > -1 && column.Depth == -1)
				{
					results.Add(column);
				}
			}
			results.Sort(new GroupIndexComparer());
			return results;
		}

		/// <summary>
		/// Columns with a Depth take it as their MaxWidth and get Ascending if they had no
		/// direction; columns with only a MaxWidth are then numbered after them. Example: columns
		/// with Depth 0 and 1 plus one with MaxWidth 5 and Depth -1 end with MaxWidth 0, 1 and 2.
		/// </summary>
		public void ApplySortOrder()
		{
			foreach(GridRowProxy column in this.GetSortedColumns())
			{
				column.MaxWidth = column.Depth;
				if(column.SortDirection == Xceed.Grid.SortDirection.None)
				{
					column.SortDirection = Xceed.Grid.SortDirection.Ascending;
				}
			}
			{
				ArrayList rest = GetGroupedUnsorted();
				foreach(GridRowProxy column in rest)
				{
					// The count stays the same within this loop, since only MaxWidth is written
					// and selection goes by Depth.
					column.MaxWidth = this.GetSortedColumns().Count + rest.IndexOf(column);
				}
			}
		}

		//--------------------------------------------------------

		private void CopyColumnSettings(GridRowProxy source, GridRowProxy target)
		{
			// These eleven settings are copied but not Name, so the target stays under the layout
			// it was created for.
			target.Description = source.Description;
			target.HorizontalAlignment = source.HorizontalAlignment;
			target.Format = source.Format;
			target.Depth = source.Depth;
			target.Index = source.Index;
			target.Frozen = source.Frozen;
			target.SortDirection = source.SortDirection;
			target.MaxWidth = source.MaxWidth;
			target.Visible = source.Visible;
			target.MinWidth = source.MinWidth;
			target.Priority = source.Priority;
		}

		/// <summary>
		/// Установка параметров сеток отчетов из шаблонного отчета. 
		/// </summary>
		public void Synchronize()
		{
			if(lIsGroup)
			{
				return;
			}
			lIsGroup = true;
			// Columns the base lacks are removed; the rest take description, index, alignment and
			// format from the base, keeping their own visibility, order and width.
			foreach(GridRowProxy column in Columns)
			{
				GridRowProxy p_column = BaseLayout.FindColumn(column.Name);
				if(p_column == null)
				{
					// На всякий случай
					column.RemoveRow();
				}
				else
				{
					column.Description = p_column.Description;
					column.Index = p_column.Index;
					column.HorizontalAlignment = p_column.HorizontalAlignment;
					column.Format = p_column.Format;
				}
			}
			// Base columns missing here are added with all their settings, then the final reload
			// drops removed rows from the list.
			foreach(GridRowProxy m_column in BaseLayout.Columns)
			{
				if(this.FindColumn(m_column.Name) == null)
				{
					GridRowProxy column = this.AddColumn(m_column.Name);
					CopyColumnSettings(m_column, column);
				}
			}

			this.LoadColumns();
		}

		public void RefreshFromParent()
		{
			// Columns are reloaded first; the copy below expects each one to have a match in
			// BaseLayout, which Synchronize ensures when it runs.
			this.LoadColumns();
			this.Synchronize();
			foreach(GridRowProxy column in this.Columns)
			{
				CopyColumnSettings(BaseLayout.FindColumn(column.Name), column);
			}
		}

		/// <summary>
		/// Установка параметров колонок из сетки. 
		/// </summary>
		public void LoadFromGrid(Xceed.Grid.GridControl aDG)
		{
			// Only grid columns whose FieldName matches a layout column are stored: the visible
			// index goes to MinWidth, the sort index to MaxWidth, ReadOnly to Frozen and Width to
			// Priority, and Depth is reset to -1.
			foreach(Xceed.Grid.Column dg_column in aDG.Columns)
			{
				GridRowProxy column = this.FindColumn(dg_column.FieldName);
				if(column != null)
				{
					column.Description = dg_column.Title;
					column.Visible = dg_column.Visible;
					column.MinWidth = dg_column.VisibleIndex;
					column.SortDirection = dg_column.SortDirection;
					column.MaxWidth = dg_column.SortIndex;
					column.Frozen = dg_column.ReadOnly;
					column.Priority = dg_column.Width;
					column.HorizontalAlignment = dg_column.HorizontalAlignment;
					column.Depth = -1;
				}
			}
			foreach(Xceed.Grid.Group group in aDG.GroupTemplates)
			{
				GridRowProxy column = this.FindColumn(group.GroupBy);
				if(column != null)
				{
					// Depth becomes the group template's position, so a column grouped second gets
					// Depth 1.
					column.Depth = aDG.GroupTemplates.IndexOf(group);
				}
			}
		}

		/// <summary>
		/// Устанавливает в отчет номера столбцов, которые надо группировать
		/// </summary>
		public void SetSortColumn(string aField, string aGrpField)
		{
			foreach(GridRowProxy column in this.Columns)
			{
				// Example: with aField A and aGrpField B, B becomes visible with MaxWidth -1, A
				// gets Depth 0 and all others Depth -1; when both names are equal, only the Depth
				// rule applies.
				if(column.Name == aGrpField && aGrpField != aField)
				{
					column.Visible = true;
					column.MaxWidth = -1;
				}
				if(column.Name == aField)
				{
					column.Depth = 0;
				}
				else
				{
					column.Depth = -1;
				}
			}
		}

		public void SetPrimaryColumn(string aGrpField)
		{
			foreach(GridRowProxy column in this.Columns)
			{
				// Leaves aGrpField as the only column with Depth 0, so GetSortedColumns returns
				// just it; an unknown name leaves every column at -1.
				if(column.Name == aGrpField)
				{
					column.Depth = 0;
				}
				else
				{
					column.Depth = -1;
				}
			}
		}

		public override string ToString()
		{
			// Owner is the last of the three parts that make up Key.
			return this.Owner;
		}

		internal void Remove()
		{
			// Column rows are deleted before the layout row, so none are left behind for its key.
			foreach(GridRowProxy filter in this.Columns)
			{
				filter.RemoveRow();
			}
			this.lDataRequest.Table.Rows.Remove(lDataRequest);
		}

	}

	public class PositionComparer : IComparer
	{
		#region IComparer Members

		int IComparer.Compare(object x , object y)
		{
			// Orders columns by MinWidth ascending; the >= branch is reached only for strictly
			// greater values.
			if(((GridRowProxy)x).MinWidth == ((GridRowProxy)y).MinWidth)
			{
				return 0 ;
			}

			if(((GridRowProxy)x).MinWidth >= ((GridRowProxy)y).MinWidth)
			{
				return 1;
			}

			return -1;
		}


		#endregion
	}

	public class SortIndexComparer : IComparer
	{
		#region IComparer Members

		int IComparer.Compare(object x , object y)
		{
			// Orders columns by Depth ascending, the order GetSortedColumns uses.
			if(((GridRowProxy)x).Depth == ((GridRowProxy)y).Depth)
			{
				return 0 ;
			}

			if(((GridRowProxy)x).Depth >= ((GridRowProxy)y).Depth)
			{
				return 1;
			}

			return -1;
		}


		#endregion
	}

	public class GroupIndexComparer : IComparer
	{
		#region IComparer Members

		int IComparer.Compare(object x , object y)
		{
			// Orders columns by MaxWidth ascending, the order used for grouped columns.
			if(((GridRowProxy)x).MaxWidth == ((GridRowProxy)y).MaxWidth)
			{
				return 0 ;
			}

			if(((GridRowProxy)x).MaxWidth >= ((GridRowProxy)y).MaxWidth)
			{
				return 1;
			}

			return -1;
		}


		#endregion
	}


}
