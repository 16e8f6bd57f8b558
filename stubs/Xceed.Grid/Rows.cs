// Stand-in for Xceed.Grid (Xceed Grid for WinForms, commercial): the rows of a grid.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Xceed.Grid.Collections;

namespace Xceed.Grid
{
    /// <summary>A row of the grid: a data row, a header or a footer.</summary>
    public abstract class Row : VisualGridElement, ISupportInitialize
    {
        private int height = -1;
        internal DetailGrid parentGrid;
        internal GroupBase parentGroup;

        protected Row() { }

        protected Row(Row template)
        {
            if (template != null) CopyFrom(template);
        }

        internal override void CopyFrom(GridElement template)
        {
            base.CopyFrom(template);
            if (template is Row row)
            {
                height = row.height;
                CanBeSelected = row.CanBeSelected;
                CanBeCurrent = row.CanBeCurrent;
                ShowTreeLine = row.ShowTreeLine;
                AutoHeightMode = row.AutoHeightMode;
                AllowCellNavigation = row.AllowCellNavigation;
                if (row.rowSelector != null) RowSelector.CopyFrom(row.rowSelector);
            }
        }

        public virtual int Height
        {
            get => height >= 0 ? height : Font.Height + 6;
            set
            {
                height = value;
                GridControl?.InvalidateLayout();
            }
        }

        public DetailGrid ParentGrid => parentGrid;

        public GroupBase ParentGroup => parentGroup;

        public override GridControl GridControl => parentGrid?.GridControl;

        public bool CanBeSelected { get; set; } = true;

        public bool CanBeCurrent { get; set; } = true;

        public bool ShowTreeLine { get; set; }

        public AutoHeightMode AutoHeightMode { get; set; } = AutoHeightMode.None;

        /// <summary>The row's box in the row selector pane; a click on it is raised on it.</summary>
        public RowSelector RowSelector => rowSelector ?? (rowSelector = new RowSelector(this));

        private RowSelector rowSelector;

        /// <summary>Whether the arrow keys may move between the cells of this row.</summary>
        public bool AllowCellNavigation { get; set; } = true;

        public bool IsSelected
        {
            get => GridControl != null && GridControl.SelectedRows.Contains(this);
            set
            {
                GridControl grid = GridControl;
                if (grid == null || value == IsSelected) return;
                if (value) grid.SelectedRows.Add(this);
                else grid.SelectedRows.Remove(this);
            }
        }

        public bool IsCurrent => GridControl != null && GridControl.CurrentRow == this;

        /// <summary>Makes a new row like this template, of the same class.</summary>
        protected virtual Row CreateInstance()
        {
            Type type = GetType();
            ConstructorInfo copy = type.GetConstructor(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic,
                null, new[] { type }, null);
            if (copy != null) return (Row)copy.Invoke(new object[] { this });
            var row = (Row)Activator.CreateInstance(type, true);
            row.CopyFrom(this);
            return row;
        }

        internal Row Instantiate() => CreateInstance();

        public override void BringIntoView() => GridControl?.BringRowIntoView(this);

        public void BeginInit() { }

        public void EndInit() { }

        /// <summary>Called when the row has been placed, before it is painted.</summary>
        internal virtual void Attach(DetailGrid grid, GroupBase group)
        {
            parentGrid = grid;
            parentGroup = group;
        }

        public override Color GetBackColorToPaint()
        {
            GridControl grid = GridControl;
            if (grid != null && IsSelected && !(grid.HideSelection && !grid.ContainsFocus))
                return grid.ContainsFocus ? grid.SelectionBackColor : grid.InactiveSelectionBackColor;
            return BackColor;
        }

        public override Color GetForeColorToPaint()
        {
            GridControl grid = GridControl;
            if (grid != null && IsSelected && !(grid.HideSelection && !grid.ContainsFocus))
                return grid.ContainsFocus ? grid.SelectionForeColor : grid.InactiveSelectionForeColor;
            return ForeColor;
        }

        /// <summary>Height the row needs for its content.</summary>
        internal virtual int MeasureHeight(Graphics graphics) => Height;
    }

    /// <summary>A row made of one cell per column.</summary>
    public abstract class CellRow : Row
    {
        private readonly CellCollection cells = new CellCollection();

        protected CellRow() { }

        protected CellRow(CellRow template) : base(template) { }

        internal override void CopyFrom(GridElement template)
        {
            base.CopyFrom(template);
            if (template is CellRow row)
            {
                cells.ClearItems();
                foreach (Cell cell in row.cells)
                {
                    Cell copy = cell.Instantiate(this);
                    cells.AddItem(copy);
                }
            }
        }

        /// <summary>The row's cells, one for each column of its grid.</summary>
        public CellCollection Cells
        {
            get
            {
                EnsureCells();
                return cells;
            }
        }

        /// <summary>Makes the cell this row shows for a column.</summary>
        protected abstract Cell CreateCell(Column parentColumn);

        internal void EnsureCells()
        {
            DetailGrid grid = parentGrid;
            if (grid == null) return;
            for (int i = cells.Count - 1; i >= 0; i--)
            {
                Cell cell = cells[i];
                if (cell.parentColumn == null && cell.InitFieldName != null) cell.parentColumn = grid.Columns[cell.InitFieldName];
                cell.parentRow = this;
                if (cell.parentColumn == null && cell.InitFieldName != null) continue;
                if (cell.ParentColumn == null || !grid.Columns.Contains(cell.ParentColumn)) cells.RemoveItemAt(i);
            }
            foreach (Column column in grid.Columns)
            {
                if (cells.Find(column) != null) continue;
                Cell cell = CreateCell(column);
                cell.parentColumn = column;
                cell.parentRow = this;
                cells.AddItem(cell);
            }
        }

        internal override void Attach(DetailGrid grid, GroupBase group)
        {
            base.Attach(grid, group);
            EnsureCells();
        }

        /// <summary>Points the cells at the copies of their columns in a copied grid.</summary>
        internal void RemapColumns(System.Collections.Generic.IDictionary<Column, Column> map)
        {
            foreach (Cell cell in cells)
                if (cell.parentColumn != null && map.TryGetValue(cell.parentColumn, out Column column)) cell.parentColumn = column;
        }

        protected override void PaintForeground(GridPaintEventArgs e)
        {
            GridControl grid = GridControl;
            if (grid != null) grid.PaintCells(this, e);
        }

        internal override int MeasureHeight(Graphics graphics)
        {
            int h = Height;
            if (AutoHeightMode == AutoHeightMode.None || AutoHeightMode == AutoHeightMode.Minimum) return h;
            int fitted = 0;
            foreach (Cell cell in Cells)
            {
                if (!cell.Visible) continue;
                ICellViewer viewer = cell.CellViewer;
                int ch = viewer != null ? viewer.GetFittedHeight(cell, AutoHeightMode) : 0;
                string text = cell.GetTextToPaint();
                if (text.Length > 0)
                {
                    Size size = TextRenderer.MeasureText(graphics, text, cell.Font,
                        new Size(Math.Max(1, cell.ParentColumn.Width - 4), int.MaxValue), TextFormatFlags.WordBreak);
                    ch = Math.Max(ch, size.Height + 4);
                }
                fitted = Math.Max(fitted, ch);
            }
            if (AutoHeightMode == AutoHeightMode.Shrink) return fitted > 0 ? Math.Min(h, fitted) : h;
            return Math.Max(h, fitted);
        }
    }

    /// <summary>A cell row that holds values: on its own (a footer or totals row), its cells keep what is set.</summary>
    public class ValueRow : CellRow
    {
        public ValueRow() { }

        protected ValueRow(ValueRow template) : base(template) { }

        protected override Cell CreateCell(Column parentColumn) => new DataCell(parentColumn);
    }

    /// <summary>
    /// A row of data: bound to an item of the grid's data source, or holding its own values when
    /// added with DataRows.AddNew.
    /// </summary>
    public class DataRow : ValueRow
    {
        internal object SourceItem;
        private bool editing;
        private bool expanded;
        internal readonly DetailGridList detailGrids = new DetailGridList();

        public DataRow() { }

        protected DataRow(DataRow template) : base(template) { }

        protected override Cell CreateCell(Column parentColumn) => new DataCell(parentColumn);

        /// <summary>The bound item (a DataRowView for tables), or null for a row added by code.</summary>
        public object SourceObject => SourceItem;

        /// <summary>Position of the row in the grid's DataRows.</summary>
        public int Index => parentGrid?.DataRows.IndexOf(this) ?? -1;

        public bool IsBeingEdited => editing;

        /// <summary>Whether the row grows to the height of the editor shown in it.</summary>
        public bool FitHeightToEditors { get; set; }

        /// <summary>Whether the sign that opens the detail grids is shown.</summary>
        public ShowPlusMinus ShowPlusMinus { get; set; } = ShowPlusMinus.Auto;

        public void BeginEdit()
        {
            editing = true;
        }

        /// <summary>Ends the edit; the grid sorts and groups the row again.</summary>
        public void EndEdit()
        {
            editing = false;
            if (SourceItem is IEditableObject editable) editable.EndEdit();
            parentGrid?.RowsChanged();
        }

        public void CancelEdit()
        {
            editing = false;
            if (SourceItem is IEditableObject editable) editable.CancelEdit();
            GridControl?.Invalidate();
        }

        /// <summary>Takes the row out of the grid; a bound row is also deleted from its source.</summary>
        public void Remove()
        {
            parentGrid?.RemoveDataRow(this);
        }

        public DetailGridList DetailGrids => detailGrids;

        /// <summary>Whether the detail grids under the row are shown.</summary>
        public bool Expanded
        {
            get => expanded;
            set
            {
                expanded = value;
                GridControl?.InvalidateLayout();
            }
        }

        public void Expand() => Expanded = true;

        public void Collapse() => Expanded = false;
    }

    /// <summary>The row of column headers; a click on a header sorts by that column.</summary>
    public class ColumnManagerRow : CellRow
    {
        public ColumnManagerRow() { }

        protected ColumnManagerRow(ColumnManagerRow template) : base(template) { }

        internal override void CopyFrom(GridElement template)
        {
            base.CopyFrom(template);
            if (template is ColumnManagerRow row)
            {
                AllowSort = row.AllowSort;
                AllowColumnReorder = row.AllowColumnReorder;
                AllowColumnResize = row.AllowColumnResize;
            }
        }

        public bool AllowSort { get; set; } = true;

        public bool AllowColumnReorder { get; set; } = true;

        public bool AllowColumnResize { get; set; } = true;

        protected override Cell CreateCell(Column parentColumn) => new ColumnManagerCell(parentColumn);

        internal override Color DefaultBackColor => SystemColors.Control;

        internal override GridElement StyleParent => null;

        public override Color GetBackColorToPaint() => BackColor;

        public override Color GetForeColorToPaint() => ForeColor;
    }

    /// <summary>The header of a group: a plus or minus sign and the group's title.</summary>
    public class GroupManagerRow : Row
    {
        public GroupManagerRow() { }

        protected GroupManagerRow(GroupManagerRow template) : base(template) { }

        internal override void CopyFrom(GridElement template)
        {
            base.CopyFrom(template);
            if (template is GroupManagerRow row) TitleFormat = row.TitleFormat;
        }

        /// <summary>Title text; %ColumnTitle% and %GroupTitle% are replaced by the group's column title and title.</summary>
        public string TitleFormat { get; set; } = "%ColumnTitle%: %GroupTitle%";

        /// <summary>The title as shown, with the placeholders of TitleFormat filled in.</summary>
        public string Title => GetTitleToPaint();

        /// <summary>The group title with the placeholders of TitleFormat filled in.</summary>
        public string GetTitleToPaint()
        {
            var group = ParentGroup as Group;
            if (group == null) return string.Empty;
            string columnTitle = group.GroupByRowTitle ?? parentGrid?.Columns[group.GroupBy]?.Title ?? group.GroupBy;
            return (TitleFormat ?? "%GroupTitle%").Replace("%ColumnTitle%", columnTitle).Replace("%GroupTitle%", group.Title);
        }

        internal Rectangle GlyphRectangle => new Rectangle(3, (Bounds.Height - 9) / 2, 9, 9);

        protected override void PaintBackground(GridPaintEventArgs e)
        {
            Color color = BackColor;
            using (var brush = new SolidBrush(color))
                e.Graphics.FillRectangle(brush, e.ClientRectangle);
            using (var pen = new Pen(ControlPaint.Dark(color)))
                e.Graphics.DrawLine(pen, 0, e.ClientRectangle.Bottom - 1, e.ClientRectangle.Right, e.ClientRectangle.Bottom - 1);
        }

        protected override void PaintForeground(GridPaintEventArgs e)
        {
            Rectangle glyph = GlyphRectangle;
            e.Graphics.FillRectangle(SystemBrushes.Window, glyph);
            e.Graphics.DrawRectangle(SystemPens.ControlDark, glyph);
            int mid = glyph.Y + glyph.Height / 2;
            e.Graphics.DrawLine(SystemPens.ControlText, glyph.X + 2, mid, glyph.Right - 2, mid);
            if (ParentGroup != null && ParentGroup.Collapsed)
            {
                int cx = glyph.X + glyph.Width / 2;
                e.Graphics.DrawLine(SystemPens.ControlText, cx, glyph.Y + 2, cx, glyph.Bottom - 2);
            }
            var text = new Rectangle(glyph.Right + 6, 0, Math.Max(0, e.ClientRectangle.Width - glyph.Right - 6), e.ClientRectangle.Height);
            using (var brush = new SolidBrush(ForeColor))
            using (StringFormat format = GetStringFormatToPaint())
            {
                format.Alignment = StringAlignment.Near;
                using (var bold = new Font(Font, FontStyle.Bold))
                    e.Graphics.DrawString(GetTitleToPaint(), bold, brush, text, format);
            }
        }

        /// <summary>A click on the sign opens or closes the group.</summary>
        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (e is MouseEventArgs mouse && ParentGroup != null)
            {
                Rectangle glyph = GlyphRectangle;
                glyph.Inflate(3, 3);
                if (glyph.Contains(mouse.Location)) ParentGroup.Collapsed = !ParentGroup.Collapsed;
            }
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            if (ParentGroup != null) ParentGroup.Collapsed = !ParentGroup.Collapsed;
        }

        internal override GridElement StyleParent => null;

        internal override Color DefaultBackColor => SystemColors.Control;
    }

    /// <summary>The row above the headers that names the columns the rows are grouped by.</summary>
    public class GroupByRow : Row
    {
        public GroupByRow() { }

        protected GroupByRow(GroupByRow template) : base(template) { }

        public bool AllowSort { get; set; } = true;

        public bool AllowGroupingModification { get; set; } = true;

        /// <summary>Whether the row stays shown when its grid is collapsed.</summary>
        public bool VisibleWhenCollapsed { get; set; } = true;

        protected override void PaintBackground(GridPaintEventArgs e)
        {
            e.Graphics.FillRectangle(SystemBrushes.ControlDark, e.ClientRectangle);
        }

        protected override void PaintForeground(GridPaintEventArgs e)
        {
            DetailGrid grid = ParentGrid;
            if (grid == null) return;
            int x = 4;
            foreach (Group group in grid.GroupTemplates)
            {
                string title = group.GroupByRowTitle ?? grid.Columns[group.GroupBy]?.Title ?? group.GroupBy ?? "";
                Size size = TextRenderer.MeasureText(e.Graphics, title, Font);
                var box = new Rectangle(x, 3, size.Width + 8, Math.Max(0, e.ClientRectangle.Height - 6));
                e.Graphics.FillRectangle(SystemBrushes.Control, box);
                e.Graphics.DrawRectangle(SystemPens.ControlDarkDark, box);
                TextRenderer.DrawText(e.Graphics, title, Font, box, SystemColors.ControlText,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
                x = box.Right + 6;
            }
        }

        internal override GridElement StyleParent => null;
    }
}
