/*
 * Wraps one binding row that links a folder name and a grid name to a folder key and a grid key,
 * resolving those keys through the LayoutStore.Instance store on each read. Setting either
 * property to null stores StringTable.NoValue(), and a null key column is looked up as that same
 * value.
 */
using App.Resources;

namespace App.Grid
{
	public class LayoutBinding
	{
		public string FolderName
		{
			get
			{
				return lReport.GetFolderName();
			}
		}

		public string GridName
		{
			get
			{
				return lReport.GetGridName();
			}
		}

		public Folder Folder
		{
			get
			{
				return LayoutStore.Instance.FindFolder(lReport.IsFolderKeyNull() ? StringTable.NoValue() : lReport.GetFolderKey());
			}
			set
			{
				if(value == null)
				{
					lReport.SetFolderKey(StringTable.NoValue());
					return;
				}
				// Stores the folder's Name, which is the key of its row in the folder table, so
				// the getter can find it again.
				lReport.SetFolderKey(value.Name);
			}
		}

		public GridLayout Grid
		{
			get
			{
				return LayoutStore.Instance.FindLayoutByKey(lReport.IsGridKeyNull() ? StringTable.NoValue() : lReport.GetGridKey());
			}
			set
			{
				if(value == null)
				{
					lReport.SetGridKey(StringTable.NoValue());
					return;
				}
				// Stores the layout Key, which is what FindLayoutByKey expects.
				lReport.SetGridKey(value.Key);
			}
		}

		//--------------------------------------------------------

		private StoreDataSet.LayoutBindingRow lReport;

		internal LayoutBinding(StoreDataSet.LayoutBindingRow newRow)
		{
			lReport = newRow;
		}

		internal void Remove()
		{
			lReport.Table.Rows.Remove(lReport);
		}
	}
}
