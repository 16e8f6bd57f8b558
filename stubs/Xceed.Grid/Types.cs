// Stand-in for Xceed.Grid (Xceed Grid for WinForms, commercial): enums, event arguments and interfaces of the grid.
using System;
using System.Drawing;

namespace Xceed.Grid
{
    public enum SortDirection { None, Ascending, Descending }

    public enum HorizontalAlignment { Default, Left, Center, Right }

    public enum VerticalAlignment { Default, Top, Center, Bottom }

    /// <summary>How a row works out its height from its cells.</summary>
    public enum AutoHeightMode { None, Minimum, AllContent, Automatic, Wrap, WordWrapWithFixedColumnWidth, Shrink, MultiLine }

    public enum GridScrollBars { None, Horizontal, Vertical, Both }

    public enum ShowPlusMinus { Never, No, Always, Yes, Auto }

    /// <summary>Paint arguments: the graphics are moved so that the element starts at (0, 0).</summary>
    public class GridPaintEventArgs : EventArgs
    {
        public GridPaintEventArgs(Graphics graphics, Rectangle clientRectangle, Rectangle displayRectangle, bool printing)
        {
            Graphics = graphics;
            ClientRectangle = clientRectangle;
            DisplayRectangle = displayRectangle;
            Printing = printing;
        }

        public Graphics Graphics { get; }
        public Rectangle ClientRectangle { get; }
        public Rectangle DisplayRectangle { get; }
        public bool Printing { get; }
    }

    /// <summary>Draws a cell's value in place of the default text.</summary>
    public interface ICellViewer
    {
        int GetFittedHeight(Cell cell, AutoHeightMode mode);
        int GetFittedWidth(Cell cell);
        /// <summary>Returns false to let the cell draw its default text.</summary>
        bool PaintCellValue(GridPaintEventArgs e, Cell cell);
    }

    /// <summary>Edits a cell's value with a WinForms control placed over the cell.</summary>
    public interface ICellEditor
    {
        /// <summary>True when the editor draws the cell content itself while it is shown.</summary>
        bool InPlace { get; }
        System.Windows.Forms.Control Control { get; }
        void Activate(Cell cell);
        object GetValue(Cell cell);
    }

    public class AddingDataRowEventArgs : EventArgs
    {
        public AddingDataRowEventArgs(DataRow dataRow) { DataRow = dataRow; }
        public DataRow DataRow { get; set; }
        public bool Cancel { get; set; }
    }

    public delegate void AddingDataRowEventHandler(object sender, AddingDataRowEventArgs e);

    public class GroupAddedEventArgs : EventArgs
    {
        public GroupAddedEventArgs(Group group, DataRow dataRow)
        {
            Group = group;
            DataRow = dataRow;
        }

        public Group Group { get; }

        /// <summary>The first data row of the new group.</summary>
        public DataRow DataRow { get; }
    }

    public delegate void GroupAddedEventHandler(object sender, GroupAddedEventArgs e);

    public class InitializingDetailGridEventArgs : EventArgs
    {
        public InitializingDetailGridEventArgs(DetailGrid grid) { Grid = grid; }
        public DetailGrid Grid { get; }
    }

    public delegate void InitializingDetailGridEventHandler(object sender, InitializingDetailGridEventArgs e);

    /// <summary>Holds the licence key the callers set; the stand-in has no licensing of its own.</summary>
    public static class Licenser
    {
        public static string LicenseKey { get; set; }
    }
}
