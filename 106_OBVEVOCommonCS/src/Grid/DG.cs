/*
 * Builds read-only table styles for a DataGrid and adds full-row-selection bool and text columns
 * to them. AddStyle creates a style and registers it with the grid, and each Add*Column call
 * appends to that style's GridColumnStyles, so column order follows call order. For text columns,
 * a type value picks the format string and alignment.
 */
using System.Windows.Forms;

namespace OBVEVO.Common.CS.Grid {
	public sealed class DG {
		#region Type Definitions	

		public enum Types {
			STRING,
			DATE,
			DOUBLE,
			INT,
			LONG
		}
		#endregion

		/// <summary>
		/// The private constructor blocks creating instances, because every member here is static.
		/// </summary>
		private DG() {
		}

		public static DataGridTableStyle AddStyle(DataGrid ctlGrid, 
			string mappingName) {
			DataGridTableStyle	tblStyle;

			tblStyle = new DataGridTableStyle();
			tblStyle.MappingName = mappingName;
			tblStyle.DataGrid = ctlGrid;
			// The style and each column are marked read-only; editing a text column still depends
			// on its own SetCellEditState handler.
			tblStyle.ReadOnly = true;
			ctlGrid.TableStyles.Add(tblStyle);
			return tblStyle;
		}

		public static FullRowSelectionBoolColumn AddBoolColumn(
			DataGridTableStyle style, string name,
			string mappingName, int width, object trueValue,
			object falseValue) {
			FullRowSelectionBoolColumn	col;

			col = new FullRowSelectionBoolColumn();

			col.TrueValue = trueValue;
			col.FalseValue = falseValue; 

			col.HeaderText = name;
			col.MappingName = mappingName;
			col.NullText = "";
			col.Width = width;
			col.ReadOnly = true;
			style.GridColumnStyles.Add(col);
			return col;
		}

		public static FullRowSelectionTextColumn AddTextColumn(
			DataGridTableStyle style, string name, 
			string mappingName, int width, Types type) {
			FullRowSelectionTextColumn	col;

			col = new FullRowSelectionTextColumn();

			string	format = string.Empty;
			HorizontalAlignment	align = HorizontalAlignment.Left; 

			// Columns with a width of zero or less keep the empty format and left alignment, as
			// STRING always does. For example, DOUBLE at width 80 gives "n" and right alignment,
			// but DOUBLE at width 0 gives "" and left alignment.
			if (width > 0) {
				switch (type) {
					case Types.DATE:
						format = "d";
						align = HorizontalAlignment.Center;
						break;
					case Types.DOUBLE:
						format = "n";
						align = HorizontalAlignment.Right;
						break;
					case Types.LONG:
						format = "d";
						align = HorizontalAlignment.Right;
						break;
					case Types.INT:
						format = "g";
						align = HorizontalAlignment.Right;
						break;
				}
			}

			col.Format = format;
			col.FormatInfo = null;
			col.Alignment = align;

			col.HeaderText = name;
			col.MappingName = mappingName;
			col.NullText = "";
			col.Width = width;
			col.ReadOnly = true;
			style.GridColumnStyles.Add(col);
			return col;
		}
	}
}
