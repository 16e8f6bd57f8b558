// Stand-in for Xceed.SmartUI (Xceed SmartUI for WinForms, commercial): the items shown by smart
// controls.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Xceed.SmartUI.Controls")]

namespace Xceed.SmartUI
{
    /// <summary>Which part of an item a point falls on.</summary>
    public enum SmartItemSection { None, DoAction, ShowDropDown }

    /// <summary>Filters items by state when walking a collection.</summary>
    public enum SmartItemState { AnyState, Visible, Enabled }

    /// <summary>What made an item click: the mouse, the keyboard or code (DoClick).</summary>
    public enum ClickSource { MouseOrKeyboard, Code }

    public class SmartItemClickEventArgs : EventArgs
    {
        public SmartItemClickEventArgs(SmartItem item) : this(item, ClickSource.MouseOrKeyboard) { }

        public SmartItemClickEventArgs(SmartItem item, ClickSource source)
        {
            Item = item;
            Source = source;
        }

        public SmartItem Item { get; }
        public ClickSource Source { get; }
    }

    public delegate void SmartItemClickEventHandler(object sender, SmartItemClickEventArgs e);

    public delegate void SmartItemPaintEventHandler(object sender, SmartItemPaintEventArgs e);

    /// <summary>Paint arguments of an item; Bounds is the item's place on its control.</summary>
    public class SmartItemPaintEventArgs : EventArgs
    {
        public SmartItemPaintEventArgs(Graphics graphics, Rectangle bounds, SmartItem item)
        {
            Graphics = graphics;
            Bounds = bounds;
            Item = item;
            SmartPaint = new SmartPaint(graphics);
        }

        public Graphics Graphics { get; }
        public Rectangle Bounds { get; }
        public SmartItem Item { get; }
        public SmartItem Source => Item;
        public SmartPaint SmartPaint { get; }
    }

    /// <summary>Paint arguments of a whole smart control.</summary>
    public class SmartPaintEventArgs : EventArgs
    {
        public SmartPaintEventArgs(Graphics graphics, Rectangle bounds, object source)
        {
            Graphics = graphics;
            Bounds = bounds;
            Source = source;
            SmartPaint = new SmartPaint(graphics);
        }

        public Graphics Graphics { get; }
        public Rectangle Bounds { get; }
        public object Source { get; }
        public SmartPaint SmartPaint { get; }
    }

    /// <summary>Draws the parts the themes are made of, in one plain look.</summary>
    public class SmartPaint
    {
        public SmartPaint(Graphics graphics) { Graphics = graphics; }

        public Graphics Graphics { get; }

        public void DrawThemePart(UIStyle.ThemePart part, Rectangle bounds)
        {
            switch (part)
            {
                case UIStyle.ThemePart.TextBox:
                    Graphics.FillRectangle(SystemBrushes.Window, bounds);
                    Graphics.DrawRectangle(SystemPens.ControlDark, bounds.X, bounds.Y, bounds.Width - 1, bounds.Height - 1);
                    break;
                case UIStyle.ThemePart.LineNumberDivider:
                    Graphics.DrawLine(SystemPens.ControlDark, bounds.X + bounds.Width / 2, bounds.Top, bounds.X + bounds.Width / 2, bounds.Bottom - 1);
                    break;
                case UIStyle.ThemePart.MenuItemSelectedArrow:
                case UIStyle.ThemePart.ExplorerBarFolderCollapsedNew:
                    int cx = bounds.X + bounds.Width / 2, cy = bounds.Y + bounds.Height / 2;
                    Graphics.FillPolygon(SystemBrushes.ControlText, new[] { new Point(cx - 2, cy - 4), new Point(cx + 2, cy), new Point(cx - 2, cy + 4) });
                    break;
                default:
                    Graphics.DrawRectangle(SystemPens.ControlDark, bounds.X, bounds.Y, bounds.Width - 1, bounds.Height - 1);
                    break;
            }
        }
    }

    /// <summary>Holds the licence key the callers set; the stand-in has no licensing of its own.</summary>
    public static class Licenser
    {
        public static string LicenseKey { get; set; }
    }

    /// <summary>
    /// An item of a smart control: a tool, a menu item, a panel. It measures and paints itself,
    /// may hold sub-items that drop down, and raises Click.
    /// </summary>
    public class SmartItem : Component
    {
        private string text = string.Empty;
        private Image image;
        private Font font;
        private Color foreColor = Color.Empty;
        private Color backColor = Color.Empty;
        private bool enabled = true;
        private bool visible = true;
        internal SmartControl parentControl;
        internal SmartItem parentItem;
        internal bool mouseOver, mouseDown;

        public SmartItem()
        {
            Items = new SmartItemCollection(this);
        }

        public SmartItem(string text) : this()
        {
            this.text = text ?? string.Empty;
        }

        public SmartItem(string text, Image image) : this(text)
        {
            this.image = image;
        }

        public SmartItem(string text, Image image, SmartItemClickEventHandler clickHandler) : this(text, image)
        {
            if (clickHandler != null) Click += clickHandler;
        }

        public SmartItemCollection Items { get; }

        public virtual string Text
        {
            get => text;
            set
            {
                text = value ?? string.Empty;
                OnTextChanged(EventArgs.Empty);
                InvalidateLayout();
            }
        }

        public event EventHandler TextChanged;

        protected virtual void OnTextChanged(EventArgs e) => TextChanged?.Invoke(this, e);

        public Image Image
        {
            get => image;
            set
            {
                image = value;
                InvalidateLayout();
            }
        }

        public object Tag { get; set; }

        public string Key { get; set; }

        public string ToolTipText { get; set; }

        public Font Font
        {
            get => font ?? parentItem?.Font ?? parentControl?.Font ?? Control.DefaultFont;
            set
            {
                font = value;
                InvalidateLayout();
            }
        }

        public Color ForeColor
        {
            get => !foreColor.IsEmpty ? foreColor : parentControl?.ForeColor ?? SystemColors.ControlText;
            set
            {
                foreColor = value;
                Invalidate();
            }
        }

        /// <summary>Back to the control's colour.</summary>
        public void ResetForeColor()
        {
            ForeColor = Color.Empty;
        }

        public Color BackColor
        {
            get => backColor;
            set
            {
                backColor = value;
                Invalidate();
            }
        }

        public virtual bool Enabled
        {
            get => enabled;
            set
            {
                enabled = value;
                Invalidate();
            }
        }

        public virtual bool Visible
        {
            get => visible;
            set
            {
                visible = value;
                InvalidateLayout();
            }
        }

        /// <summary>Stretch the item to the width (or height) its control leaves free.</summary>
        public bool FitWidthToLayout { get; set; }

        public bool FitHeightToLayout { get; set; }

        public SmartItem ParentItem => parentItem;

        public SmartControl ParentSmartControl => parentControl ?? parentItem?.ParentSmartControl;

        /// <summary>The item's place on its control.</summary>
        public Rectangle Bounds { get; internal set; }

        public bool HasMouseOver => mouseOver;

        public bool HasMouseDown => mouseDown;

        public event SmartItemClickEventHandler Click;

        /// <summary>Whether a click may make the item its control's selected item (items the program draws as plain commands say no).</summary>
        public virtual bool CanBeSelected => Enabled && Visible;

        /// <summary>Mouse events of the item, raised by its control; MouseMove/MouseUp positions are relative to the item.</summary>
        public event EventHandler MouseEnter, MouseLeave;
        public event MouseEventHandler MouseMove, MouseUp;

        protected internal virtual void OnMouseEnter(EventArgs e) => MouseEnter?.Invoke(this, e);
        protected internal virtual void OnMouseLeave(EventArgs e) => MouseLeave?.Invoke(this, e);
        protected internal virtual void OnMouseMove(MouseEventArgs e) => MouseMove?.Invoke(this, e);
        protected internal virtual void OnMouseUp(MouseEventArgs e) => MouseUp?.Invoke(this, e);

        /// <summary>Clicks the item from code, as a click of the mouse would.</summary>
        public void DoClick() => ItemClicked(ClickSource.Code);

        /// <summary>Clicks the item as if from the given source.</summary>
        public void DoClick(ClickSource source) => ItemClicked(source);

        /// <summary>Raises Click on the item and ItemClick on its control.</summary>
        public void PerformClick() => DoClick();

        /// <summary>Fixed width of the item, or 0 to size it to its content.</summary>
        public int Width
        {
            get => width > 0 ? width : Bounds.Width;
            set
            {
                width = value;
                InvalidateLayout();
            }
        }

        private int width;

        internal int FixedWidth => width;

        /// <summary>Position of the item among its siblings; setting it moves the item.</summary>
        public int Index
        {
            get => Owner?.IndexOf(this) ?? -1;
            set => Owner?.Move(this, value);
        }

        internal SmartItemCollection Owner;

        /// <summary>Called when the item has been put into a collection.</summary>
        protected virtual void OnAddedToCollection(EventArgs e) { }

        internal void AddedToCollection() => OnAddedToCollection(EventArgs.Empty);

        /// <summary>Size the image is drawn at; its own size unless set.</summary>
        public Size ImageSize
        {
            get => !imageSize.IsEmpty ? imageSize : image?.Size ?? Size.Empty;
            set
            {
                imageSize = value;
                InvalidateLayout();
            }
        }

        private Size imageSize = Size.Empty;

        /// <summary>The size the item asks for.</summary>
        public Size IdealSize
        {
            get
            {
                using (var bitmap = new Bitmap(1, 1))
                using (Graphics graphics = Graphics.FromImage(bitmap))
                    return Measure(graphics);
            }
        }

        /// <summary>The part of the item's bounds its content is drawn in.</summary>
        public Rectangle DisplayRectangle
        {
            get
            {
                Rectangle r = Bounds;
                r.Inflate(-2, -2);
                return r;
            }
        }

        /// <summary>Mouse cursor over the item.</summary>
        public Cursor Cursor { get; set; }

        /// <summary>Scrolls the item's control until the item shows.</summary>
        public void EnsureVisible() => Invalidate();

        protected virtual void OnClick(SmartItemClickEventArgs e)
        {
            Click?.Invoke(this, e);
            ParentSmartControl?.RaiseItemClick(e);
        }

        internal void RaiseClick(ClickSource source) => OnClick(new SmartItemClickEventArgs(this, source));

        /// <summary>Size of the item: its image and text with some padding.</summary>
        protected virtual Size CalculateSize(Graphics graphics, Font font, StringFormat format)
        {
            int width = 6, height = 20;
            if (image != null)
            {
                width += ImageSize.Width + 2;
                height = Math.Max(height, ImageSize.Height + 6);
            }
            if (!string.IsNullOrEmpty(Text))
            {
                SizeF size = graphics.MeasureString(Text, font, int.MaxValue, format);
                width += (int)Math.Ceiling(size.Width) + 4;
                height = Math.Max(height, (int)Math.Ceiling(size.Height) + 6);
            }
            if (Items.Count > 0 && HasDropDownArrow) width += 12;
            return new Size(width, height);
        }

        internal Size Measure(Graphics graphics)
        {
            using (var format = new StringFormat(StringFormat.GenericDefault))
            {
                Size size = CalculateSize(graphics, Font, format);
                return width > 0 ? new Size(width, size.Height) : size;
            }
        }

        internal virtual bool HasDropDownArrow => false;

        /// <summary>Which part of the item a point (relative to the item) falls on.</summary>
        public virtual SmartItemSection HitTest(Point point)
        {
            if (Items.Count > 0 && HasDropDownArrow && point.X >= Bounds.Width - 12) return SmartItemSection.ShowDropDown;
            return SmartItemSection.DoAction;
        }

        internal void PaintItem(Graphics graphics)
        {
            var e = new SmartItemPaintEventArgs(graphics, Bounds, this);
            PaintBackground(e);
            PaintForeground(e);
            Paint?.Invoke(this, e);
        }

        /// <summary>Raised after the item has drawn itself, so a handler can draw over it.</summary>
        public event SmartItemPaintEventHandler Paint;

        protected virtual void PaintBackground(SmartItemPaintEventArgs e)
        {
            Color color = backColor;
            if (Enabled && mouseDown) color = SystemColors.ControlDark;
            else if (Enabled && mouseOver && IsClickable) color = SystemColors.ControlLight;
            if (color.IsEmpty) return;
            using (var brush = new SolidBrush(color))
                e.Graphics.FillRectangle(brush, e.Bounds);
            if (mouseOver && IsClickable)
                e.Graphics.DrawRectangle(SystemPens.ControlDark, e.Bounds.X, e.Bounds.Y, e.Bounds.Width - 1, e.Bounds.Height - 1);
        }

        internal virtual bool IsClickable => true;

        /// <summary>The image at the left, then the text; a small arrow for items with sub-items.</summary>
        protected virtual void PaintForeground(SmartItemPaintEventArgs e)
        {
            Rectangle r = e.Bounds;
            int x = r.X + 3;
            if (image != null)
            {
                Size size = ImageSize;
                if (Enabled) e.Graphics.DrawImage(image, x, r.Y + (r.Height - size.Height) / 2, size.Width, size.Height);
                else ControlPaint.DrawImageDisabled(e.Graphics, image, x, r.Y + (r.Height - size.Height) / 2, SystemColors.Control);
                x += size.Width + 2;
            }
            int arrow = Items.Count > 0 && HasDropDownArrow ? 12 : 0;
            if (!string.IsNullOrEmpty(Text))
            {
                var textRect = new Rectangle(x, r.Y, Math.Max(0, r.Right - x - arrow), r.Height);
                using (var brush = new SolidBrush(Enabled ? ForeColor : SystemColors.GrayText))
                using (var format = new StringFormat { LineAlignment = StringAlignment.Center, Trimming = StringTrimming.EllipsisCharacter, FormatFlags = StringFormatFlags.NoWrap })
                    e.Graphics.DrawString(Text, Font, brush, textRect, format);
            }
            if (arrow > 0)
            {
                int cx = r.Right - 7, cy = r.Y + r.Height / 2;
                e.Graphics.FillPolygon(Enabled ? SystemBrushes.ControlText : SystemBrushes.GrayText,
                    new[] { new Point(cx - 3, cy - 1), new Point(cx + 3, cy - 1), new Point(cx, cy + 2) });
            }
        }

        public void Invalidate() => ParentSmartControl?.Invalidate();

        public void Refresh() => ParentSmartControl?.Refresh();

        protected void InvalidateLayout() => ParentSmartControl?.InvalidateItemLayout();

        /// <summary>The control shown over the item, for items that edit text or pick a value.</summary>
        internal virtual Control HostedControl => null;

        internal virtual Rectangle HostedBounds(Rectangle bounds) => bounds;

        internal virtual bool IsSeparator => false;

        internal virtual bool IsChecked => false;

        /// <summary>True for items whose click opens their sub-items instead of acting.</summary>
        internal virtual bool DropsDownOnClick => false;

        internal virtual void ItemClicked(ClickSource source) => RaiseClick(source);
    }
}
