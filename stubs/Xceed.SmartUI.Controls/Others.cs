// Stand-in for Xceed.SmartUI.Controls (Xceed SmartUI for WinForms, commercial): menus, status bar,
// task pane and checked list.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Xceed.SmartUI.Controls.MenuBar
{
    /// <summary>A menu bar: its items drop their sub-items down.</summary>
    public class SmartMenuBar : SmartControl
    {
        public SmartMenuBar() { }

        public SmartMenuBar(IContainer container) : base(container) { }
    }

    /// <summary>A menu shown at a point on request.</summary>
    public class SmartPopupMenu : Component
    {
        public SmartPopupMenu()
        {
            Items = new SmartItemCollection(new SmartItem());
        }

        public SmartPopupMenu(IContainer container) : this()
        {
            container?.Add(this);
        }

        public SmartItemCollection Items { get; }

        public void Show(Control control, Point point) => SmartMenu.Show(Items, control, point);
    }

    /// <summary>An entry of a menu.</summary>
    public class MenuItem : SmartItem
    {
        public MenuItem() { }

        public MenuItem(string text) : base(text) { }

        public MenuItem(string text, Image image) : base(text, image) { }

        internal override bool HasDropDownArrow => true;

        internal override bool DropsDownOnClick => true;
    }

    /// <summary>A menu entry with a check mark; a click toggles it.</summary>
    public class CheckMenuItem : MenuItem
    {
        private bool isChecked;

        public CheckMenuItem() { }

        public CheckMenuItem(string text) : base(text) { }

        public bool Checked
        {
            get => isChecked;
            set
            {
                isChecked = value;
                Invalidate();
            }
        }

        /// <summary>Items of one group: checking one unchecks the others.</summary>
        public bool Grouped { get; set; }

        internal override bool IsChecked => isChecked;

        internal override void ItemClicked(ClickSource source)
        {
            if (Grouped)
            {
                var siblings = ParentItem?.Items ?? ParentSmartControl?.Items;
                if (siblings != null)
                    foreach (CheckMenuItem other in siblings.OfType<CheckMenuItem>().Where(i => i.Grouped)) other.isChecked = false;
                Checked = true;
            }
            else Checked = !Checked;
            base.ItemClicked(source);
        }
    }

    /// <summary>A line between menu entries.</summary>
    public class SeparatorMenuItem : MenuItem
    {
        internal override bool IsSeparator => true;
    }
}

namespace Xceed.SmartUI.Controls.StatusBar
{
    /// <summary>A status bar: a row of panels at the bottom of a window.</summary>
    public class SmartStatusBar : SmartControl
    {
        public SmartStatusBar()
        {
            Dock = DockStyle.Bottom;
            Height = 24;
        }

        public SmartStatusBar(IContainer container) : this()
        {
            container?.Add(this);
        }
    }

    /// <summary>A status bar panel showing text and an image.</summary>
    public class Panel : SmartItem
    {
        public Panel() { }

        public Panel(string text) : base(text) { }

        internal override bool IsClickable => false;
    }

    /// <summary>A panel that takes the space the other panels leave.</summary>
    public class SpringPanel : Panel
    {
        public SpringPanel()
        {
            FitWidthToLayout = true;
        }

        public SpringPanel(string text) : base(text)
        {
            FitWidthToLayout = true;
        }
    }
}

namespace Xceed.SmartUI.Controls.ExplorerTaskPane
{
    /// <summary>A column of groups of tasks.</summary>
    public class SmartExplorerTaskPane : SmartControl
    {
        public SmartExplorerTaskPane()
        {
            BackColor = SystemColors.Window;
        }

        public SmartExplorerTaskPane(IContainer container) : this()
        {
            container?.Add(this);
        }

        protected override bool Vertical => true;

        /// <summary>Groups show their title, then their tasks one under the other unless collapsed.</summary>
        protected override void LayoutItems(Graphics graphics)
        {
            Rectangle area = DisplayRectangle;
            area.Inflate(-MarginWidth, -4);
            int y = area.Y;
            foreach (SmartItem item in Items)
            {
                if (!item.Visible) continue;
                Size size = item.Measure(graphics);
                item.Bounds = new Rectangle(area.X, y, area.Width, size.Height);
                y += size.Height + 2;
                if (item is Group group && !group.Collapsed)
                    foreach (SmartItem task in group.Items)
                    {
                        if (!task.Visible) continue;
                        Size taskSize = task.Measure(graphics);
                        task.Bounds = new Rectangle(area.X + 12, y, area.Width - 12, taskSize.Height);
                        y += taskSize.Height + 1;
                    }
                y += GroupSpacing;
            }
        }

        /// <summary>Space between the groups.</summary>
        public int GroupSpacing { get; set; } = 6;

        /// <summary>Space at the left and right of the groups.</summary>
        public int MarginWidth { get; set; } = 4;

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            foreach (Group group in Items.OfType<Group>())
            {
                if (!group.Visible || group.Collapsed || group.Items.Count == 0) continue;
                Rectangle area = Rectangle.Union(group.Items[0].Bounds, group.Items[group.Items.Count - 1].Bounds);
                group.PaintTasksBackground(new SmartPaintEventArgs(e.Graphics, area, group));
                foreach (SmartItem task in group.Items)
                    if (task.Visible) task.PaintItem(e.Graphics);
            }
        }

        internal override SmartItem ItemAt(Point point)
        {
            foreach (SmartItem item in Items)
            {
                if (!item.Visible) continue;
                if (item.Bounds.Contains(point)) return item;
                if (item is Group group && !group.Collapsed)
                    foreach (SmartItem task in group.Items)
                        if (task.Visible && task.Bounds.Contains(point)) return task;
            }
            return null;
        }
    }

    /// <summary>A titled group of tasks; a click on the title opens or closes it.</summary>
    public class Group : SmartItem
    {
        private bool collapsed;

        public Group() { }

        public Group(string text) : base(text) { }

        public bool Collapsed
        {
            get => collapsed;
            set
            {
                collapsed = value;
                InvalidateLayout();
            }
        }

        public bool Expanded
        {
            get => !Collapsed;
            set => Collapsed = !value;
        }

        internal override void ItemClicked(ClickSource source)
        {
            Collapsed = !Collapsed;
            base.ItemClicked(source);
        }

        protected override void PaintBackground(SmartItemPaintEventArgs e)
        {
            e.Graphics.FillRectangle(SystemBrushes.Control, e.Bounds);
        }

        /// <summary>Paints behind the group's tasks.</summary>
        protected virtual void PaintItemsBackground(SmartPaintEventArgs e) { }

        internal void PaintTasksBackground(SmartPaintEventArgs e) => PaintItemsBackground(e);

        protected override void PaintForeground(SmartItemPaintEventArgs e)
        {
            using (var bold = new Font(Font, FontStyle.Bold))
            using (var brush = new SolidBrush(ForeColor))
            using (var format = new StringFormat { LineAlignment = StringAlignment.Center })
                e.Graphics.DrawString(Text, bold, brush, new Rectangle(e.Bounds.X + 4, e.Bounds.Y, e.Bounds.Width - 20, e.Bounds.Height), format);
            var glyph = new Rectangle(e.Bounds.Right - 14, e.Bounds.Y + e.Bounds.Height / 2 - 4, 8, 8);
            e.SmartPaint.DrawThemePart(collapsed ? UIStyle.ThemePart.ExplorerBarFolderCollapsedNew : UIStyle.ThemePart.None, glyph);
        }
    }

    /// <summary>A task: a link-like entry of a group.</summary>
    public class Task : SmartItem
    {
        public Task() { }

        public Task(string text) : base(text) { }

        public Task(string text, Image image) : base(text, image) { }
    }
}

namespace Xceed.SmartUI.Controls.CheckedListBox
{
    /// <summary>A list of items with check boxes.</summary>
    public class SmartCheckedListBox : SmartControl
    {
        public SmartCheckedListBox()
        {
            BackColor = SystemColors.Window;
        }

        public SmartCheckedListBox(IContainer container) : this()
        {
            container?.Add(this);
        }

        protected override bool Vertical => true;

        private SmartItem selectedItem;

        /// <summary>The item last clicked; it is drawn highlighted.</summary>
        public SmartItem SelectedItem
        {
            get => selectedItem;
            set
            {
                if (selectedItem == value) return;
                selectedItem = value;
                Invalidate();
                SelectedItemChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public event EventHandler SelectedItemChanged;
    }

    /// <summary>An entry of a checked list; a click on the box toggles it, a click on the text selects it.</summary>
    public class CheckedListBoxItem : SmartItem
    {
        private bool isChecked;

        public CheckedListBoxItem() { }

        public CheckedListBoxItem(string text) : base(text) { }

        public CheckedListBoxItem(string text, bool isChecked) : base(text)
        {
            this.isChecked = isChecked;
        }

        public bool Checked
        {
            get => isChecked;
            set
            {
                isChecked = value;
                Invalidate();
            }
        }

        internal override bool IsChecked => isChecked;

        internal override void ItemClicked(ClickSource source)
        {
            var list = ParentSmartControl as SmartCheckedListBox;
            if (list != null && CanBeSelected) list.SelectedItem = this;
            if (source != ClickSource.MouseOrKeyboard || list == null || Cursor.Position.X - list.PointToScreen(Bounds.Location).X < 20) Checked = !Checked;
            base.ItemClicked(source);
        }

        protected override void PaintBackground(SmartItemPaintEventArgs e)
        {
            if ((ParentSmartControl as SmartCheckedListBox)?.SelectedItem == this)
                e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds);
        }

        protected override Size CalculateSize(Graphics graphics, Font font, StringFormat format)
        {
            Size size = base.CalculateSize(graphics, font, format);
            return new Size(size.Width + 18, size.Height);
        }

        protected override void PaintForeground(SmartItemPaintEventArgs e)
        {
            var box = new Rectangle(e.Bounds.X + 2, e.Bounds.Y + (e.Bounds.Height - 13) / 2, 13, 13);
            ControlPaint.DrawCheckBox(e.Graphics, box, (isChecked ? ButtonState.Checked : ButtonState.Normal) | ButtonState.Flat);
            bool selected = (ParentSmartControl as SmartCheckedListBox)?.SelectedItem == this;
            using (var brush = new SolidBrush(!Enabled ? SystemColors.GrayText : selected ? SystemColors.HighlightText : ForeColor))
            using (var format = new StringFormat { LineAlignment = StringAlignment.Center, FormatFlags = StringFormatFlags.NoWrap })
                e.Graphics.DrawString(Text, Font, brush, new Rectangle(box.Right + 4, e.Bounds.Y, Math.Max(0, e.Bounds.Right - box.Right - 4), e.Bounds.Height), format);
        }
    }
}
