/*
 * Gathers what a grid report needs: the grid, a landscape flag, and the visible columns keyed by
 * VisibleIndex, so reading the SortedList by position gives display order.
 */
using Xceed.Grid;
using System.Collections;

namespace OBVEVO.Common.CS.Reports
{
	public class CGridContext
	{
		public GridControl grid;
		
		public SortedList visColumns;

		public bool isLandscapePage=false;

		public CGridContext( GridControl _grid )
		{
			Init(_grid);
		}

		public CGridContext (GridControl _grid, bool landscapepage)
		{
			Init( _grid );
			isLandscapePage = landscapepage;
		}

		private void Init( GridControl c )
		{
			grid = c;
			// With a null grid, visColumns stays null.
			if( grid != null )
			{
				visColumns = new SortedList();
				foreach(Column col in grid.Columns)
				{
					// This titled column is widened before its width is read, which gives it a
					// larger share of the page in EGrid.
					if (col.Title == "Банковские реквизиты")
						col.Width = 265;
					if( col.Visible )
					{
					 // SortedList.Add throws on a duplicate key, so two visible columns with the
					 // same VisibleIndex would fail here.
					 visColumns.Add(col.VisibleIndex, col);
					}
						
				}
			}
		}

  }
}
