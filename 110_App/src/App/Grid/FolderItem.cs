/*
 * Exposes one folder item row as typed properties, giving StringTable.NoValue() for a null text or
 * hint column and zero for a null order. An instance either wraps an existing row or comes from
 * Create, which adds a new row to the store's item table.
 */
using App.Resources;

namespace App.Grid
{
	public class FolderItem
	{

		private StoreDataSet.FolderItemRow lFilter;

		public string Path
		{
			get
			{
				return lFilter.GetKey();
			}
			set
			{
				lFilter.SetKey(value);
			}
		}

		public string Value
		{
			get
			{
				return lFilter.GetFolder();
			}
			set
			{
				lFilter.SetFolder(value);
			}
		}

		public string Title
		{
			get
			{
				if(lFilter.IsTextNull())
				{
					return StringTable.NoValue();
				}
				else
				{
					return lFilter.GetText();
				}
			}
			set
			{
				lFilter.SetText(value);
			}
		}

		public string Subtitle
		{
			get
			{
				if(lFilter.IsHintNull())
				{
					return StringTable.NoValue();
				}
				else
				{
					return lFilter.GetHint();
				}
			}
		}

		public int Position
		{
			get
			{
				if(lFilter.IsOrderNull())
				{
					return 0;
				}
				else
				{
					return lFilter.GetOrder();
				}
			}
			set
			{
				lFilter.SetOrder(value);
			}
		}

		/// <summary>
		/// Only the row is removed; a Folder that loaded this item keeps the wrapper in its list.
		/// </summary>
		internal void Remove()
		{
			lFilter.Table.Rows.Remove(lFilter);
		}

		internal FolderItem(StoreDataSet.FolderItemRow newRow)
		{
			lFilter = newRow;
		}
		
		/// <summary>
		/// Key and folder are filled before the row is added, so the row enters the table already
		/// tied to its folder and a folder load can select it.
		/// </summary>
		internal static FolderItem Create(StoreDataSet dataSet, string path, string folderName)
		{
			StoreDataSet.FolderItemRow newRow = dataSet.Contacts.NewFolderItemRow();
			newRow.SetKey(path);
			newRow.SetFolder(folderName);
			dataSet.Contacts.AddFolderItemRow(newRow);
			return new FolderItem(newRow);
		}

	}

}
