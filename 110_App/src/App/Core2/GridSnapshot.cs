/*
 * Captures a grid with its visible columns keyed by VisibleIndex, so iterating the SortedList
 * gives screen order. With a null grid, VisibleColumns stays null.
 */
using System.Collections;
using Xceed.Grid;
using App.Resources;

namespace App.Core2
{
    public class GridSnapshot
    {
        public GridControl Grid;
        public SortedList VisibleColumns;
        public bool IsLandscape;
        public GridSnapshot(GridControl grid)
        {
            this.Initialize(grid);
        }
        public GridSnapshot(GridControl grid, bool isLandscape)
        {
            this.Initialize(grid);
            this.IsLandscape = isLandscape;
        }
        private void Initialize(GridControl grid)
        {
            this.Grid = grid;
            if (this.Grid != null) {
                this.VisibleColumns = new SortedList();
                foreach (Column column in this.Grid.Columns) {
                    // Changes the live grid: any column with this title gets width 265, whether it
                    // is visible or not, before widths are read for the report.
                    if (column.Title == StringTable.Mw()) {
                        column.Width = 265;
                    }
                    if (column.Visible) {
                        // SortedList.Add throws ArgumentException if two visible columns share a
                        // VisibleIndex.
                        this.VisibleColumns.Add(column.VisibleIndex, column);
                    }
                }
            }
        }
    }
}
