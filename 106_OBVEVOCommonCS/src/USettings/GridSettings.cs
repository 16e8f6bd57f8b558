/*
 * Wraps one grid-layout row, keyed grid.user.name, and the column rows whose key_grid equals that
 * key. Columns are loaded lazily into a cached list sorted by visible index, and helpers filter or
 * re-sort that list by visible, group or sort index, where -1 means not grouped or not sorted.
 * Save copies a grid control's column state in, and Update and SetDefault reconcile the columns
 * with DefaultSettings, which must be assigned first.
 */
using System;
using System.Collections;
using System.Data;
using Xceed.Grid;
using Group=Xceed.Grid.Group;

namespace OBVEVO.Common.CS.USettings
{
	public class GridSettings
	{
		/// <summary>
		/// Read without a null check by Update and SetDefault.
		/// </summary>
		public GridSettings DefaultSettings;

		private DSSettings.DGridSettingsRow dataRow;

		private DSSettings.DColumnSettingsDataTable columnTable;

		/// <summary>
		/// Set by the first Update so that later calls return at once; nothing resets it.
		/// </summary>
		private bool updated;

		private ArrayList columns;

		internal DSSettings DS
		{
			get
			{
				return (DSSettings) this.dataRow.Table.DataSet;
			}
		}

		public String Key
		{
			get
			{
				return this.dataRow.key;
			}
		}

		public String Grid
		{
			get
			{
				return this.dataRow.grid;
			}
		}

		public String User
		{
			get
			{
				return this.dataRow.user;
			}
		}

		public String Name
		{
			get
			{
				return this.dataRow.name;
			}
		}

		public bool IsDefault
		{
			get
			{
				return this.dataRow.isDefault;
			}
		}

		internal GridSettings(DSSettings.DGridSettingsRow row)
		{
			this.dataRow = row;
			this.columnTable = ((DSSettings) row.Table.DataSet).DColumnSettings;
		}

		/// <summary>
		/// Builds the row in a new private dataset, so it stays apart from the shared settings
		/// until merged, e.g. by UserSettings.SafeAddGridSettings.
		/// </summary>
		public GridSettings(String grid, String user, String name, bool isDefault)
		{
			DSSettings ds = new DSSettings();
			this.dataRow = ds.DGridSettings.NewDGridSettingsRow();
			this.dataRow.key = grid + "." + user + "." + name;
			this.dataRow.grid = grid;
			this.dataRow.user = user;
			this.dataRow.name = name;
			this.dataRow.isDefault = isDefault;
			this.columnTable = ds.DColumnSettings;

			ds.DGridSettings.AddDGridSettingsRow(this.dataRow);
		}

		/// <summary>
		/// Like the public constructor, but adds the row to the caller's dataset so several layouts
		/// can share one.
		/// </summary>
		internal GridSettings(DSSettings ds, String grid, String user, String name, bool isDefault)
		{
			this.dataRow = ds.DGridSettings.NewDGridSettingsRow();
			this.dataRow.key = grid + "." + user + "." + name;
			this.dataRow.grid = grid;
			this.dataRow.user = user;
			this.dataRow.name = name;
			this.dataRow.isDefault = isDefault;
			this.columnTable = ds.DColumnSettings;

			ds.DGridSettings.AddDGridSettingsRow(this.dataRow);
		}

		/// <summary>
		/// The copy lives in its own dataset and is never default; each column is added by name and
		/// then given this column's properties.
		/// </summary>
		public GridSettings Clone()
		{
			GridSettings clone = new GridSettings(this.Grid, this.User, this.Name, false);

			foreach (ColumnSettings gcs in this.Columns)
			{
				ColumnSettings cs = clone.AddColumnSettings(gcs.Name);
				this.CloneProps(gcs, cs);
			}
			return clone;
		}

		/// <summary>
		/// Columns load before the key changes because LoadColumns selects by the current key; each
		/// column row is then repointed at the new key. Example: grid G, user U, renamed to B gives
		/// key G.U.B.
		/// </summary>
		public void Rename(String name)
		{
			this.LoadColumns();
			this.dataRow.key = this.dataRow.grid + "." + this.dataRow.user + "." + name;
			this.dataRow.name = name;

			foreach (ColumnSettings cs in this.Columns)
			{
				cs.GridKey = this.dataRow.key;
			}
		}

		public ArrayList Columns
		{
			get
			{
				if (this.columns == null)
					this.LoadColumns();
				return this.columns;
			}
		}

		public ArrayList ColumnsSortedByVisibleIndex
		{
			get
			{
				ArrayList al = new ArrayList(this.Columns);
				al.Sort(new SortVisibleIndex());
				return al;
			}
		}


		private void LoadColumns()
		{
			this.columns = new ArrayList();

			System.Data.DataRow[] rs = this.columnTable.Select("key_grid='" + this.Key.Replace("'", "''") + "'");
			if (rs == null) return;
			
			foreach (DSSettings.DColumnSettingsRow row in rs)
			{
				this.columns.Add(new ColumnSettings(row));
			}

			//а вдруг индексы не присвоены?
			this.columns.Sort(new SortVisibleIndex());
		}

		public ColumnSettings AddColumnSettings(String name)
		{
			if (this.columns == null) this.LoadColumns();

			ColumnSettings Cim = ColumnSettings.Create((DSSettings) this.dataRow.Table.DataSet, name, this.Key);
			this.columns.Add(Cim);
			return Cim;
		}

		/// <summary>
		/// Queries the table, not the cache, and wraps a new object on each call; returns null when
		/// this grid has no column for that field.
		/// </summary>
		public ColumnSettings GetColumnSettings(String name)
		{
			System.Data.DataRow[] rs = columnTable.Select("field='" + name.Replace("'", "''") + "' and key_grid='" + this.Key.Replace("'", "''") + "'");
			if (rs.Length > 0) return new ColumnSettings(rs[0] as DSSettings.DColumnSettingsRow);

			return null;
		}

		public ArrayList GetVisibleColumns()
		{
			ArrayList vp = new ArrayList();
			foreach (ColumnSettings cols in this.Columns)
			{
				if (cols.Visible)
				{
					vp.Add(cols);
				}
			}
			//И отсортируем список элементов по порядку
			vp.Sort(new SortVisibleIndex());
			return vp;
		}

		/// <summary>
		/// Skips columns at -1 and returns the rest in ascending group order.
		/// </summary>
		public ArrayList GetGroupedColumns()
		{
			ArrayList rl = new ArrayList();
			foreach (ColumnSettings cs in this.Columns)
			{
				if (cs.GroupIndex != -1)
				{
					rl.Add(cs);
				}
			}
			rl.Sort(new SortGroupIndex());
			return rl;
		}
		
		public ArrayList GetSortedColumns()
		{
			ArrayList rl = new ArrayList();
			foreach (ColumnSettings cs in this.Columns)
			{
				if (cs.SortIndex != -1)
				{
					rl.Add(cs);
				}
			}
			rl.Sort(new SortSortIndex());
			return rl;
		}

		public ArrayList GetSortedNoGroupedColumns()
		{
			ArrayList rl = new ArrayList();
			foreach (ColumnSettings cs in this.Columns)
			{
				if (cs.SortIndex > -1 && cs.GroupIndex == -1)
				{
					rl.Add(cs);
				}
			}
			rl.Sort(new SortSortIndex());
			return rl;
		}
		
		/// <summary>
		/// Renumbers sorting so grouped columns come first in group order, at least ascending, and
		/// other sorted columns follow. Example: with groups 0 and 1, non-grouped columns sorted at
		/// 2 and 5 become 2 and 3.
		/// </summary>
		public void ResetSortIndex()
		{
			foreach (ColumnSettings cs in this.GetGroupedColumns())
			{
				cs.SortIndex = cs.GroupIndex;
				if (cs.SortDirection == Xceed.Grid.SortDirection.None)
				{
					cs.SortDirection = Xceed.Grid.SortDirection.Ascending;
				}
			}

			ArrayList rl = this.GetSortedNoGroupedColumns();
			foreach (ColumnSettings cs in rl)
			{
				cs.SortIndex = this.GetGroupedColumns().Count + rl.IndexOf(cs);
			}
		}

		/// <summary>
		/// Grid columns without a stored setting are skipped. Matched columns are ungrouped first
		/// and then take their group template's position, so columns no longer grouped end at -1.
		/// </summary>
		public void Save(GridControl grid)
		{
			foreach (Column column in grid.Columns)
			{
				ColumnSettings cs = this.GetColumnSettings(column.FieldName);
				if (cs != null)
				{
					cs.Title = column.Title;
					cs.Visible = column.Visible;
					cs.VisibleIndex = column.VisibleIndex;
					cs.SortDirection = column.SortDirection;
					cs.SortIndex = column.SortIndex;
					cs.ReadOnly = column.ReadOnly;
					cs.Width = column.Width;
					cs.Aligment = column.HorizontalAlignment;
					cs.GroupIndex = -1;
				}
			}

			foreach (Group group in grid.GroupTemplates)
			{
				ColumnSettings cs = this.GetColumnSettings(group.GroupBy);
				if (cs != null)
				{
					cs.GroupIndex = grid.GroupTemplates.IndexOf(group);
				}
			}
		}
		/// <summary>
		/// Makes column the only grouped one, at index 0; a different previous grouping column is
		/// shown again and loses its sort.
		/// </summary>
		public void SetGrouping(String column, String lastgrouping)
		{
			foreach (ColumnSettings item in this.Columns)
			{
				if (item.Name == lastgrouping && lastgrouping != column)
				{ 
					item.Visible = true;
					item.SortIndex = -1;
				}
				if (item.Name == column)
				{ 
					item.GroupIndex = 0;
				}
				else
				{ 
					item.GroupIndex = -1;
				}
			}
		}
		public void SetGrouping(String column)
		{
			foreach (ColumnSettings item in this.Columns)
			{
				if (item.Name == column)
				{ 
					item.GroupIndex = 0;
				}
				else
				{ 
					item.GroupIndex = -1;
				}
			}
		}

		/// <summary>
		/// Copies every property but the name, so the target keeps its own field and grid key.
		/// </summary>
		private void CloneProps(ColumnSettings cs, ColumnSettings newCs)
		{
			newCs.Title = cs.Title;
			newCs.Aligment = cs.Aligment;
			newCs.FormatSpecifer = cs.FormatSpecifer;
			newCs.GroupIndex = cs.GroupIndex;
			newCs.MinWidth = cs.MinWidth;
			newCs.ReadOnly = cs.ReadOnly;
			newCs.SortDirection = cs.SortDirection;
			newCs.SortIndex = cs.SortIndex;
			newCs.Visible = cs.Visible;
			newCs.VisibleIndex = cs.VisibleIndex;
			newCs.Width = cs.Width;
		}

		/// <summary>
		/// Deletes columns the defaults lack, refreshes title, minimum width, alignment and format
		/// from the defaults, and adds default columns missing here as full copies. The final
		/// reload drops the deleted rows from the cached list.
		/// </summary>
		public void Update()
		{
			if (this.updated == true) return;
			this.updated = true;
			foreach (ColumnSettings cs in this.Columns)
			{
				ColumnSettings defcs = this.DefaultSettings.GetColumnSettings(cs.Name);
				if (defcs == null)
				{
					cs.Remove();
				}
				else
				{
					cs.Title = defcs.Title;
					cs.MinWidth = defcs.MinWidth;
					cs.Aligment = defcs.Aligment;
					cs.FormatSpecifer = defcs.FormatSpecifer;
				}
			}

			foreach (ColumnSettings cs in this.DefaultSettings.Columns)
			{
				if (this.GetColumnSettings(cs.Name) == null)
				{
					ColumnSettings newcs = this.AddColumnSettings(cs.Name);
					this.CloneProps(cs, newcs);
				}
			}

			this.LoadColumns();
		}

		/// <summary>
		/// Reloads and reconciles through Update, then overwrites each column with the default
		/// column of the same name.
		/// </summary>
		public void SetDefault()
		{
			this.LoadColumns();
			this.Update();

			foreach (ColumnSettings cs in this.Columns)
			{
				CloneProps(this.DefaultSettings.GetColumnSettings(cs.Name), cs);
			}
		}
		
		public override string ToString()
		{
			return this.Name;
		}

        /// <summary>
        /// Column rows go first so none is left pointing at the deleted grid key.
        /// </summary>
        internal void Remove() 
		{
			foreach (ColumnSettings cs in this.Columns)
			{
				cs.Remove();
			}
			this.dataRow.Table.Rows.Remove(this.dataRow);
		}
	}
}
