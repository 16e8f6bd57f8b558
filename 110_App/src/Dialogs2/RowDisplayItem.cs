/*
 * Gives a data row a display string through ToString. It shows either the first named column or a
 * composite format string filled with the values of all named columns.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Runtime.InteropServices;
using App.Resources;
using Microsoft.VisualBasic.CompilerServices;

namespace Dialogs2
{
	[ComVisible(true)]
	public class RowDisplayItem
	{
		private DataRow row;

		private readonly string[] columns;

		private readonly string format;

		public DataRow GetRow()
		{
			return this.row;
		}

		public void SetRow(DataRow value)
		{
			this.row = value;
		}

		public RowDisplayItem(DataRow row, string[] columns, string format)
		{
			this.SetRow(row);
			this.columns = columns;
			this.format = format;
		}

		public override string ToString()
		{
			string result;
			if (string.IsNullOrEmpty(this.format))
			{
				// With no format only columns[0] is used, and DBNull there gives an empty string.
				result = this.GetRow()[this.columns[0]].ToString();
			}
			else
			{
				List<string> values = new List<string>();
				foreach (string column in this.columns)
				{
					// DBNull values become the missing-value text, so every format placeholder
					// gets a string.
					if (!Convert.IsDBNull(this.GetRow()[column]))
					{
						values.Add(Conversions.ToString(this.GetRow()[column]));
					}
					else
					{
						values.Add(StringTable.MissingValueText());
					}
				}
				// Column order maps to format indexes: two columns whose values are A and B with
				// "{0} ({1})" give "A (B)".
				result = string.Format(this.format, values.ToArray());
			}
			return result;
		}
	}
}
