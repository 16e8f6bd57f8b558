// Stand-in for Xceed.Grid (Xceed Grid for WinForms, commercial): the columns of a grid.
using System;
using System.Drawing;

namespace Xceed.Grid
{
    /// <summary>A column: which field it shows, its title, width, order, format and sort order.</summary>
    public partial class Column : VisualGridElement
    {
        internal DetailGrid parentGrid;
        private string title;
        private int width = 100;
        private SortDirection sortDirection = SortDirection.None;
        private ICellViewer cellViewer;
        private ICellEditor cellEditor;

        public Column() { }

        public Column(string fieldName)
        {
            FieldName = fieldName;
        }

        public Column(string fieldName, Type dataType) : this(fieldName)
        {
            DataType = dataType;
        }

        public string FieldName { get; set; }

        /// <summary>Sets the field name and type of a column added by code.</summary>
        public void Initialize(string fieldName, Type dataType)
        {
            FieldName = fieldName;
            DataType = dataType ?? typeof(object);
        }

        public event EventHandler WidthChanged;

        public event EventHandler VisibleIndexChanged;

        internal void RaiseVisibleIndexChanged() => VisibleIndexChanged?.Invoke(this, EventArgs.Empty);

        /// <summary>Width that shows the title and every value of the column in full.</summary>
        public int GetFittedWidth()
        {
            int width = System.Windows.Forms.TextRenderer.MeasureText(Title ?? "", Font).Width + 16;
            if (parentGrid != null)
                foreach (DataRow row in parentGrid.DataRows)
                {
                    Cell cell = row.Cells[this];
                    if (cell != null) width = Math.Max(width, cell.GetFittedWidth());
                }
            return width;
        }

        public string Title
        {
            get => title ?? FieldName;
            set
            {
                title = value;
                Invalidate();
            }
        }

        public Type DataType { get; set; } = typeof(object);

        public int Width
        {
            get => width;
            set
            {
                width = Math.Max(Math.Max(MinWidth, 0), value);
                if (MaxWidth > 0 && width > MaxWidth) width = MaxWidth;
                parentGrid?.GridControl?.InvalidateLayout();
                WidthChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public int MinWidth { get; set; }

        public int MaxWidth { get; set; }

        public override bool Visible
        {
            get => base.Visible;
            set => base.Visible = value;
        }

        public bool ReadOnly { get; set; }

        public bool CanBeSorted { get; set; } = true;

        public bool CanBeGrouped { get; set; } = true;

        public bool Fixed { get; set; }

        public string FormatSpecifier { get; set; }

        public IFormatProvider FormatProvider { get; set; }

        public override HorizontalAlignment HorizontalAlignment
        {
            get => OwnAlignment;
            set
            {
                OwnAlignment = value;
                Invalidate();
            }
        }

        private HorizontalAlignment OwnAlignment = HorizontalAlignment.Default;

        public ICellViewer CellViewer
        {
            get => cellViewer;
            set
            {
                cellViewer = value;
                Invalidate();
            }
        }

        /// <summary>Compares the values of the column when the rows are sorted by it.</summary>
        public System.Collections.IComparer DataComparer { get; set; }

        public event EventHandler SortDirectionChanged;

        public ICellEditor CellEditor
        {
            get => cellEditor;
            set => cellEditor = value;
        }

        public DetailGrid ParentGrid => parentGrid;

        public override GridControl GridControl => parentGrid?.GridControl;

        /// <summary>Position of the column in the grid's Columns.</summary>
        public int Index => parentGrid?.Columns.IndexOf(this) ?? -1;

        /// <summary>
        /// Position among the shown columns, from left; setting it moves the column to that
        /// place in the display order.
        /// </summary>
        public int VisibleIndex
        {
            get => parentGrid?.GetVisibleIndex(this) ?? -1;
            set => parentGrid?.SetVisibleIndex(this, value);
        }

        /// <summary>Setting it sorts the grid by this column, after the columns already sorted.</summary>
        public SortDirection SortDirection
        {
            get => sortDirection;
            set
            {
                if (sortDirection == value) return;
                sortDirection = value;
                parentGrid?.SortDirectionChanged(this);
                SortDirectionChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        internal void SetSortDirectionSilently(SortDirection value) => sortDirection = value;

        /// <summary>Position of the column among the sorted columns, or -1.</summary>
        public int SortIndex => parentGrid?.SortedColumns.IndexOf(this) ?? -1;

        public override void Invalidate() => parentGrid?.GridControl?.Invalidate();

        public override void BringIntoView() => GridControl?.BringColumnIntoView(this);

        internal Column MemberwiseCopy() => (Column)MemberwiseClone();
    }

    /// <summary>A column that shows a field of the data source.</summary>
    public class DataBoundColumn : Column
    {
        public DataBoundColumn() { }

        public DataBoundColumn(string fieldName) : base(fieldName) { }

        public DataBoundColumn(string fieldName, Type dataType) : base(fieldName, dataType) { }
    }

    /// <summary>A column whose values are set by code, not read from the data source.</summary>
    public class UnboundColumn : Column
    {
        public UnboundColumn() { }

        public UnboundColumn(string fieldName) : base(fieldName) { }

        public UnboundColumn(string fieldName, Type dataType) : base(fieldName, dataType) { }
    }
}
