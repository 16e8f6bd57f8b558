/*
 * Column description element for grid reports. It receives its page-scaled width when built. When
 * evaluated with a CGridContext, it copies the grid column's title and maps the horizontal
 * alignment to a lowercase word.
 */
using System;
using OBVEVO.Reports.CS.ReportLib;
using OBVEVO.Common.CS.Reports;
using Xceed.Grid;
using Attribute = OBVEVO.Reports.CS.ReportLib.Attribute;

namespace OBVEVO.Common.CS.Reports.Gartaro
{
		/// <summary>
		/// Описание колонки
		/// </summary>
		internal class EColumn: Element
		{
			protected Xceed.Grid.Column col;
			[ElementAttribute("width", "40")]
			internal Attribute width;
			[ElementAttribute("align", "left")]
			internal Attribute align;
			[ElementAttribute("title", "[ЗАГОЛОВОК]")]
			internal Attribute title;

			public EColumn(Xceed.Grid.Column col, double iwidth)
				:base("column", ElementKind.INVISIBLE, "Описание колонки")
			{
				this.col = col;
				// The width is stored as text using the current culture's number format.
				width.Value = iwidth.ToString();
			}

			protected override void _Eval(object context)
			{
				// Any other context leaves the title and alignment attributes unchanged.
				if (context is CGridContext)
				{
					title.Value = col.Title;

					// Alignments other than these three leave align unchanged.
					switch (col.HorizontalAlignment)
					{
						case Xceed.Grid.HorizontalAlignment.Center:
							this.align.Value = "center";
							break;
						case Xceed.Grid.HorizontalAlignment.Left:
							this.align.Value = "left";
							break;
						case Xceed.Grid.HorizontalAlignment.Right:
							this.align.Value = "right";
							break;
					}
				}
			}
		}
}
