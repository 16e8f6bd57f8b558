/*
 * Column header row whose cells are SortableHeaderCell instances, one per column, and which paints
 * no background of its own.
 */
using System.Runtime.InteropServices;
using Xceed.Grid;

namespace Dialogs2
{
    [ComVisible(true)]
    public class ColumnHeaderRow : ColumnManagerRow
    {
        public ColumnHeaderRow()
        {
        }

        protected override Cell CreateCell(Column column)
        {
            return new SortableHeaderCell(column);
        }

        protected override void PaintBackground(GridPaintEventArgs e)
        {
        }
    }
}
