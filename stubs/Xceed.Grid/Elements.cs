// Stand-in for Xceed.Grid (Xceed Grid for WinForms, commercial): the base classes of everything the grid draws.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Xceed.Grid
{
    /// <summary>
    /// An element with a place on screen, colours and a font. Colours, font and alignment left
    /// unset come from the element around it (cell, then row, then grid).
    /// </summary>
    public abstract class GridElement
    {
        public object Tag { get; set; }

        /// <summary>The control that shows the element, or null while it is not in one.</summary>
        public virtual GridControl GridControl => null;

        /// <summary>Scrolls the grid until the element is shown.</summary>
        public virtual void BringIntoView() { }

        private Color backColor = Color.Empty;
        private Color foreColor = Color.Empty;
        private Font font;
        private HorizontalAlignment horizontalAlignment = HorizontalAlignment.Default;
        private VerticalAlignment verticalAlignment = VerticalAlignment.Default;
        private StringTrimming? trimming;
        private bool? wordWrap;
        private bool visible = true;

        /// <summary>Where the element was last laid out, in the grid control's client coordinates.</summary>
        public Rectangle Bounds { get; internal set; }

        /// <summary>The element whose style this one inherits, or null for the grid control itself.</summary>
        internal virtual GridElement StyleParent => null;

        public virtual Color BackColor
        {
            get
            {
                if (!backColor.IsEmpty) return backColor;
                if (StyleParent != null) return StyleParent.BackColor;
                return DefaultBackColor;
            }
            set => backColor = value;
        }

        /// <summary>The back colour of an element that sets none and has no style parent.</summary>
        internal virtual Color DefaultBackColor => GridControl?.BackColor ?? SystemColors.Window;

        public virtual Color ForeColor
        {
            get
            {
                if (!foreColor.IsEmpty) return foreColor;
                if (StyleParent != null) return StyleParent.ForeColor;
                return GridControl?.ForeColor ?? SystemColors.WindowText;
            }
            set => foreColor = value;
        }

        public virtual Font Font
        {
            get => font ?? StyleParent?.Font ?? GridControl?.Font ?? Control.DefaultFont;
            set => font = value;
        }

        public virtual HorizontalAlignment HorizontalAlignment
        {
            get => horizontalAlignment != HorizontalAlignment.Default ? horizontalAlignment
                : StyleParent?.HorizontalAlignment ?? HorizontalAlignment.Left;
            set => horizontalAlignment = value;
        }

        public virtual VerticalAlignment VerticalAlignment
        {
            get => verticalAlignment != VerticalAlignment.Default ? verticalAlignment
                : StyleParent?.VerticalAlignment ?? VerticalAlignment.Center;
            set => verticalAlignment = value;
        }

        public StringTrimming Trimming
        {
            get => trimming ?? StyleParent?.Trimming ?? GridControl?.Trimming ?? StringTrimming.EllipsisCharacter;
            set => trimming = value;
        }

        public bool WordWrap
        {
            get => wordWrap ?? StyleParent?.WordWrap ?? false;
            set => wordWrap = value;
        }

        public virtual bool Visible
        {
            get => visible;
            set
            {
                if (visible == value) return;
                visible = value;
                GridControl?.InvalidateLayout();
                VisibleChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public void ResetVisible() => Visible = true;

        public void ResetBackColor() => BackColor = Color.Empty;

        public void ResetForeColor() => ForeColor = Color.Empty;

        public event EventHandler VisibleChanged;

        /// <summary>The element's own rectangle, starting at (0, 0).</summary>
        public Rectangle ClientRectangle => new Rectangle(0, 0, Bounds.Width, Bounds.Height);

        public Point PointToClient(Point screenPoint)
        {
            GridControl grid = GridControl;
            Point p = grid != null ? grid.PointToClient(screenPoint) : screenPoint;
            return new Point(p.X - Bounds.X, p.Y - Bounds.Y);
        }

        public Rectangle RectangleToScreen(Rectangle rectangle)
        {
            rectangle.Offset(Bounds.Location);
            GridControl grid = GridControl;
            return grid != null ? grid.RectangleToScreen(rectangle) : rectangle;
        }

        public virtual void Invalidate() => GridControl?.Invalidate();

        // ---- painting ----

        internal virtual void PaintElement(GridPaintEventArgs e)
        {
            PaintBackground(e);
            PaintForeground(e);
        }

        protected virtual void PaintBackground(GridPaintEventArgs e)
        {
            using (var brush = new SolidBrush(GetBackColorToPaint()))
                e.Graphics.FillRectangle(brush, e.ClientRectangle);
        }

        protected virtual void PaintForeground(GridPaintEventArgs e) { }

        public virtual Color GetBackColorToPaint() => BackColor;

        public virtual Color GetForeColorToPaint() => ForeColor;

        /// <summary>A new format from the alignment, trimming and wrapping; the caller disposes it.</summary>
        public virtual StringFormat GetStringFormatToPaint()
        {
            var format = new StringFormat();
            switch (HorizontalAlignment)
            {
                case HorizontalAlignment.Center: format.Alignment = StringAlignment.Center; break;
                case HorizontalAlignment.Right: format.Alignment = StringAlignment.Far; break;
                default: format.Alignment = StringAlignment.Near; break;
            }
            switch (VerticalAlignment)
            {
                case VerticalAlignment.Top: format.LineAlignment = StringAlignment.Near; break;
                case VerticalAlignment.Bottom: format.LineAlignment = StringAlignment.Far; break;
                default: format.LineAlignment = StringAlignment.Center; break;
            }
            format.Trimming = Trimming;
            if (!WordWrap) format.FormatFlags |= StringFormatFlags.NoWrap;
            if (GridControl?.RightToLeft == RightToLeft.Yes) format.FormatFlags |= StringFormatFlags.DirectionRightToLeft;
            return format;
        }

        // ---- mouse ----

        public event EventHandler Click;
        public event EventHandler DoubleClick;
        public event EventHandler MouseEnter;
        public event EventHandler MouseLeave;
        public event EventHandler MouseHover;
        public event MouseEventHandler MouseMove;
        public event MouseEventHandler MouseDown;
        public event MouseEventHandler MouseUp;
        public event KeyEventHandler KeyDown;
        public event KeyPressEventHandler KeyPress;

        /// <summary>Click is raised with the MouseEventArgs of the click.</summary>
        protected virtual void OnClick(EventArgs e) => Click?.Invoke(this, e);
        protected virtual void OnDoubleClick(EventArgs e) => DoubleClick?.Invoke(this, e);
        protected virtual void OnMouseEnter(EventArgs e) => MouseEnter?.Invoke(this, e);
        protected virtual void OnMouseLeave(EventArgs e) => MouseLeave?.Invoke(this, e);
        protected virtual void OnMouseHover(EventArgs e) => MouseHover?.Invoke(this, e);
        protected virtual void OnMouseMove(MouseEventArgs e) => MouseMove?.Invoke(this, e);
        protected virtual void OnMouseDown(MouseEventArgs e) => MouseDown?.Invoke(this, e);
        protected virtual void OnMouseUp(MouseEventArgs e) => MouseUp?.Invoke(this, e);
        protected virtual void OnKeyDown(KeyEventArgs e) => KeyDown?.Invoke(this, e);
        protected virtual void OnKeyPress(KeyPressEventArgs e) => KeyPress?.Invoke(this, e);

        internal void RaiseClick(EventArgs e) => OnClick(e);
        internal void RaiseDoubleClick(EventArgs e) => OnDoubleClick(e);
        internal void RaiseMouseEnter() => OnMouseEnter(EventArgs.Empty);
        internal void RaiseMouseLeave() => OnMouseLeave(EventArgs.Empty);
        internal void RaiseMouseHover() => OnMouseHover(EventArgs.Empty);
        internal void RaiseMouseMove(MouseEventArgs e) => OnMouseMove(e);
        internal void RaiseMouseDown(MouseEventArgs e) => OnMouseDown(e);
        internal void RaiseMouseUp(MouseEventArgs e) => OnMouseUp(e);
        internal void RaiseKeyDown(KeyEventArgs e) => OnKeyDown(e);
        internal void RaiseKeyPress(KeyPressEventArgs e) => OnKeyPress(e);

        /// <summary>
        /// Copies style and event handlers from a template, so that rows and cells made from a
        /// template answer the handlers the callers put on the template.
        /// </summary>
        internal virtual void CopyFrom(GridElement template)
        {
            Tag = template.Tag;
            backColor = template.backColor;
            foreColor = template.foreColor;
            font = template.font;
            horizontalAlignment = template.horizontalAlignment;
            verticalAlignment = template.verticalAlignment;
            trimming = template.trimming;
            wordWrap = template.wordWrap;
            visible = template.visible;
            Click = template.Click;
            DoubleClick = template.DoubleClick;
            MouseEnter = template.MouseEnter;
            MouseLeave = template.MouseLeave;
            MouseHover = template.MouseHover;
            MouseMove = template.MouseMove;
            MouseDown = template.MouseDown;
            MouseUp = template.MouseUp;
            KeyDown = template.KeyDown;
            KeyPress = template.KeyPress;
            VisibleChanged = template.VisibleChanged;
        }

        internal void ApplyStyle(VisualGridElementStyle style)
        {
            if (style == null) return;
            if (!style.BackColor.IsEmpty) backColor = style.BackColor;
            if (!style.ForeColor.IsEmpty) foreColor = style.ForeColor;
            if (style.Font != null) font = style.Font;
            if (style.HorizontalAlignment != HorizontalAlignment.Default) horizontalAlignment = style.HorizontalAlignment;
            if (style.VerticalAlignment != VerticalAlignment.Default) verticalAlignment = style.VerticalAlignment;
            if (style.Trimming.HasValue) trimming = style.Trimming;
        }

        internal void ResetStyle()
        {
            backColor = Color.Empty;
            foreColor = Color.Empty;
            font = null;
            trimming = null;
        }
    }

    /// <summary>An element drawn by the grid.</summary>
    public abstract class VisualGridElement : GridElement
    {
    }

    /// <summary>A set of style values that can be put on rows.</summary>
    public class VisualGridElementStyle
    {
        public Color BackColor { get; set; } = Color.Empty;
        public Color ForeColor { get; set; } = Color.Empty;
        public Font Font { get; set; }
        public HorizontalAlignment HorizontalAlignment { get; set; }
        public VerticalAlignment VerticalAlignment { get; set; }
        public StringTrimming? Trimming { get; set; }
    }

    /// <summary>Styles for the kinds of rows of a grid, applied by GridControl.ApplyStyleSheet.</summary>
    public class StyleSheet
    {
        public Collections.VisualGridElementStyleList DataRows { get; } = new Collections.VisualGridElementStyleList();
        public VisualGridElementStyle ColumnManagerRow { get; } = new VisualGridElementStyle();
        public VisualGridElementStyle GroupManagerRow { get; } = new VisualGridElementStyle();
        public VisualGridElementStyle Grid { get; } = new VisualGridElementStyle();
    }

    /// <summary>The strip at the left of the rows that marks the current row.</summary>
    public class RowSelectorPane : VisualGridElement
    {
        internal GridControl Owner;

        public override GridControl GridControl => Owner;

        public int Width { get; set; } = 17;

        internal override Color DefaultBackColor => SystemColors.Control;
    }

    /// <summary>The small box at the left of one row, inside the row selector pane.</summary>
    public class RowSelector : VisualGridElement
    {
        internal RowSelector(Row row) { Row = row; }

        /// <summary>The row the selector belongs to.</summary>
        public Row Row { get; }

        public override GridControl GridControl => Row.GridControl;

        public bool AllowDrop { get; set; }

        public Row ParentRow => Row;

        internal override Color DefaultBackColor => SystemColors.Control;
    }

    /// <summary>The strip at the left of a group or a detail grid.</summary>
    public class GroupMargin
    {
        public bool Visible { get; set; } = true;
        public int Width { get; set; } = 20;
        public int Height { get; set; }
        public Color BackColor { get; set; } = Color.Empty;

        internal GroupMargin Clone() => (GroupMargin)MemberwiseClone();
    }
}
