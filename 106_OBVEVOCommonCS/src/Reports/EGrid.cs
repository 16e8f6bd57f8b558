/*
 * Report element that turns a CGridContext into output: first column descriptions scaled to the
 * page width, then rows. Each data row becomes one ERow. When the grid has groups, each group
 * yields a header row followed by its nested groups or its data rows, depth first. The page
 * orientation attribute comes from the context's landscape flag.
 */
using System;
using System.Collections;
using OBVEVO.Reports.CS.ReportLib;
using Xceed.Grid;
using OBVEVO.Common.CS.Reports.Gartaro;
using Attribute = OBVEVO.Reports.CS.ReportLib.Attribute;

namespace OBVEVO.Common.CS.Reports
{
	public class EGrid: Element
	{
		const double pageWidth  =  738;
		[ElementAttribute("orientation", "landscape")]
		internal Attribute orientation;
		public EGrid(): base("grid", ElementKind.INVISIBLE, "Список объектов из грида")
		{
		}
		protected override void _Eval(object context)
		{
            if (context == null)
                return;

			// Contexts of any other type produce no output.
			if (context is CGridContext)
			{
				CGridContext gridContext = context as CGridContext;
				
				orientation.Value = gridContext.isLandscapePage ? "landscape" : "portrait";

				#region Колонки
				AppendColumns(gridContext.visColumns);
				#endregion

				#region Данные
				if (gridContext.grid.Groups.Count > 0)
				{
					foreach (Group group in gridContext.grid.Groups)
					{
						AppendGroup(group);
					}
				}
				else
				{
					foreach (DataRow row in gridContext.grid.GetSortedDataRows(false))
					{
						AppendChild(new ERow(row));
					}
				}
                #endregion


            }
		}

		private void AppendColumns(SortedList sortedColumns)
		{
			int sumWidth = 0;
			int i = 0;

			// The first pass sums the grid widths so the second pass can give each column its
			// proportional share of the fixed page width.
			for (i = 0; i < sortedColumns.Count; i++)
			{
				sumWidth += ((Column)sortedColumns.GetByIndex(i)).Width;
			}
			
			for (i = 0; i < sortedColumns.Count; i++)
			{
				Column column = (Column)sortedColumns.GetByIndex(i);
                // The product is a double, so there is no integer truncation. With widths 100 and
                // 300 (sum 400), 184.5 and 553.5 round to even: 184 and 554.
                AppendChild(new EColumn(column, Math.Round((pageWidth * column.Width / sumWidth))));
            }

		}

		private void AppendGroup(Group group)
		{
			// Indents the header with 8 non-breaking spaces per nesting level, so a level-2 group
			// gets 16.
			string title = group.Level>0?new string('\u00A0',8*group.Level):"";
			// The header title is taken from the group's first header row.
			title+=((GroupManagerRow)group.HeaderRows[0]).Title;
			
			AppendChild(new ERow(title));
                        
			if (group.Groups.Count > 0)
			{
                foreach (Group childGroup in group.Groups)
                    AppendGroup(childGroup);
			}
			else
			{
				foreach (DataRow row in group.GetSortedDataRows(false))
                    AppendChild(new ERow(row));
			}
		}
    }
}
