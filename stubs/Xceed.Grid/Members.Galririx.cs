// Stand-in for Xceed.Grid (see GridControl.cs): members that GALRIRIX.Merger (057) calls.
using System;
using System.Windows.Forms;

namespace Xceed.Grid
{
    public partial class GridControl
    {
        /// <summary>The grid's caption, kept as the control's text.</summary>
        public string Title
        {
            get => Text;
            set => Text = value;
        }

        /// <summary>Whether the grid takes the focus and a selection.</summary>
        public new bool CanSelect
        {
            get => base.CanSelect;
            set => SetStyle(ControlStyles.Selectable, value);
        }
    }

    public partial class Column
    {
        /// <summary>The width that shows the title and every data row's text of the column whole.</summary>
        public int GetFittedWidth()
        {
            int width = TextRenderer.MeasureText(Title ?? "", Font).Width;
            if (parentGrid != null)
                foreach (DataRow row in parentGrid.DataRows)
                {
                    Cell cell = row.Cells[this];
                    if (cell != null) width = Math.Max(width, TextRenderer.MeasureText(cell.GetTextToPaint(), cell.Font).Width);
                }
            return width + 8;
        }
    }

    public abstract partial class Cell
    {
        /// <summary>The name the cell is known by: its column's field name.</summary>
        public string AccessibleName => ParentColumn?.FieldName;
    }
}
