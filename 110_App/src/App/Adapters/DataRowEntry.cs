/*
 * Wraps one grid data row for a selector form. Setting the row raises a change notification, and
 * GetEntry finds the matching result item by the row's index in the grid's data source. Position
 * starts at -1.
 */
using System.Runtime.InteropServices;
using App.GridRules;
using App.Resources;
using App.Search;
using CreditorRegistry;
using Dialogs2;
using Xceed.Grid;

namespace App.Adapters
{
	[ComVisible(true)]
	public class DataRowEntry : NotifierBase
	{
		public long Position;

		private DataRow row;

		public UserSelectorForm GetOwnerForm()
		{
			return (UserSelectorForm)this.Source();
		}

		public DataRow GetRow()
		{
			return this.row;
		}

		public void SetRow(DataRow value)
		{
			this.row = value;
			this.OnNotifyWithValue(StringTable.RowPropertyName(), this.GetOwnerForm().SelectorToolbar);
		}

		public QueryResult.RowItem GetEntry()
		{
			// Needs a row to be set. The grid's DataSource is cast to QueryResult.RowCollection
			// and indexed by the row's Index.
			return ((QueryResult.RowCollection)this.GetRow().GridControl.DataSource)[this.GetRow().Index];
		}

		public bool HasRow()
		{
			return this.GetRow() != null;
		}

		public DataRowEntry(INodeContainer container) : base(container)
		{
			this.Position = -1L;
		}
	}
}
