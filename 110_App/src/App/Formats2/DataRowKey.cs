/*
 * Captures a grid data row's Guid key from one column at construction, then finds the row again by
 * comparing that key with the same column of every data row in a grid. Reading and searching both
 * go through ReadGuidField. It reads the cell from the grid's bound DataTable at the row's index,
 * so the grid's DataSource must be a System.Data.DataTable whose row order matches the grid rows.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Dialogs2;
using Xceed.Grid;

namespace App.Formats2
{
	[ComVisible(true)]
	public class DataRowKey : GridRuleBase
	{
		/// <summary>
		/// Snapshot taken once in the constructor, so later edits to the cell are not seen by
		/// FindRow.
		/// </summary>
		private Guid rowKey;

		private string keyField;

		public static DataRowKey Create(DataRow row, string keyField)
		{
			return new DataRowKey(row, keyField);
		}

		public DataRowKey(DataRow row, string keyField)
		{
			this.keyField = keyField;
			this.rowKey = this.ReadRowKey(row);
		}

		private Guid ReadRowKey(DataRow row)
		{
			return DataRowKey.ReadGuidField(row, this.keyField);
		}

		public override Row FindRow(GridControl grid)
		{
			return DataRowKey.FindRowByKey(grid, this.rowKey, this.keyField);
		}

		public static Guid ReadGuidField(DataRow row, string fieldName)
		{
			System.Data.DataTable dataTable = (System.Data.DataTable)row.GridControl.DataSource;
			Guid guid;
			// A cell holding a Guid returns that value; any other content, DBNull included, yields
			// Guid.Empty.
			if (RuntimeHelpers.GetObjectValue(dataTable.Rows[row.Index][fieldName]) is Guid)
			{
				Guid? guid2 = (Guid?)dataTable.Rows[row.Index][fieldName];
				Guid guid3;
				if (guid2 == null)
				{
					Guid empty = Guid.Empty;
					guid3 = empty;
				}
				else
				{
					guid3 = guid2.GetValueOrDefault();
				}
				guid = guid3;
			}
			else
			{
				guid = Guid.Empty;
			}
			return guid;
		}

		public static Row FindRowByKey(GridControl grid, Guid key, string fieldName)
		{
			// Linear scan that returns the first match, or null when none matches. A key of
			// Guid.Empty matches the first row whose field holds no Guid or holds Guid.Empty.
			foreach (object obj in grid.DataRows)
			{
				DataRow dataRow = (DataRow)obj;
				bool flag = DataRowKey.ReadGuidField(dataRow, fieldName) == key;
				if (flag)
				{
					return dataRow;
				}
			}
			return null;
		}
	}
}
