/*
 * Report row element in two forms. A data row appends one ECell per visible column, in display
 * order, when evaluated. A group header row only sets is_grouped to 1 and the header text. Each
 * cell's text and type come from the value's type and the column's format string.
 */
using System;
using OBVEVO.Reports.CS.ReportLib;
using OBVEVO.Common.CS.Reports;
using Xceed.Grid;
using Attribute = OBVEVO.Reports.CS.ReportLib.Attribute;

namespace OBVEVO.Common.CS.Reports.Gartaro
{
		/// <summary>
		/// Данные строки грида
		/// </summary>
		internal class ERow: Element
		{
			protected Xceed.Grid.DataRow row;
			[ElementAttribute("is_grouped", "0")]
			internal Attribute isGrouped;
			[ElementAttribute("group_header", "[ЗАГОЛОВОК]")]
			internal Attribute groupHeader;

			public ERow(Xceed.Grid.DataRow row)
				:base("row", ElementKind.INVISIBLE, "Данные строки")
			{
				this.row = row;
			}

			/// <summary>
			/// A header row has no grid row, so _Eval adds no cells for it.
			/// </summary>
			public ERow(string header)
				:base("row", ElementKind.INVISIBLE, "Данные строки")
			{
				isGrouped.Value = "1";
				groupHeader.Value = header;
			}

			protected override void _Eval(object context)
			{
				// Other contexts, and header rows, produce no cells.
				if (context is CGridContext && row != null)
				{
					CGridContext gridContext = context as CGridContext;
					// The table row is the one the grid row shows, so sorting or grouping the grid
					// does not change it.
					System.Data.DataRow dataRow = row.SourceObject is System.Data.DataRowView ? ((System.Data.DataRowView)row.SourceObject).Row : row.SourceObject as System.Data.DataRow;

					for (int i = 0; i < gridContext.visColumns.Count; i++)
					{
						Column column = (Column)gridContext.visColumns.GetByIndex(i);
						// The cell is looked up by the column's Index, not by its visible position
						// i.
						Cell cell = row.Cells[column.Index];
						string data = string.Empty;
						string type = "General";

						// A null value gives an empty cell of type General.
						if (cell.Value != null)
						{
							// This field's text is taken from the underlying table's mail_number
							// column, and stays empty if that column or row is missing; its type
							// stays General.
							if (cell.FieldName == "_mail_no")
							{
								if (dataRow != null && dataRow.Table.Columns.Contains("mail_number"))
									data = dataRow["mail_number"].ToString();
							}
							else
							{
								// The type comes only from the format string: the two date formats
								// give a quoted Short Date, the two numeric formats give 0.00, and
								// any other format keeps General.
								switch (column.FormatSpecifier)
								{
									case "dd/MM/yyyy HH:mm":
									case "dd/MM/yyyy":
										type = "\"Short Date\"";
										break;
									case "#,##0.00; ; ":
									case "#,##0.00":
										type = "0.00";
										break;
								}

								if (cell.Value is DateTime)
								{
									DateTime date = (DateTime)cell.Value;
									// DateTime.MinValue is written as empty. Other dates use the
									// culture's short date pattern followed by a space.
									if (date > DateTime.MinValue)
										data = string.Format("{0:d} ", date);
									else
										data = "";
								}
								else if (cell.Value is bool)
								{
									// A bool is written as one of two fixed Russian words.
									data = (bool)cell.Value ? "Да" : "Нет";
								}
								else if (cell.Value is DBNull)
								{
									data = "";
								}
								else
								{
									data = cell.Value.ToString();
								}
							}
						}

						AppendChild(new ECell(type, data));
					}
				}
			}
		}
}
