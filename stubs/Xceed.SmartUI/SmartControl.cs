// Stand-in for Xceed.SmartUI (Xceed SmartUI for WinForms, commercial): the control that lays out,
// draws and clicks smart items, and the item collection.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Xceed.SmartUI
{
    /// <summary>
    /// A control that shows smart items in a row (toolbars, status bars) or a column (task
    /// panes, lists). A click on an item with sub-items drops them down as a menu.
    /// </summary>
    public partial class SmartControl : Control, ISupportInitialize
    {
        public void BeginInit() => SuspendLayout();

        public void EndInit()
        {
            ResumeLayout(false);
            InvalidateItemLayout();
        }

        private readonly ToolTip toolTip = new ToolTip();
        private bool layoutDirty = true;
        private SmartItem hover, pressed;

        public SmartControl()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
            Items = new SmartItemCollection(this);
            BackColor = SystemColors.Control;
        }

        public SmartControl(IContainer container) : this()
        {
            container?.Add(this);
        }

        public SmartItemCollection Items { get; }

        public UIStyle.UIStyle UIStyle { get; set; } = SmartUI.UIStyle.UIStyle.Office2003;

        /// <summary>Assembly holding the images of a custom style; the stand-in draws its own plain look.</summary>
        public System.Reflection.Assembly UIStyleResourceAssembly { get; set; }

        public event SmartItemClickEventHandler ItemClick;

        internal void RaiseItemClick(SmartItemClickEventArgs e) => ItemClick?.Invoke(this, e);

        /// <summary>True to lay the items out from top to bottom.</summary>
        protected virtual bool Vertical => false;

        internal void InvalidateItemLayout()
        {
            layoutDirty = true;
            Invalidate();
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            InvalidateItemLayout();
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            InvalidateItemLayout();
        }

        /// <summary>Places the visible items; items that fit to the layout share the space left.</summary>
        protected virtual void LayoutItems(Graphics graphics)
        {
            var visible = Items.Cast<SmartItem>().Where(i => i.Visible).ToList();
            var sizes = visible.Select(i => i.Measure(graphics)).ToList();
            Rectangle area = DisplayRectangle;
            Padding margins = Items.Margins;
            area = new Rectangle(area.X + margins.Left, area.Y + margins.Top, Math.Max(0, area.Width - margins.Horizontal), Math.Max(0, area.Height - margins.Vertical));
            if (Vertical)
            {
                int y = area.Y;
                for (int i = 0; i < visible.Count; i++)
                {
                    visible[i].Bounds = new Rectangle(area.X, y, area.Width, sizes[i].Height);
                    y += sizes[i].Height + 1;
                }
            }
            else
            {
                int fixedWidth = sizes.Select((s, i) => visible[i].FitWidthToLayout ? 0 : s.Width + 1).Sum();
                int fitting = visible.Count(i => i.FitWidthToLayout);
                int free = Math.Max(0, area.Width - fixedWidth);
                int x = area.X;
                for (int i = 0; i < visible.Count; i++)
                {
                    int width = visible[i].FitWidthToLayout ? Math.Max(sizes[i].Width, free / Math.Max(1, fitting)) : sizes[i].Width;
                    int height = visible[i].FitHeightToLayout ? area.Height : Math.Min(area.Height, sizes[i].Height);
                    visible[i].Bounds = new Rectangle(x, area.Y + (area.Height - height) / 2, width, height);
                    x += width + 1;
                }
            }
            foreach (SmartItem item in Items)
            {
                Control hosted = item.HostedControl;
                if (hosted == null) continue;
                if (hosted.Parent != this) Controls.Add(hosted);
                hosted.Visible = item.Visible;
                hosted.Bounds = item.HostedBounds(item.Bounds);
            }
        }

        private void EnsureLayout(Graphics graphics)
        {
            if (!layoutDirty) return;
            layoutDirty = false;
            LayoutItems(graphics);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            EnsureLayout(e.Graphics);
            var args = new SmartPaintEventArgs(e.Graphics, ClientRectangle, this);
            PaintItemsBackground(args);
            foreach (SmartItem item in Items)
                if (item.Visible && item.Bounds.IntersectsWith(e.ClipRectangle)) item.PaintItem(e.Graphics);
        }

        protected virtual void PaintItemsBackground(SmartPaintEventArgs e)
        {
            using (var brush = new SolidBrush(BackColor))
                e.Graphics.FillRectangle(brush, e.Bounds);
        }

        internal virtual SmartItem ItemAt(Point point)
        {
            foreach (SmartItem item in Items)
                if (item.Visible && item.Bounds.Contains(point)) return item;
            return null;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            SmartItem item = ItemAt(e.Location);
            if (item != hover)
            {
                if (hover != null) { hover.mouseOver = false; hover.OnMouseLeave(EventArgs.Empty); }
                hover = item;
                if (item != null) { item.mouseOver = true; item.OnMouseEnter(EventArgs.Empty); }
                Cursor = item?.Cursor ?? Cursors.Default;
                toolTip.SetToolTip(this, item?.ToolTipText);
                Invalidate();
            }
            item?.OnMouseMove(ToItem(item, e));
        }

        private static MouseEventArgs ToItem(SmartItem item, MouseEventArgs e) =>
            new MouseEventArgs(e.Button, e.Clicks, e.X - item.Bounds.X, e.Y - item.Bounds.Y, e.Delta);

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            if (hover != null) { hover.mouseOver = false; hover.OnMouseLeave(EventArgs.Empty); }
            hover = null;
            Invalidate();
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            pressed = e.Button == MouseButtons.Left ? ItemAt(e.Location) : null;
            if (pressed != null && pressed.Enabled) pressed.mouseDown = true;
            Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            SmartItem over = ItemAt(e.Location);
            over?.OnMouseUp(ToItem(over, e));
            SmartItem item = pressed;
            pressed = null;
            if (item == null) return;
            item.mouseDown = false;
            Invalidate();
            if (!item.Enabled || !item.Bounds.Contains(e.Location)) return;
            var local = new Point(e.X - item.Bounds.X, e.Y - item.Bounds.Y);
            if (item.Items.Count > 0 && (item.HitTest(local) == SmartItemSection.ShowDropDown || item.DropsDownOnClick))
                ShowDropDown(item);
            else
                item.ItemClicked(ClickSource.MouseOrKeyboard);
        }

        /// <summary>Shows an item's sub-items as a menu under it.</summary>
        public void ShowDropDown(SmartItem item)
        {
            var menu = new ContextMenuStrip();
            SmartMenu.Fill(menu.Items, item.Items);
            menu.Show(this, new Point(item.Bounds.Left, item.Bounds.Bottom));
        }
    }

    /// <summary>Builds WinForms menus from smart items; a menu click raises the item's Click.</summary>
    public static class SmartMenu
    {
        public static void Fill(ToolStripItemCollection target, SmartItemCollection items)
        {
            foreach (SmartItem item in items)
            {
                if (!item.Visible) continue;
                if (item.IsSeparator)
                {
                    target.Add(new ToolStripSeparator());
                    continue;
                }
                var menuItem = new ToolStripMenuItem(item.Text, item.Image) { Enabled = item.Enabled, Checked = item.IsChecked, ToolTipText = item.ToolTipText };
                SmartItem source = item;
                if (item.Items.Count > 0) Fill(menuItem.DropDownItems, item.Items);
                else menuItem.Click += (s, e) => source.ItemClicked(ClickSource.MouseOrKeyboard);
                target.Add(menuItem);
            }
        }

        /// <summary>Shows smart items as a popup menu at a point of a control.</summary>
        public static void Show(SmartItemCollection items, Control control, Point point)
        {
            var menu = new ContextMenuStrip();
            Fill(menu.Items, items);
            menu.Show(control, point);
        }
    }

    /// <summary>The items of a smart control or of an item.</summary>
    public class SmartItemCollection : IList
    {
        private readonly List<SmartItem> items = new List<SmartItem>();
        private readonly SmartControl ownerControl;
        private readonly SmartItem ownerItem;

        internal SmartItemCollection(SmartControl owner) { ownerControl = owner; }

        internal SmartItemCollection(SmartItem owner) { ownerItem = owner; }

        public int Count => items.Count;

        public SmartItem this[int index] => items[index];

        /// <summary>The item of a key, or null.</summary>
        public SmartItem this[string key] => items.FirstOrDefault(i => i.Key == key);

        public int Add(SmartItem item)
        {
            Insert(items.Count, item);
            return items.Count - 1;
        }

        public void AddRange(object[] newItems)
        {
            foreach (object item in newItems) Add((SmartItem)item);
        }

        /// <summary>Space kept around the items.</summary>
        public Padding Margins { get; set; } = new Padding(2);

        internal void Move(SmartItem item, int index)
        {
            if (!items.Remove(item)) return;
            items.Insert(Math.Max(0, Math.Min(index, items.Count)), item);
            Changed();
        }

        public void Insert(int index, SmartItem item)
        {
            if (item == null) return;
            item.parentControl = ownerControl;
            item.parentItem = ownerItem;
            item.Owner = this;
            items.Insert(Math.Min(index, items.Count), item);
            Changed();
            item.AddedToCollection();
        }

        public void Remove(SmartItem item)
        {
            if (!items.Remove(item)) return;
            Control hosted = item.HostedControl;
            hosted?.Parent?.Controls.Remove(hosted);
            item.parentControl = null;
            item.parentItem = null;
            item.Owner = null;
            Changed();
        }

        public void RemoveAt(int index) => Remove(items[index]);

        public void Clear()
        {
            foreach (SmartItem item in items.ToList()) Remove(item);
        }

        public bool Contains(SmartItem item) => items.Contains(item);

        public int IndexOf(SmartItem item) => items.IndexOf(item);

        /// <summary>The nearest item before the given one that is in the given state, or null.</summary>
        public SmartItem GetPreviousItem(SmartItem item, SmartItemState state)
        {
            for (int i = items.IndexOf(item) - 1; i >= 0; i--)
                if (InState(items[i], state)) return items[i];
            return null;
        }

        public SmartItem GetNextItem(SmartItem item, SmartItemState state)
        {
            int start = items.IndexOf(item);
            if (start < 0) return null;
            for (int i = start + 1; i < items.Count; i++)
                if (InState(items[i], state)) return items[i];
            return null;
        }

        private static bool InState(SmartItem item, SmartItemState state) =>
            state == SmartItemState.AnyState || (state == SmartItemState.Visible && item.Visible) || (state == SmartItemState.Enabled && item.Enabled);

        private void Changed()
        {
            (ownerControl ?? ownerItem?.ParentSmartControl)?.InvalidateItemLayout();
        }

        public IEnumerator GetEnumerator() => items.ToList().GetEnumerator();

        object IList.this[int index] { get => items[index]; set => throw new NotSupportedException(); }
        bool IList.IsReadOnly => false;
        bool IList.IsFixedSize => false;
        bool ICollection.IsSynchronized => false;
        object ICollection.SyncRoot => this;
        int IList.Add(object value) => Add((SmartItem)value);
        bool IList.Contains(object value) => items.Contains(value as SmartItem);
        int IList.IndexOf(object value) => items.IndexOf(value as SmartItem);
        void IList.Insert(int index, object value) => Insert(index, (SmartItem)value);
        void IList.Remove(object value) => Remove((SmartItem)value);
        void ICollection.CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);
    }
}
