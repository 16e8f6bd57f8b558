/*
 * Describes one entry with a name, label, id, description and size, built either from a data row
 * or as an all-items entry. The row constructor reads a fixed column layout: columns[0] is the
 * name, columns[1] a flag for the marked label and columns[2] a Guid id. The parameterless
 * constructor builds the all-items entry, which starts enabled. ToString gives the all-items name
 * for enabled entries and the row's first column otherwise.
 */
using System;
using System.Data;
using System.Runtime.InteropServices;
using App.Resources;
using Microsoft.VisualBasic.CompilerServices;

namespace Dialogs2
{
	[ComVisible(true)]
	public class RowRecord
	{
		private DataRow row;

		private bool enabled;

		private readonly string[] columns;

		private string name;

		private Guid uniqueId;

		private string label;

		private string description;

		private int width;

		private int height;

		public DataRow GetRow()
		{
			return this.row;
		}

		public void SetRow(DataRow value)
		{
			this.row = value;
		}

		public bool IsEnabled()
		{
			return this.enabled;
		}

		public void SetEnabled(bool value)
		{
			this.enabled = value;
		}

		public string GetName()
		{
			return this.name;
		}

		public void SetName(string value)
		{
			this.name = value;
		}

		public Guid GetUniqueId()
		{
			return this.uniqueId;
		}

		public void SetUniqueId(Guid value)
		{
			this.uniqueId = value;
		}

		public string GetLabel()
		{
			return this.label;
		}

		public void SetLabel(string value)
		{
			this.label = value;
		}

		public string GetDescription()
		{
			return this.description;
		}

		public void SetDescription(string value)
		{
			this.description = value;
		}

		public int GetWidth()
		{
			return this.width;
		}

		public void SetWidth(int value)
		{
			this.width = value;
		}

		public int GetHeight()
		{
			return this.height;
		}

		public void SetHeight(int value)
		{
			this.height = value;
		}

		public RowRecord(DataRow row, string[] columns, bool showMarker)
		{
			this.SetRow(row);
			this.SetName(Conversions.ToString(row[columns[0]]));
			// Because of the short-circuit, columns[1] is converted only when showMarker is true.
			// The label is set only when that value converts to true.
			this.SetLabel((showMarker && Conversions.ToBoolean(row[columns[1]])) ? StringTable.MarkedLabel() : string.Empty);
			object value = row[columns[2]];
			Guid id;
			// A null or DBNull id becomes the empty Guid; any other value must be a boxed Guid for
			// the cast.
			if (value == null || Convert.IsDBNull(value))
			{
				id = default(Guid);
			}
			else
			{
				id = (Guid)value;
			}
			this.SetUniqueId(id);
			this.SetDescription(StringTable.DefaultDescription());
			// Entries with a label are 394 wide and 60 high. Those without are 454 wide and 0
			// high, the same as the all-items entry.
			this.SetWidth(string.IsNullOrEmpty(this.GetLabel()) ? 454 : 394);
			this.SetHeight(string.IsNullOrEmpty(this.GetLabel()) ? 0 : 60);
			// ToString of a disabled entry later reads columns[0] from the row through this field.
			this.columns = columns;
		}

		public RowRecord()
		{
			this.SetEnabled(true);
			this.SetName(StringTable.AllItemsName());
			this.SetUniqueId(Guid.Empty);
			this.SetLabel(string.Empty);
			this.SetDescription(StringTable.AllItemsDescription());
			this.SetWidth(454);
			this.SetHeight(0);
		}

		public override string ToString()
		{
			string result;
			// The row constructor leaves enabled false, so row entries show their first column
			// unless SetEnabled(true) is called.
			if (this.IsEnabled())
			{
				result = StringTable.AllItemsName();
			}
			else
			{
				result = this.GetRow()[this.columns[0]].ToString();
			}
			return result;
		}
	}
}
