// Stand-in for Xceed.Grid (Xceed Grid for WinForms, commercial): the grid control. It lays out and
// draws the rows of its DetailGrid model itself over a plain WinForms control, with scroll bars, the
// current row and selection, sorting by header click, collapsible groups and detail grids, and cell
// editing through editor controls.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using Xceed.Grid.Collections;
using Xceed.Grid.Editors;

namespace Xceed.Grid
{
    public partial class GridControl : Control, ISupportInitialize
    {
        /// <summary>A row placed by the layout, in content coordinates.</summary>
        private sealed class Placed
        {
            public Row Row;
            public DetailGrid Grid;
            public int X;
            public int CellX;
            public int Y;
            public int Height;
        }

        private const int MarginWidth = 20;

        private readonly DetailGrid master;
        private readonly VScrollBar vScroll = new VScrollBar();
        private readonly HScrollBar hScroll = new HScrollBar();
        private readonly List<Placed> fixedTop = new List<Placed>();
        private readonly List<Placed> scrolled = new List<Placed>();
        private readonly List<Placed> fixedBottom = new List<Placed>();
        private readonly Dictionary<Row, Placed> placedRows = new Dictionary<Row, Placed>();
        private bool layoutDirty = true;
        private int initCount;
        private int fixedTopHeight, fixedBottomHeight, scrolledHeight, contentWidth;
        private int scrollX, scrollY;
        private Row currentRow;
        private Cell currentCell;
        private Row anchorRow;
        private Cell editedCell;
        private ICellEditor activeEditor;
        private GridTextBox defaultTextEditor;
        private Row hoverRow;
        private Cell hoverCell;
        private ColumnManagerCell pressedHeader;
        private Column resizedColumn;
        private int resizeStartX, resizeStartWidth;
        private BorderStyle borderStyle = BorderStyle.Fixed3D;
        private GridScrollBars scrollBars = GridScrollBars.Both;

        public GridControl()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer |
                     ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            TabStop = true;
            BackColor = SystemColors.Window;
            master = new DetailGrid { gridControl = this };
            FixedHeaderRows = new RowList(master);
            FixedFooterRows = new RowList(master);
            SelectedRows = new SelectedRowList(this);
            RowSelectorPane = new RowSelectorPane { Owner = this };
            vScroll.Visible = false;
            hScroll.Visible = false;
            vScroll.Scroll += (s, e) => { scrollY = vScroll.Value; PositionEditor(); Invalidate(); };
            hScroll.Scroll += (s, e) => { scrollX = hScroll.Value; PositionEditor(); Invalidate(); };
            Controls.Add(vScroll);
            Controls.Add(hScroll);
        }

        // ---- the model ----

        /// <summary>The grid's own DetailGrid, parent of the rows shown at the top level.</summary>
        public DetailGrid MasterGrid => master;

        public ColumnList Columns => master.Columns;

        public DataRowCollection DataRows => master.DataRows;

        public RowList FixedHeaderRows { get; }

        public RowList FixedFooterRows { get; }

        public RowList HeaderRows => master.HeaderRows;

        public RowList FooterRows => master.FooterRows;

        public GroupList GroupTemplates => master.GroupTemplates;

        public ReadOnlyGroupList Groups => master.Groups;

        public SortedColumnList SortedColumns => master.SortedColumns;

        public DetailGridList DetailGridTemplates => master.DetailGridTemplates;

        public VisualGridElementStyleList DataRowTemplateStyles => master.DataRowTemplateStyles;

        public DataRow DataRowTemplate
        {
            get => master.DataRowTemplate;
            set => master.DataRowTemplate = value;
        }

        public object DataSource
        {
            get => master.DataSource;
            set
            {
                EndCellEdit(false);
                master.DataSource = value;
                DataSourceChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public string DataMember
        {
            get => master.DataMember;
            set => master.DataMember = value;
        }

        public GroupMargin SideMargin => master.SideMargin;

        public void UpdateGrouping() => master.UpdateGrouping();

        public void UpdateDetailGrids() => master.UpdateDetailGrids();

        public ReadOnlyDataRowList GetSortedDataRows(bool recursive) => master.GetSortedDataRows(recursive);

        /// <summary>Empties the grid: rows, columns, header and footer rows, groups and data source.</summary>
        public void Clear()
        {
            EndCellEdit(false);
            master.DataSource = null;
            master.DataRows.ClearItems();
            master.Columns.Clear();
            master.GroupTemplates.Clear();
            master.SortedColumns.Clear();
            master.HeaderRows.Clear();
            master.FooterRows.Clear();
            FixedHeaderRows.Clear();
            FixedFooterRows.Clear();
            SelectedRows.ClearItems();
            currentRow = null;
            currentCell = null;
            InvalidateLayout();
        }

        // ---- look ----

        public bool ReadOnly
        {
            get => master.ReadOnly;
            set
            {
                master.ReadOnly = value;
                Invalidate();
            }
        }

        public bool AllowCellNavigation { get; set; } = true;

        /// <summary>Whether a click selects rows; the current row still follows the clicks when not.</summary>
        public new bool CanSelect { get; set; } = true;
        public Color GridLineColor { get; set; } = SystemColors.ControlLight;
        public Color GridLineBackColor { get; set; } = Color.Transparent;
        public DashStyle GridLineStyle { get; set; } = DashStyle.Solid;
        public Color SelectionBackColor { get; set; } = SystemColors.Highlight;
        public Color SelectionForeColor { get; set; } = SystemColors.HighlightText;
        public Color InactiveSelectionBackColor { get; set; } = SystemColors.InactiveCaption;
        public Color InactiveSelectionForeColor { get; set; } = SystemColors.InactiveCaptionText;
        public bool HideSelection { get; set; }
        public bool ShowFocusRectangle { get; set; } = true;
        public bool ShowTreeLines { get; set; }
        public Color TreeLineColor { get; set; } = SystemColors.ControlDark;
        public bool WordWrap { get; set; }
        public string Title { get; set; }
        public bool SynchronizeDetailGrids { get; set; } = true;
        public StringTrimming Trimming { get; set; } = StringTrimming.EllipsisCharacter;
        public Xceed.UI.UIStyle UIStyle { get; set; } = Xceed.UI.UIStyle.System;
        public RowSelectorPane RowSelectorPane { get; }
        public SelectionMode SelectionMode { get; set; } = SelectionMode.MultiExtended;

        public BorderStyle BorderStyle
        {
            get => borderStyle;
            set
            {
                borderStyle = value;
                InvalidateLayout();
            }
        }

        public GridScrollBars ScrollBars
        {
            get => scrollBars;
            set
            {
                scrollBars = value;
                InvalidateLayout();
            }
        }

        public void ResetGridLineColor() => GridLineColor = SystemColors.ControlLight;

        /// <summary>Drops the colours and fonts set on the rows, so that they follow the grid again.</summary>
        public void ResetStyle()
        {
            DataRowTemplate.ResetStyle();
            foreach (DataRow row in DataRows) row.ResetStyle();
            foreach (Row row in FixedHeaderRows) row.ResetStyle();
            master.DataRowTemplateStyles.Clear();
            Invalidate();
        }

        /// <summary>Puts the sheet's styles on the data rows, header rows and group headers.</summary>
        public void ApplyStyleSheet(StyleSheet styleSheet)
        {
            if (styleSheet == null) return;
            if (styleSheet.DataRows.Count > 0)
            {
                DataRowTemplate.ApplyStyle(styleSheet.DataRows[0]);
                master.DataRowTemplateStyles.Clear();
                foreach (VisualGridElementStyle style in styleSheet.DataRows) master.DataRowTemplateStyles.Add(style);
                int i = 0;
                foreach (DataRow row in DataRows) row.ApplyStyle(styleSheet.DataRows[i++ % styleSheet.DataRows.Count]);
            }
            foreach (Row row in FixedHeaderRows.Cast<Row>().Concat(HeaderRows.Cast<Row>()))
                if (row is ColumnManagerRow) row.ApplyStyle(styleSheet.ColumnManagerRow);
            foreach (Group group in GroupTemplates)
                foreach (Row row in group.HeaderRows)
                    if (row is GroupManagerRow) row.ApplyStyle(styleSheet.GroupManagerRow);
            if (styleSheet.Grid.Trimming.HasValue) Trimming = styleSheet.Grid.Trimming.Value;
            if (styleSheet.Grid.Font != null) Font = styleSheet.Grid.Font;
            InvalidateLayout();
        }

        // ---- events ----

        public event EventHandler SelectedRowsChanged;
        public event EventHandler CurrentRowChanged;
        public event EventHandler CurrentCellChanged;
        public event EventHandler CurrentColumnChanged;
        public event EventHandler GroupingUpdated;
        public event EventHandler DataSourceChanged;
        public event EventHandler FirstVisibleColumnChanged;
        public event AddingDataRowEventHandler AddingDataRow;
        public event GroupAddedEventHandler GroupAdded;
        public event InitializingDetailGridEventHandler InitializingDetailGrid;

        internal bool RaiseAddingDataRow(DataRow row)
        {
            if (AddingDataRow == null) return true;
            var e = new AddingDataRowEventArgs(row);
            AddingDataRow(this, e);
            return !e.Cancel;
        }

        internal void RaiseGroupAdded(Group group, DataRow row) => GroupAdded?.Invoke(this, new GroupAddedEventArgs(group, row));

        internal void RaiseInitializingDetailGrid(DetailGrid grid) => InitializingDetailGrid?.Invoke(this, new InitializingDetailGridEventArgs(grid));

        internal void RaiseGroupingUpdated() => GroupingUpdated?.Invoke(this, EventArgs.Empty);

        internal void SelectionChanged()
        {
            Invalidate();
            SelectedRowsChanged?.Invoke(this, EventArgs.Empty);
        }

        internal void RowsRemoved(IEnumerable<DataRow> rows)
        {
            foreach (DataRow row in rows.ToList())
            {
                if (SelectedRows.Contains(row)) SelectedRows.Remove(row);
                if (currentRow == row) CurrentRow = null;
                if (editedCell?.ParentRow == row) EndCellEdit(false);
            }
        }

        // ---- current row, cell and selection ----

        public SelectedRowList SelectedRows { get; }

        public Row CurrentRow
        {
            get => currentRow;
            set
            {
                if (currentRow == value) return;
                EndCellEdit(true);
                currentRow = value;
                Column column = currentCell?.ParentColumn;
                currentCell = column != null && value is CellRow cellRow ? cellRow.Cells[column] : null;
                Invalidate();
                CurrentRowChanged?.Invoke(this, EventArgs.Empty);
                CurrentCellChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public Cell CurrentCell
        {
            get => currentCell;
            set
            {
                if (currentCell == value) return;
                EndCellEdit(true);
                if (value?.ParentRow != null && value.ParentRow != currentRow)
                {
                    currentRow = value.ParentRow;
                    CurrentRowChanged?.Invoke(this, EventArgs.Empty);
                }
                Column oldColumn = currentCell?.ParentColumn;
                currentCell = value;
                Invalidate();
                CurrentCellChanged?.Invoke(this, EventArgs.Empty);
                if (oldColumn != value?.ParentColumn) CurrentColumnChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>The current cell's column; setting it moves the current cell to that column of the current row.</summary>
        public Column CurrentColumn
        {
            get => currentCell?.ParentColumn;
            set => CurrentCell = (currentRow as CellRow)?.Cells[value];
        }

        /// <summary>The first row shown at the top of the scrolled part; setting it scrolls there.</summary>
        public Row FirstVisibleRow
        {
            get
            {
                EnsureLayout();
                foreach (Placed p in scrolled)
                    if (p.Y + p.Height > scrollY) return p.Row;
                return null;
            }
            set
            {
                EnsureLayout();
                if (value != null && placedRows.TryGetValue(value, out Placed p) && scrolled.Contains(p)) SetScrollY(p.Y);
            }
        }

        // ---- editing ----

        internal Cell EditedCell => editedCell;

        internal ICellEditor ActiveEditor => activeEditor;

        /// <summary>Shows the cell's editor over it; a Boolean cell is toggled at once instead.</summary>
        internal void BeginCellEdit(Cell cell)
        {
            if (cell == null || cell == editedCell || cell.ReadOnly || !(cell is DataCell)) return;
            EndCellEdit(true);
            if (cell.ParentRow != currentRow) CurrentRow = cell.ParentRow;
            currentCell = cell;
            ICellEditor editor = cell.CellEditor;
            Type type = cell.ParentColumn?.DataType;
            if (editor == null && (cell.Value is bool || type == typeof(bool)))
            {
                cell.Value = !(cell.Value is bool b && b);
                if (cell.ParentRow is DataRow row && row.SourceItem == null) master.RowsChanged();
                return;
            }
            if (editor == null) editor = defaultTextEditor ?? (defaultTextEditor = new GridTextBox());
            editedCell = cell;
            activeEditor = editor;
            Control control = editor.Control;
            if (control.Parent != this) Controls.Add(control);
            editor.Activate(cell);
            PositionEditor();
            control.Visible = true;
            control.BringToFront();
            control.KeyDown += OnEditorKeyDown;
            control.Leave += OnEditorLeave;
            control.Focus();
        }

        internal void EndCellEdit(bool commit)
        {
            Cell cell = editedCell;
            ICellEditor editor = activeEditor;
            if (cell == null) return;
            editedCell = null;
            activeEditor = null;
            Control control = editor.Control;
            control.KeyDown -= OnEditorKeyDown;
            control.Leave -= OnEditorLeave;
            if (commit)
            {
                try
                {
                    object value = editor.GetValue(cell);
                    if (!Equals(value, cell.Value)) cell.Value = value;
                }
                catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is ArgumentException || ex is NotSupportedException)
                {
                    // A value that does not fit the column is dropped and the old value kept.
                }
            }
            bool refocus = control.ContainsFocus;
            control.Visible = false;
            if (refocus) Focus();
            if (commit && cell.ParentRow is DataRow row && row.ParentGrid != null) row.ParentGrid.RowsChanged();
            Invalidate();
            cell.RaiseEditLeft();
        }

        private void OnEditorKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                e.Handled = true;
                e.SuppressKeyPress = true;
                EndCellEdit(true);
            }
            else if (e.KeyCode == Keys.Escape)
            {
                e.Handled = true;
                e.SuppressKeyPress = true;
                EndCellEdit(false);
            }
            else if (e.KeyCode == Keys.Tab)
            {
                e.Handled = true;
                e.SuppressKeyPress = true;
                Cell cell = editedCell;
                EndCellEdit(true);
                MoveCurrentCell(cell, e.Shift ? -1 : 1);
            }
        }

        private void OnEditorLeave(object sender, EventArgs e) => EndCellEdit(true);

        private void PositionEditor()
        {
            if (editedCell == null || inLayout) return;
            EnsureLayout();
            PlaceAll();
            Rectangle bounds = editedCell.Bounds;
            activeEditor.Control.Bounds = bounds.IsEmpty ? new Rectangle(-1000, -1000, 10, 10) : bounds;
        }

        // ---- layout ----

        public void BeginInit() => initCount++;

        public void EndInit()
        {
            if (initCount > 0) initCount--;
            InvalidateLayout();
        }

        internal void InvalidateLayout()
        {
            layoutDirty = true;
            Invalidate();
        }

        /// <summary>Lays the rows out again and redraws them.</summary>
        public void UpdateRectangles() => InvalidateLayout();

        private int BorderWidth => borderStyle == BorderStyle.None ? 0 : borderStyle == BorderStyle.FixedSingle ? 1 : 2;

        private int SelectorWidth => RowSelectorPane.Visible ? RowSelectorPane.Width : 0;

        private Rectangle ContentArea
        {
            get
            {
                int b = BorderWidth;
                int w = ClientSize.Width - 2 * b - (vScroll.Visible ? vScroll.Width : 0);
                int h = ClientSize.Height - 2 * b - (hScroll.Visible ? hScroll.Height : 0);
                return new Rectangle(b, b, Math.Max(0, w), Math.Max(0, h));
            }
        }

        private void EnsureLayout()
        {
            if (!layoutDirty || initCount > 0 || IsDisposed || inLayout) return;
            layoutDirty = false;
            inLayout = true;
            try
            {
                LayoutRows();
            }
            finally
            {
                inLayout = false;
            }
            PositionEditor();
        }

        private bool inLayout;

        private void LayoutRows()
        {
            fixedTop.Clear();
            scrolled.Clear();
            fixedBottom.Clear();
            placedRows.Clear();
            master.EnsureStructure();
            using (Graphics g = CreateGraphics())
            {
                int depth = master.GroupTemplates.Count * MarginWidth;
                int y = 0;
                foreach (Row row in FixedHeaderRows) Place(fixedTop, row, master, 0, depth, ref y, g);
                fixedTopHeight = y;
                y = 0;
                LayoutGrid(master, 0, ref y, g);
                scrolledHeight = y;
                y = 0;
                foreach (Row row in FixedFooterRows) Place(fixedBottom, row, master, 0, depth, ref y, g);
                fixedBottomHeight = y;
                contentWidth = depth + master.VisibleColumns.Sum(c => c.Width);
                foreach (Placed p in scrolled)
                    if (p.Grid != master) contentWidth = Math.Max(contentWidth, p.CellX + p.Grid.VisibleColumns.Sum(c => c.Width));
            }
            UpdateScrollBars();
        }

        private void LayoutGrid(DetailGrid grid, int indent, ref int y, Graphics g)
        {
            grid.EnsureStructure();
            int depth = grid.GroupTemplates.Count * MarginWidth;
            if (grid != master)
                foreach (Row row in grid.HeaderRows) Place(scrolled, row, grid, indent, indent + depth, ref y, g);
            else
                foreach (Row row in grid.HeaderRows) Place(scrolled, row, grid, indent, indent + depth, ref y, g);
            LayoutContents(grid, grid, indent, indent + depth, ref y, g);
            foreach (Row row in grid.FooterRows) Place(scrolled, row, grid, indent, indent + depth, ref y, g);
        }

        private void LayoutContents(DetailGrid grid, GroupBase group, int indent, int cellX, ref int y, Graphics g)
        {
            if (group.groups.Count > 0)
            {
                foreach (Group sub in group.groups)
                {
                    if (!sub.Visible) continue;
                    int x = indent + sub.Level * MarginWidth;
                    foreach (Row row in sub.HeaderRows) Place(scrolled, row, grid, x, cellX, ref y, g);
                    if (sub.Collapsed) continue;
                    LayoutContents(grid, sub, indent, cellX, ref y, g);
                    foreach (Row row in sub.FooterRows) Place(scrolled, row, grid, x, cellX, ref y, g);
                }
                return;
            }
            bool details = grid.DetailGridTemplates.Count > 0;
            foreach (DataRow row in group.rows)
            {
                if (!row.Visible) continue;
                Place(scrolled, row, grid, cellX, cellX, ref y, g);
                if (!row.Expanded || !details) continue;
                if (row.DetailGrids.Count == 0) grid.CreateDetailGrids(row);
                foreach (DetailGrid detail in row.DetailGrids)
                    if (detail.Visible) LayoutGrid(detail, cellX + detail.SideMargin.Width, ref y, g);
            }
        }

        private void Place(List<Placed> list, Row row, DetailGrid grid, int x, int cellX, ref int y, Graphics g)
        {
            row.Bounds = Rectangle.Empty;
            if (!row.Visible) return;
            if (row.ParentGrid == null) row.Attach(grid, row.ParentGroup ?? grid);
            if (row is CellRow cellRow) cellRow.EnsureCells();
            int height = Math.Max(1, row.MeasureHeight(g));
            var placed = new Placed { Row = row, Grid = grid, X = x, CellX = row is CellRow ? cellX : x, Y = y, Height = height };
            list.Add(placed);
            placedRows[row] = placed;
            y += height;
        }

        private void UpdateScrollBars()
        {
            int b = BorderWidth;
            Size client = ClientSize;
            bool allowV = scrollBars == GridScrollBars.Both || scrollBars == GridScrollBars.Vertical;
            bool allowH = scrollBars == GridScrollBars.Both || scrollBars == GridScrollBars.Horizontal;
            int width = client.Width - 2 * b - SelectorWidth;
            int height = client.Height - 2 * b - fixedTopHeight - fixedBottomHeight;
            bool needV = allowV && scrolledHeight > height;
            bool needH = allowH && contentWidth > width - (needV ? vScroll.Width : 0);
            if (needH && !needV) needV = allowV && scrolledHeight > height - hScroll.Height;
            vScroll.Visible = needV;
            hScroll.Visible = needH;
            Rectangle area = ContentArea;
            if (needV)
            {
                vScroll.Bounds = new Rectangle(area.Right, b, vScroll.Width, area.Height);
                int view = Math.Max(1, area.Height - fixedTopHeight - fixedBottomHeight);
                vScroll.Minimum = 0;
                vScroll.Maximum = Math.Max(0, scrolledHeight - 1);
                vScroll.LargeChange = Math.Max(1, view);
                vScroll.SmallChange = Math.Max(1, Font.Height + 6);
            }
            if (needH)
            {
                hScroll.Bounds = new Rectangle(b, area.Bottom, area.Width, hScroll.Height);
                int view = Math.Max(1, area.Width - SelectorWidth);
                hScroll.Minimum = 0;
                hScroll.Maximum = Math.Max(0, contentWidth - 1);
                hScroll.LargeChange = Math.Max(1, view);
                hScroll.SmallChange = 20;
            }
            SetScrollY(needV ? scrollY : 0);
            SetScrollX(needH ? scrollX : 0);
        }

        private int MaxScrollY => Math.Max(0, scrolledHeight - Math.Max(1, ContentArea.Height - fixedTopHeight - fixedBottomHeight));

        private int MaxScrollX => Math.Max(0, contentWidth - Math.Max(1, ContentArea.Width - SelectorWidth));

        private void SetScrollY(int value)
        {
            scrollY = Math.Max(0, Math.Min(value, MaxScrollY));
            if (vScroll.Visible && vScroll.Value != scrollY) vScroll.Value = Math.Min(scrollY, vScroll.Maximum);
            PositionEditor();
            Invalidate();
        }

        private void SetScrollX(int value)
        {
            int old = scrollX;
            scrollX = Math.Max(0, Math.Min(value, MaxScrollX));
            if (old != scrollX) FirstVisibleColumnChanged?.Invoke(this, EventArgs.Empty);
            if (hScroll.Visible && hScroll.Value != scrollX) hScroll.Value = Math.Min(scrollX, hScroll.Maximum);
            PositionEditor();
            Invalidate();
        }

        internal void BringRowIntoView(Row row)
        {
            EnsureLayout();
            if (row == null || !placedRows.TryGetValue(row, out Placed p) || !scrolled.Contains(p)) return;
            int view = ContentArea.Height - fixedTopHeight - fixedBottomHeight;
            if (p.Y < scrollY) SetScrollY(p.Y);
            else if (p.Y + p.Height > scrollY + view) SetScrollY(p.Y + p.Height - view);
        }

        internal void BringColumnIntoView(Column column)
        {
            EnsureLayout();
            int x = master.GroupTemplates.Count * MarginWidth;
            foreach (Column c in master.VisibleColumns)
            {
                if (c == column) break;
                x += c.Width;
            }
            int view = ContentArea.Width - SelectorWidth;
            if (x < scrollX) SetScrollX(x);
            else if (x + column.Width > scrollX + view) SetScrollX(x + column.Width - view);
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            InvalidateLayout();
        }

        // ---- painting ----

        /// <summary>Screen position of a placed row, in client coordinates.</summary>
        private Rectangle RowRectangle(Placed p, int top)
        {
            Rectangle area = ContentArea;
            int x = area.X + SelectorWidth + p.X - scrollX;
            int right = area.X + SelectorWidth + Math.Max(contentWidth, area.Width - SelectorWidth) - scrollX;
            if (p.Row is CellRow)
                right = area.X + SelectorWidth + p.CellX + p.Grid.VisibleColumns.Sum(c => c.Width) - scrollX;
            return new Rectangle(x, top, Math.Max(0, right - x), p.Height);
        }

        private void PlaceAll()
        {
            Rectangle area = ContentArea;
            foreach (Placed p in fixedTop) SetBounds(p, RowRectangle(p, area.Y + p.Y));
            int top = area.Y + fixedTopHeight - scrollY;
            foreach (Placed p in scrolled) SetBounds(p, RowRectangle(p, top + p.Y));
            int bottom = area.Bottom - fixedBottomHeight;
            foreach (Placed p in fixedBottom) SetBounds(p, RowRectangle(p, bottom + p.Y));
        }

        private void SetBounds(Placed p, Rectangle bounds)
        {
            p.Row.Bounds = bounds;
            if (!(p.Row is CellRow row)) return;
            int x = bounds.X + (p.CellX - p.X);
            foreach (Cell cell in row.Cells) cell.Bounds = Rectangle.Empty;
            foreach (Column column in p.Grid.VisibleColumns)
            {
                Cell cell = row.Cells[column];
                if (cell != null) cell.Bounds = new Rectangle(x, bounds.Y, column.Width, bounds.Height);
                x += column.Width;
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            EnsureLayout();
            PlaceAll();
            Graphics g = e.Graphics;
            Rectangle area = ContentArea;
            using (var back = new SolidBrush(BackColor))
                g.FillRectangle(back, ClientRectangle);
            var scrollArea = new Rectangle(area.X, area.Y + fixedTopHeight, area.Width, Math.Max(0, area.Height - fixedTopHeight - fixedBottomHeight));
            PaintList(g, scrolled, scrollArea);
            PaintList(g, fixedTop, new Rectangle(area.X, area.Y, area.Width, fixedTopHeight));
            PaintList(g, fixedBottom, new Rectangle(area.X, area.Bottom - fixedBottomHeight, area.Width, fixedBottomHeight));
            if (vScroll.Visible && hScroll.Visible)
                g.FillRectangle(SystemBrushes.Control, vScroll.Left, hScroll.Top, vScroll.Width, hScroll.Height);
            if (borderStyle == BorderStyle.FixedSingle)
                ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
            else if (borderStyle == BorderStyle.Fixed3D)
                ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.Sunken);
        }

        private void PaintList(Graphics g, List<Placed> list, Rectangle clip)
        {
            if (clip.Height <= 0 || clip.Width <= 0) return;
            foreach (Placed p in list)
            {
                Rectangle bounds = p.Row.Bounds;
                if (bounds.Bottom <= clip.Top || bounds.Top >= clip.Bottom) continue;
                PaintSelector(g, p, clip);
                Rectangle visible = Rectangle.Intersect(bounds, new Rectangle(clip.X + SelectorWidth, clip.Y, clip.Width - SelectorWidth, clip.Height));
                if (visible.Width <= 0 || visible.Height <= 0) continue;
                GraphicsState state = g.Save();
                g.SetClip(visible);
                g.TranslateTransform(bounds.X, bounds.Y);
                var local = new Rectangle(0, 0, bounds.Width, bounds.Height);
                var shown = new Rectangle(visible.X - bounds.X, visible.Y - bounds.Y, visible.Width, visible.Height);
                p.Row.PaintElement(new GridPaintEventArgs(g, local, local, false));
                if (p.Row == currentRow && ShowFocusRectangle && Focused && !(p.Row is CellRow))
                    ControlPaint.DrawFocusRectangle(g, shown);
                g.Restore(state);
            }
        }

        private void PaintSelector(Graphics g, Placed p, Rectangle clip)
        {
            if (!RowSelectorPane.Visible) return;
            var rect = new Rectangle(clip.X, p.Row.Bounds.Y, RowSelectorPane.Width, p.Row.Bounds.Height);
            rect.Intersect(clip);
            if (rect.Height <= 0) return;
            using (var brush = new SolidBrush(RowSelectorPane.BackColor))
                g.FillRectangle(brush, rect);
            g.DrawLine(SystemPens.ControlDark, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1);
            if (p.Row == currentRow)
            {
                int cy = p.Row.Bounds.Y + p.Row.Bounds.Height / 2;
                int cx = rect.X + rect.Width / 2 - 2;
                g.FillPolygon(SystemBrushes.ControlText, new[] { new Point(cx, cy - 4), new Point(cx + 4, cy), new Point(cx, cy + 4) });
            }
            if (p.Row is DataRow row && p.Grid.DetailGridTemplates.Count > 0)
            {
                var glyph = new Rectangle(rect.X + 2, p.Row.Bounds.Y + (p.Row.Bounds.Height - 9) / 2, 9, 9);
                g.FillRectangle(SystemBrushes.Window, glyph);
                g.DrawRectangle(SystemPens.ControlDark, glyph);
                g.DrawLine(SystemPens.ControlText, glyph.X + 2, glyph.Y + 4, glyph.Right - 2, glyph.Y + 4);
                if (!row.Expanded) g.DrawLine(SystemPens.ControlText, glyph.X + 4, glyph.Y + 2, glyph.X + 4, glyph.Bottom - 2);
            }
        }

        /// <summary>Draws the cells of a row; the graphics start at the row's corner.</summary>
        internal void PaintCells(CellRow row, GridPaintEventArgs e)
        {
            Graphics g = e.Graphics;
            Rectangle rowBounds = row.Bounds;
            bool lines = GridLineColor.A > 0 && !(row is ColumnManagerRow);
            foreach (Cell cell in row.Cells)
            {
                Rectangle b = cell.Bounds;
                if (b.IsEmpty || !cell.Visible) continue;
                var local = new Rectangle(b.X - rowBounds.X, b.Y - rowBounds.Y, b.Width, b.Height);
                GraphicsState state = g.Save();
                g.IntersectClip(local);
                g.TranslateTransform(local.X, local.Y);
                var cellRect = new Rectangle(0, 0, b.Width, b.Height);
                cell.PaintElement(new GridPaintEventArgs(g, cellRect, cellRect, false));
                if (lines)
                    using (var pen = new Pen(GridLineColor) { DashStyle = GridLineStyle })
                    {
                        g.DrawLine(pen, b.Width - 1, 0, b.Width - 1, b.Height - 1);
                        g.DrawLine(pen, 0, b.Height - 1, b.Width - 1, b.Height - 1);
                    }
                if (cell == currentCell && AllowCellNavigation && ShowFocusRectangle && Focused && editedCell == null)
                    ControlPaint.DrawFocusRectangle(g, new Rectangle(0, 0, b.Width - 1, b.Height - 1));
                g.Restore(state);
            }
        }

        // ---- hit testing ----

        private IEnumerable<Placed> PlacedInPaintOrder => fixedTop.Concat(fixedBottom).Concat(scrolled);

        private Placed HitRow(Point point)
        {
            EnsureLayout();
            PlaceAll();
            Rectangle area = ContentArea;
            if (!area.Contains(point)) return null;
            foreach (Placed p in fixedTop.Concat(fixedBottom))
                if (point.Y >= p.Row.Bounds.Top && point.Y < p.Row.Bounds.Bottom) return p;
            if (point.Y < area.Y + fixedTopHeight || point.Y >= area.Bottom - fixedBottomHeight) return null;
            foreach (Placed p in scrolled)
                if (point.Y >= p.Row.Bounds.Top && point.Y < p.Row.Bounds.Bottom) return p;
            return null;
        }

        private static Cell HitCell(Placed p, Point point)
        {
            if (!(p?.Row is CellRow row)) return null;
            foreach (Cell cell in row.Cells)
                if (!cell.Bounds.IsEmpty && cell.Bounds.Contains(point)) return cell;
            return null;
        }

        private static MouseEventArgs Local(MouseEventArgs e, GridElement element) =>
            new MouseEventArgs(e.Button, e.Clicks, e.X - element.Bounds.X, e.Y - element.Bounds.Y, e.Delta);

        private ColumnManagerCell HeaderEdge(Point point)
        {
            Placed p = HitRow(point);
            if (!(p?.Row is ColumnManagerRow row) || !row.AllowColumnResize) return null;
            foreach (Cell cell in row.Cells)
                if (cell is ColumnManagerCell header && !cell.Bounds.IsEmpty && Math.Abs(point.X - cell.Bounds.Right) <= 3) return header;
            return null;
        }

        // ---- mouse ----

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (!ContainsFocus) Focus();
            ColumnManagerCell edge = e.Button == MouseButtons.Left ? HeaderEdge(e.Location) : null;
            if (edge != null)
            {
                resizedColumn = edge.ParentColumn;
                resizeStartX = e.X;
                resizeStartWidth = resizedColumn.Width;
                Capture = true;
                return;
            }
            Placed p = HitRow(e.Location);
            if (p == null) return;
            Cell cell = HitCell(p, e.Location);
            if (p.Row is DataRow dataRow && RowSelectorPane.Visible && p.Grid.DetailGridTemplates.Count > 0 &&
                e.X < ContentArea.X + SelectorWidth)
            {
                dataRow.Expanded = !dataRow.Expanded;
                return;
            }
            if (cell is ColumnManagerCell header && e.Button == MouseButtons.Left)
            {
                pressedHeader = header;
                header.mouseState = ColumnManagerCell.ColumnManagerCellMouseState.MouseDownAndHot;
                Invalidate();
            }
            if (p.Row.CanBeCurrent && !(p.Row is ColumnManagerRow) && !(p.Row is GroupByRow))
            {
                bool wasCurrent = cell != null && cell == currentCell;
                if (e.Button == MouseButtons.Left || !p.Row.IsSelected) SelectByMouse(p.Row);
                if (p.Row != currentRow) CurrentRow = p.Row;
                if (cell != null && AllowCellNavigation) CurrentCell = cell;
                if (e.Button == MouseButtons.Left && cell != null && (wasCurrent || cell.Value is bool) && !cell.ReadOnly)
                    BeginCellEdit(cell);
            }
            if (cell != null) cell.RaiseMouseDown(Local(e, cell));
            p.Row.RaiseMouseDown(Local(e, p.Row));
        }

        private void SelectByMouse(Row row)
        {
            if (!row.CanBeSelected || !CanSelect) return;
            Keys modifiers = ModifierKeys;
            if (SelectionMode == SelectionMode.MultiExtended && (modifiers & Keys.Shift) != 0 && anchorRow != null)
            {
                SelectRange(anchorRow, row, (modifiers & Keys.Control) != 0);
                return;
            }
            if ((SelectionMode == SelectionMode.MultiExtended && (modifiers & Keys.Control) != 0) || SelectionMode == SelectionMode.MultiSimple)
            {
                row.IsSelected = !row.IsSelected;
                anchorRow = row;
                return;
            }
            SelectedRows.ClearItems();
            SelectedRows.Add(row);
            anchorRow = row;
        }

        private void SelectRange(Row from, Row to, bool keep)
        {
            List<Row> order = scrolled.Select(p => p.Row).Where(r => r is DataRow).ToList();
            int a = order.IndexOf(from), b = order.IndexOf(to);
            if (a < 0 || b < 0) return;
            if (!keep) SelectedRows.ClearItems();
            for (int i = Math.Min(a, b); i <= Math.Max(a, b); i++)
                if (order[i].CanBeSelected && !SelectedRows.Contains(order[i])) SelectedRows.AddItem(order[i]);
            SelectionChanged();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (resizedColumn != null)
            {
                resizedColumn = null;
                Capture = false;
                return;
            }
            Placed p = HitRow(e.Location);
            Cell cell = HitCell(p, e.Location);
            if (pressedHeader != null)
            {
                ColumnManagerCell header = pressedHeader;
                pressedHeader = null;
                header.mouseState = ColumnManagerCell.ColumnManagerCellMouseState.None;
                if (cell == header && header.ParentRow is ColumnManagerRow row && row.AllowSort && header.ParentColumn.CanBeSorted)
                    SortByHeader(header.ParentColumn, (ModifierKeys & (Keys.Shift | Keys.Control)) != 0);
                Invalidate();
            }
            if (cell != null) cell.RaiseMouseUp(Local(e, cell));
            if (p != null) p.Row.RaiseMouseUp(Local(e, p.Row));
        }

        /// <summary>Sorts by a column: again on the same column turns the order round; with Shift the column is added.</summary>
        private void SortByHeader(Column column, bool add)
        {
            DetailGrid grid = column.ParentGrid;
            if (grid == null) return;
            SortDirection next = column.SortDirection == SortDirection.Ascending ? SortDirection.Descending : SortDirection.Ascending;
            if (!add)
                foreach (Column other in grid.SortedColumns.Cast<Column>().ToList())
                    if (other != column) grid.SortedColumns.Remove(other);
            column.SortDirection = next;
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            Placed p = HitRow(e.Location);
            if (p == null) return;
            if (RowSelectorPane.Visible && e.X < ContentArea.X + SelectorWidth)
            {
                p.Row.RowSelector.RaiseClick(e);
                return;
            }
            Cell cell = HitCell(p, e.Location);
            if (cell != null) cell.RaiseClick(Local(e, cell));
            p.Row.RaiseClick(Local(e, p.Row));
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            Placed p = HitRow(e.Location);
            if (p == null) return;
            Cell cell = HitCell(p, e.Location);
            if (cell != null) cell.RaiseDoubleClick(Local(e, cell));
            p.Row.RaiseDoubleClick(Local(e, p.Row));
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (resizedColumn != null)
            {
                resizedColumn.Width = Math.Max(8, resizeStartWidth + e.X - resizeStartX);
                return;
            }
            Cursor = HeaderEdge(e.Location) != null ? Cursors.VSplit : Cursors.Default;
            Placed p = HitRow(e.Location);
            Cell cell = HitCell(p, e.Location);
            SetHover(p?.Row, cell);
            if (cell != null) cell.RaiseMouseMove(Local(e, cell));
            if (p != null) p.Row.RaiseMouseMove(Local(e, p.Row));
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            SetHover(null, null);
        }

        protected override void OnMouseHover(EventArgs e)
        {
            base.OnMouseHover(e);
            hoverCell?.RaiseMouseHover();
            hoverRow?.RaiseMouseHover();
        }

        private void SetHover(Row row, Cell cell)
        {
            if (cell != hoverCell)
            {
                Cell old = hoverCell;
                hoverCell = cell;
                if (old is ColumnManagerCell oldHeader)
                {
                    if (oldHeader != pressedHeader) oldHeader.mouseState = ColumnManagerCell.ColumnManagerCellMouseState.None;
                    Invalidate();
                }
                old?.RaiseMouseLeave();
                if (cell is ColumnManagerCell header && pressedHeader == null)
                {
                    header.mouseState = ColumnManagerCell.ColumnManagerCellMouseState.Hot;
                    Invalidate();
                }
                cell?.RaiseMouseEnter();
            }
            if (row != hoverRow)
            {
                Row old = hoverRow;
                hoverRow = row;
                old?.RaiseMouseLeave();
                row?.RaiseMouseEnter();
            }
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            if (vScroll.Visible) SetScrollY(scrollY - e.Delta / 120 * 3 * (Font.Height + 6));
        }

        // ---- keyboard ----

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up:
                case Keys.Down:
                case Keys.Left:
                case Keys.Right:
                case Keys.PageUp:
                case Keys.PageDown:
                case Keys.Home:
                case Keys.End:
                case Keys.Enter:
                    return true;
            }
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            currentCell?.RaiseKeyDown(e);
            if (e.Handled) return;
            List<Row> order = scrolled.Select(p => p.Row).Where(r => r.CanBeCurrent && !(r is ColumnManagerRow) && !(r is GroupByRow)).ToList();
            int index = currentRow != null ? order.IndexOf(currentRow) : -1;
            int page = Math.Max(1, (ContentArea.Height - fixedTopHeight - fixedBottomHeight) / Math.Max(1, Font.Height + 6) - 1);
            int target = -2;
            switch (e.KeyCode)
            {
                case Keys.Up: target = Math.Max(0, index - 1); break;
                case Keys.Down: target = index + 1; break;
                case Keys.PageUp: target = Math.Max(0, index - page); break;
                case Keys.PageDown: target = index + page; break;
                case Keys.Home: if (e.Control || !AllowCellNavigation) target = 0; break;
                case Keys.End: if (e.Control || !AllowCellNavigation) target = order.Count - 1; break;
                case Keys.Left: if (AllowCellNavigation) MoveCurrentCell(currentCell, -1); break;
                case Keys.Right: if (AllowCellNavigation) MoveCurrentCell(currentCell, 1); break;
                case Keys.F2: BeginCellEdit(currentCell); break;
                case Keys.Space:
                    if (currentCell != null && currentCell.Value is bool) BeginCellEdit(currentCell);
                    else if (currentRow != null && SelectionMode != SelectionMode.One) currentRow.IsSelected = !currentRow.IsSelected;
                    break;
                case Keys.Add:
                    if (currentRow?.ParentGroup is Group addGroup && currentRow is GroupManagerRow) addGroup.Expand();
                    break;
                case Keys.Subtract:
                    if (currentRow?.ParentGroup is Group subGroup && currentRow is GroupManagerRow) subGroup.Collapse();
                    break;
            }
            if (target < -1 || order.Count == 0) return;
            target = Math.Max(0, Math.Min(order.Count - 1, target));
            Row row = order[target];
            if (e.Shift && SelectionMode == SelectionMode.MultiExtended && anchorRow != null)
            {
                CurrentRow = row;
                SelectRange(anchorRow, row, false);
            }
            else
            {
                CurrentRow = row;
                SelectedRows.ClearItems();
                SelectedRows.Add(row);
                anchorRow = row;
            }
            BringRowIntoView(row);
            e.Handled = true;
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            currentCell?.RaiseKeyPress(e);
            if (e.Handled || char.IsControl(e.KeyChar) || currentCell == null || currentCell.ReadOnly || currentCell.Value is bool) return;
            BeginCellEdit(currentCell);
            if (editedCell == currentCell && activeEditor?.Control is TextBoxBase box)
            {
                box.Text = e.KeyChar.ToString();
                box.SelectionStart = box.Text.Length;
                e.Handled = true;
            }
        }

        private void MoveCurrentCell(Cell from, int step)
        {
            if (!(from?.ParentRow is CellRow row) || row.ParentGrid == null) return;
            List<Column> columns = row.ParentGrid.VisibleColumns.ToList();
            int index = columns.IndexOf(from.ParentColumn) + step;
            if (index < 0 || index >= columns.Count) return;
            CurrentCell = row.Cells[columns[index]];
            BringColumnIntoView(columns[index]);
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            Invalidate();
        }

        protected override void OnLostFocus(EventArgs e)
        {
            base.OnLostFocus(e);
            Invalidate();
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            InvalidateLayout();
        }
    }
}
