/*
 * Builds report elements from an Xceed grid for the report library. CGridContext captures a grid
 * and its visible columns and is passed as the context when elements are evaluated. EColumn takes
 * a column's title and alignment from its Column. ERow walks the context's visible columns in
 * order and appends one EType per cell, and each EType appends an EData holding the cell text. The
 * attribute values of these elements are set in _Eval, so header and cell content exists only
 * after evaluation with a CGridContext.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using log4net;
using Xceed.Grid;
using GALRIRIX.ReportLib;
using Attribute = GALRIRIX.ReportLib.Attribute;

namespace GALRIRIX.Common.Reports
{
	public class CGridContext
	{
		public GridControl grid;
        /// <summary>
        /// Keys are VisibleIndex values, so GetByIndex(i) yields columns from left to right. Two
        /// columns with the same visible index would make Add throw.
        /// </summary>
        public SortedList visColumns; // Sorted by visible index
        public bool isLandscapePage;
		
		public CGridContext(GridControl _grid)
		{
			InitGrid(_grid);
		}
			
		public CGridContext(GridControl _grid, bool landscapepage)
		{
			InitGrid(_grid);
			isLandscapePage = landscapepage;
		}
			
		/// <summary>
		/// Hidden columns are left out. With a null grid, visColumns stays null.
		/// </summary>
		private void InitGrid(GridControl _grid) 
		{
			grid = _grid;
			if (grid != null) 
			{
				visColumns = new SortedList();
				foreach (Column c in grid.Columns) 
				{
					if (c.Visible) {
						visColumns.Add(c.VisibleIndex, c);
					}									
				}
			}
		}
			
	}


    internal class EType : Element
    {
        protected string _type;
        protected string _data;
        [ElementAttribute("type", "General")]
        internal Attribute type;

		/// <summary>
		/// The style goes into the type attribute and the text is kept for a child EData.
		/// </summary>
		public EType(string type, string data) : base ("type", ElementKind.Instant, "")
		{
            _type = type;
            _data = data;
        }


        /// <summary>
        /// Each evaluation sets the style, then appends a fresh EData child carrying the stored
        /// text.
        /// </summary>
        protected override void _Eval(object context)
        {
            type.Value = _type;
            base.AppendChild(new EData(_data));
        }


    }


	internal class EData : Element
	{
        protected string _data;
        [ElementAttribute("data", "")]
        internal Attribute data;

		public EData( string data) : base ("data", ElementKind.Instant, "")
		{
            _data = data;
        }


        protected override void _Eval(object context)
        {
            data.Value = _data;
        }


    }


	internal class ERow : Element
	{
		protected DataRow _row;
		[ElementAttribute("is_grouped", "0")]
		internal Attribute isGrouped;
		[ElementAttribute("group_header", "[ЗАГОЛОВОК]")]
		internal Attribute groupHeader;

		public ERow(DataRow row) : base("row", ElementKind.Instant, "Данные строки") 
		{
			this._row = row;
		}

		/// <summary>
		/// _row stays null here, so _Eval appends no cells and the element carries only the group
		/// flag and header.
		/// </summary>
		public ERow(string header) : base("row", ElementKind.Instant, "Данные строки")
		{
			isGrouped.Value = "1";
			groupHeader.Value = header;
		}

		/// <summary>
		/// Other contexts, and rows built from a header, produce no children.
		/// </summary>
		protected override void _Eval(object context)
		{
			if ((context is CGridContext) && (_row != null)) 
			{
				CGridContext gridcontext = context as CGridContext;
				for (int i = 0; i < gridcontext.visColumns.Count; i++) 
				{
					Column col = (Column)gridcontext.visColumns.GetByIndex(i);
					// The cell is looked up by col.Index, the column's position in the grid, not
					// by its visible position.
					Cell cell = _row.Cells[col.Index];
					string sData = string.Empty;
                    string sStyle = "General";

                    if (cell.Value != null)
                    {
                        // Maps a grid format to a spreadsheet style. For example "#,##0.00" gives
                        // "0.00", and both date formats give a quoted Short Date. Any other format
                        // stays General.
                        switch (col.FormatSpecifier)
                        {
                            case "dd/MM/yyyy HH:mm":
                            case "dd/MM/yyyy":
                                sStyle = "\"Short Date\"";
                                break;
                            case "#,##0.00; ; ":
                            case "#,##0.00":
                                sStyle = "0.00";
                                break;
                        }

                        if (cell.Value is DateTime)
                        {
                            DateTime dt = (DateTime)cell.Value; 
                            // DateTime.MinValue counts as no date and gives empty text. Other
                            // dates use the current culture's short date pattern followed by a
                            // trailing space.
                            if (dt > DateTime.MinValue)
                            {
                                sData = String.Format("{0:d} ", dt);
                            }
                            else
                            {
                                sData = "";
                            }
                        }
                        else if (cell.Value is bool)
                        {
                            sData = ((bool)cell.Value) ? "Да" : "Нет";
                        }
                        else if (cell.Value is System.DBNull)
                        {
                            sData = "";
                        }
                        else
                        {
                            sData = cell.Value.ToString();
                        }
                    }
                    // One EType is added for every visible column, even when the value is null
                    // with empty text and General style, so cells stay lined up with the columns.
                    AppendChild(new EType(sStyle, sData));
                }
			}
		}
	}


	internal class EColumn : Element
	{
		protected Column _col;
		[ElementAttribute("width", "40")]
		internal Attribute width;
		[ElementAttribute("align", "left")]
		internal Attribute align;
		[ElementAttribute("title", "[ЗАГОЛОВОК]")]
		internal Attribute title;

		public EColumn(Column col, double iwidth) : base("column", ElementKind.Instant, "Описание колонки")
		{
			_col = col;
			// The double is written with ToString, so its decimal separator follows the current
			// culture.
			width.Value = iwidth.ToString();
		}

		protected override void _Eval(object context)
		{
			// Outside a CGridContext the title and align keep their defaults. Alignments other
			// than the three listed leave align unchanged.
			if (context is CGridContext) 
			{
				title.Value = _col.Title;
				switch (_col.HorizontalAlignment) 
				{
					case Xceed.Grid.HorizontalAlignment.Left:
						align.Value = "left";
						break;
					case Xceed.Grid.HorizontalAlignment.Center:
						align.Value = "center";
						break;
					case Xceed.Grid.HorizontalAlignment.Right:
						align.Value = "right";
						break;
				}
			}
		}
	}
}
