// Stand-in for Xceed.Grid (Xceed Grid for WinForms, commercial): the cells of the rows.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Reflection;
using System.Windows.Forms;
using Xceed.UI;

namespace Xceed.Grid
{
    /// <summary>Something that shows a value as text.</summary>
    public abstract class AbstractCell : VisualGridElement
    {
        public abstract object Value { get; set; }

        public event EventHandler ValueChanged;

        protected virtual void OnValueChanged(EventArgs e) => ValueChanged?.Invoke(this, e);

        internal void RaiseValueChanged() => OnValueChanged(EventArgs.Empty);

        internal override void CopyFrom(GridElement template)
        {
            base.CopyFrom(template);
            if (template is AbstractCell cell) ValueChanged = cell.ValueChanged;
        }

        public virtual string FormatSpecifier { get; set; }

        public virtual IFormatProvider FormatProvider { get; set; }

        /// <summary>The value as it is shown: formatted with FormatSpecifier, empty for null and DBNull.</summary>
        public virtual string GetTextToPaint()
        {
            object value = Value;
            if (value == null || value is DBNull) return string.Empty;
            string specifier = FormatSpecifier;
            IFormatProvider provider = FormatProvider;
            if (!string.IsNullOrEmpty(specifier) && value is IFormattable formattable)
                return formattable.ToString(specifier, provider ?? CultureInfo.CurrentCulture);
            if (provider is ICustomFormatter formatter) return formatter.Format(specifier, value, provider);
            return Convert.ToString(value, provider ?? CultureInfo.CurrentCulture);
        }
    }

    /// <summary>The cell of a row under one column.</summary>
    public abstract partial class Cell : AbstractCell
    {
        internal Column parentColumn;
        internal CellRow parentRow;
        private ICellViewer cellViewer;
        private ICellEditor cellEditor;
        private string formatSpecifier;
        private IFormatProvider formatProvider;
        private bool? readOnly;

        protected Cell(Column parentColumn)
        {
            this.parentColumn = parentColumn;
        }

        protected Cell(Cell template)
        {
            if (template == null) return;
            parentColumn = template.parentColumn;
            InitFieldName = template.InitFieldName;
            CopyFrom(template);
        }

        internal override void CopyFrom(GridElement template)
        {
            base.CopyFrom(template);
            if (template is Cell cell)
            {
                EditLeft = cell.EditLeft;
                cellViewer = cell.cellViewer;
                cellEditor = cell.cellEditor;
                formatSpecifier = cell.formatSpecifier;
                formatProvider = cell.formatProvider;
                readOnly = cell.readOnly;
            }
        }

        /// <summary>Makes the cell of another row from this template cell.</summary>
        internal Cell Instantiate(CellRow row)
        {
            Type type = GetType();
            ConstructorInfo copy = type.GetConstructor(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic,
                null, new[] { type }, null);
            Cell cell;
            if (copy != null) cell = (Cell)copy.Invoke(new object[] { this });
            else
            {
                cell = (Cell)Activator.CreateInstance(type, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic,
                    null, new object[] { parentColumn }, null);
                cell.CopyFrom(this);
            }
            cell.parentColumn = parentColumn;
            cell.InitFieldName = InitFieldName;
            cell.parentRow = row;
            cell.CopyValueFrom(this);
            return cell;
        }

        internal virtual void CopyValueFrom(Cell template) { }

        public Column ParentColumn => parentColumn;

        /// <summary>Field name of the cell's column.</summary>
        public string FieldName => parentColumn?.FieldName ?? InitFieldName;

        private string accessibleName;
        /// <summary>The name the cell is known by; unless set, its column's field name.</summary>
        public string AccessibleName { get => accessibleName ?? ParentColumn?.FieldName; set => accessibleName = value; }

        internal string InitFieldName;

        /// <summary>Ties a cell added by code to the column of this field name.</summary>
        public void Initialize(string fieldName)
        {
            InitFieldName = fieldName;
        }

        /// <summary>Height the cell's content needs, from its viewer or its text.</summary>
        public int GetFittedHeight(AutoHeightMode mode)
        {
            ICellViewer viewer = CellViewer;
            if (viewer != null) return viewer.GetFittedHeight(this, mode);
            return TextRenderer.MeasureText(GetTextToPaint(), Font).Height + 4;
        }

        /// <summary>Width the cell's content needs, from its viewer or its text.</summary>
        public int GetFittedWidth()
        {
            ICellViewer viewer = CellViewer;
            if (viewer != null) return viewer.GetFittedWidth(this);
            return TextRenderer.MeasureText(GetTextToPaint(), Font).Width + 6;
        }

        public CellRow ParentRow => parentRow;

        public DetailGrid ParentGrid => parentRow?.ParentGrid;

        public override GridControl GridControl => parentRow?.GridControl;

        internal override GridElement StyleParent => parentRow;

        public override HorizontalAlignment HorizontalAlignment
        {
            get
            {
                HorizontalAlignment own = base.HorizontalAlignment;
                if (OwnHorizontalAlignmentSet) return own;
                if (parentColumn != null && parentColumn.HorizontalAlignment != HorizontalAlignment.Default)
                    return parentColumn.HorizontalAlignment;
                return own;
            }
            set
            {
                base.HorizontalAlignment = value;
                OwnHorizontalAlignmentSet = value != HorizontalAlignment.Default;
            }
        }

        private bool OwnHorizontalAlignmentSet;

        public override bool Visible
        {
            get => base.Visible && (parentColumn == null || parentColumn.Visible);
            set => base.Visible = value;
        }

        public virtual ICellViewer CellViewer
        {
            get => cellViewer;
            set
            {
                cellViewer = value;
                Invalidate();
            }
        }

        public virtual ICellEditor CellEditor
        {
            get => cellEditor;
            set => cellEditor = value;
        }

        public override string FormatSpecifier
        {
            get => formatSpecifier ?? parentColumn?.FormatSpecifier;
            set => formatSpecifier = value;
        }

        public override IFormatProvider FormatProvider
        {
            get => formatProvider ?? parentColumn?.FormatProvider;
            set => formatProvider = value;
        }

        public virtual bool ReadOnly
        {
            get => readOnly ?? ((parentColumn?.ReadOnly ?? false) || (GridControl?.ReadOnly ?? false));
            set => readOnly = value;
        }

        /// <summary>The editor shown over the cell while it is edited, else null.</summary>
        public ICellEditor CurrentEditor => GridControl?.EditedCell == this ? GridControl.ActiveEditor : null;

        public bool IsBeingEdited => GridControl?.EditedCell == this;

        public bool IsCurrent => GridControl?.CurrentCell == this;

        /// <summary>Shows an editor over the cell, if the cell can be edited.</summary>
        public void EnterEdit() => GridControl?.BeginCellEdit(this);

        public void LeaveEdit(bool commit) => GridControl?.EndCellEdit(commit);

        /// <summary>Raised when an edit of the cell has ended.</summary>
        public event EventHandler EditLeft;

        internal void RaiseEditLeft() => EditLeft?.Invoke(this, EventArgs.Empty);

        public Theme Theme => Theme.Instance;

        public int Width => parentColumn?.Width ?? Bounds.Width;

        public override Color GetBackColorToPaint() => parentRow != null && !OwnBackColorSet ? parentRow.GetBackColorToPaint() : BackColor;

        public override Color GetForeColorToPaint() => parentRow != null && parentRow.IsSelected && GridControl != null ? parentRow.GetForeColorToPaint() : ForeColor;

        private bool OwnBackColorSet;

        public override Color BackColor
        {
            get => base.BackColor;
            set
            {
                base.BackColor = value;
                OwnBackColorSet = !value.IsEmpty;
            }
        }

        protected override void PaintBackground(GridPaintEventArgs e)
        {
            using (var brush = new SolidBrush(GetBackColorToPaint()))
                e.Graphics.FillRectangle(brush, e.ClientRectangle);
        }

        /// <summary>The viewer draws the value if it can; else the text, or a check box for a Boolean value.</summary>
        protected override void PaintForeground(GridPaintEventArgs e)
        {
            ICellEditor editor = CurrentEditor;
            if (editor != null && editor.InPlace) return;
            ICellViewer viewer = CellViewer;
            if (viewer != null && viewer.PaintCellValue(e, this)) return;
            if (Value is bool flag)
            {
                var box = new Rectangle((e.ClientRectangle.Width - 13) / 2, (e.ClientRectangle.Height - 13) / 2, 13, 13);
                ControlPaint.DrawCheckBox(e.Graphics, box, (flag ? ButtonState.Checked : ButtonState.Normal) | ButtonState.Flat);
                return;
            }
            string text = GetTextToPaint();
            if (text.Length == 0) return;
            var area = new Rectangle(2, 1, Math.Max(0, e.ClientRectangle.Width - 4), Math.Max(0, e.ClientRectangle.Height - 2));
            using (var brush = new SolidBrush(GetForeColorToPaint()))
            using (StringFormat format = GetStringFormatToPaint())
                e.Graphics.DrawString(text, Font, brush, area, format);
        }

        public override void BringIntoView() => parentRow?.BringIntoView();
    }

    /// <summary>A cell of a data row: its value is read from and written to the bound item.</summary>
    public class DataCell : Cell
    {
        private object value;

        public DataCell(Column parentColumn) : base(parentColumn) { }

        /// <summary>A cell the designer creates before Initialize names its column.</summary>
        public DataCell() : base((Column)null) { }

        protected DataCell(DataCell template) : base(template) { }

        internal override void CopyValueFrom(Cell template)
        {
            if (template is DataCell cell) value = cell.value;
        }

        public override ICellViewer CellViewer
        {
            get => base.CellViewer ?? ParentColumn?.CellViewer;
            set => base.CellViewer = value;
        }

        public override ICellEditor CellEditor
        {
            get => base.CellEditor ?? ParentColumn?.CellEditor;
            set => base.CellEditor = value;
        }

        private PropertyDescriptor SourceProperty
        {
            get
            {
                var row = ParentRow as DataRow;
                if (row?.SourceItem == null || ParentColumn == null || row.ParentGrid == null) return null;
                return row.ParentGrid.FindProperty(ParentColumn.FieldName);
            }
        }

        public override object Value
        {
            get
            {
                PropertyDescriptor property = SourceProperty;
                if (property == null) return value;
                try
                {
                    return property.GetValue(((DataRow)ParentRow).SourceItem);
                }
                catch (Exception)
                {
                    return null;
                }
            }
            set
            {
                object old = Value;
                PropertyDescriptor property = SourceProperty;
                if (property != null && !property.IsReadOnly)
                {
                    object item = ((DataRow)ParentRow).SourceItem;
                    property.SetValue(item, value ?? (item is System.Data.DataRowView ? (object)DBNull.Value : null));
                }
                this.value = value;
                if (!Equals(old, value))
                {
                    RaiseValueChanged();
                    Invalidate();
                }
            }
        }
    }

    /// <summary>A column header: shows the column's title and its sort order; a click sorts.</summary>
    public class ColumnManagerCell : Cell
    {
        public enum ColumnManagerCellMouseState { None, Hot, MouseDown, MouseDownAndHot }

        internal ColumnManagerCellMouseState mouseState;

        public ColumnManagerCell(Column parentColumn) : base(parentColumn) { }

        /// <summary>A cell the designer creates before Initialize names its column.</summary>
        public ColumnManagerCell() : base((Column)null) { }

        protected ColumnManagerCell(ColumnManagerCell template) : base(template) { }

        public override object Value
        {
            get => ParentColumn?.Title;
            set
            {
                if (ParentColumn != null) ParentColumn.Title = Convert.ToString(value);
            }
        }

        public ColumnManagerCellMouseState MouseState => mouseState;

        public bool HotTracking { get; set; } = true;

        /// <summary>The text alignment, from the column's horizontal alignment.</summary>
        public ContentAlignment Alignment
        {
            get
            {
                switch (HorizontalAlignment)
                {
                    case HorizontalAlignment.Center: return ContentAlignment.MiddleCenter;
                    case HorizontalAlignment.Right: return ContentAlignment.MiddleRight;
                    default: return ContentAlignment.MiddleLeft;
                }
            }
        }

        public override Color GetBackColorToPaint() => BackColor;

        public override Color GetForeColorToPaint() => ForeColor;

        internal ColumnHeaderUIState UIState
        {
            get
            {
                int state = 0;
                if (ParentColumn != null)
                {
                    if (ParentColumn.SortDirection == SortDirection.Ascending) state |= ColumnHeaderUIState.SortAscending;
                    if (ParentColumn.SortDirection == SortDirection.Descending) state |= ColumnHeaderUIState.SortDescending;
                }
                if (mouseState == ColumnManagerCellMouseState.MouseDown || mouseState == ColumnManagerCellMouseState.MouseDownAndHot)
                    state |= ColumnHeaderUIState.Down;
                else if (mouseState == ColumnManagerCellMouseState.Hot && HotTracking)
                    state |= ColumnHeaderUIState.Hot;
                return new ColumnHeaderUIState(state);
            }
        }

        protected override void PaintBackground(GridPaintEventArgs e)
        {
            Theme.PaintColumnHeaderBackground(e.Graphics, e.DisplayRectangle, UIState);
        }

        protected override void PaintForeground(GridPaintEventArgs e)
        {
            ICellViewer viewer = CellViewer;
            if (viewer != null && viewer.PaintCellValue(e, this)) return;
            ColumnHeaderUIState state = UIState;
            Theme.CalculateColumnHeaderRectangles(e.DisplayRectangle, state, GridControl?.RightToLeft == RightToLeft.Yes, 3,
                out Rectangle text, out Rectangle glyph);
            using (var brush = new SolidBrush(GetForeColorToPaint()))
            using (StringFormat format = GetStringFormatToPaint())
                e.Graphics.DrawString(GetTextToPaint(), Font, brush, text, format);
            Theme.PaintSortGlyph(e.Graphics, glyph, state);
        }
    }
}
