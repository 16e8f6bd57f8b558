/*
 * Wraps one folder row of the store's dataset together with the item rows selected for it by Name.
 * Items are loaded lazily from the dataset's item table on first use and kept in a list. AddItem
 * creates a row and appends its wrapper to that list, while FindItem queries the table afresh and
 * returns a new wrapper. Remove deletes the item rows held in the list before the folder row
 * itself.
 */
using System.Collections;
using App.Resources;

namespace App.Grid
{
	public class Folder
	{
		private StoreDataSet.FolderRow lTreeFilter;
		private StoreDataSet.FolderItemTable lDataFilters;
		/// <summary>
		/// Null until Items or AddItem first loads it; after that, rows added to the table by other
		/// paths do not appear in it.
		/// </summary>
		private ArrayList lFilters;

		public string Name
		{
			get
			{
				return lTreeFilter.GetKey();
			}
		}

		public string Path
		{
			get
			{
				return lTreeFilter.GetPath();
			}
		}


		public string Category
		{
			get
			{
				return lTreeFilter.GetCategory();
			}
		}

		public string Kind
		{
			get
			{
				return lTreeFilter.GetKind();
			}
		}

		//--------------------------------------------------------

		internal void Remove()
		{
			foreach(FolderItem filter in Items)
			{
				filter.Remove();
			}
			this.lTreeFilter.Table.Rows.Remove(this.lTreeFilter);
		}

		internal Folder(StoreDataSet.FolderRow newRow)
		{
			lTreeFilter = newRow;
			lDataFilters = ((StoreDataSet)(newRow.Table.DataSet)).Contacts;
		}

		//--------------------------------------------------------

		public ArrayList Items
		{
			get
			{
				if(lFilters == null)
				{
					LoadFilters();
				}
				return lFilters;
			}
		}

		private void LoadFilters()
		{
			// Replaces any earlier list, so wrappers handed out from an old list are no longer
			// part of Items.
			lFilters = new ArrayList();
			// Name is inserted into the select expression with its quotes doubled.
			System.Data.DataRow[] rows = lDataFilters.Select(StringTable.ItemsOfFolderFilter() + EscapeFilterValue(Name) + StringTable.FilterEnd());
			// An empty match leaves an empty list rather than null, so Items never returns null
			// after loading.
			if(rows == null)
			{
				return;
			}
			foreach(StoreDataSet.FolderItemRow request in rows)
			{
				lFilters.Add(new FolderItem(request));
			}
		}

		public FolderItem AddItem( string name )
		{
			if(lFilters == null)
			{
				LoadFilters();
			}
			// The new row is tied to this folder's Name, so a later load selects it too; loading
			// first ensures the list exists before the append.
			FolderItem filter = FolderItem.Create((StoreDataSet)lTreeFilter.Table.DataSet,name,Name);
			lFilters.Add(filter);
			return filter;
		}

		public FolderItem FindItem(string name)
		{
			// Returns a fresh wrapper around the first matching row, or null when nothing matches,
			// not an object from Items.
			System.Data.DataRow[] rows = lDataFilters.Select(StringTable.ItemByNameFilter() + EscapeFilterValue(name) + StringTable.ItemFolderFilterPart() + EscapeFilterValue(Name) + StringTable.FilterEnd());

			if(rows.Length != 0)
			{
				return new FolderItem((StoreDataSet.FolderItemRow)rows[0]);
			}
			return null;
		}

		/// <summary>
		/// Example: a'b becomes a''b, so the quote cannot end the filter literal early; null is
		/// returned unchanged.
		/// </summary>
		private static string EscapeFilterValue(string value)
		{
			return value == null ? value : value.Replace("'", "''");
		}
	}
}
