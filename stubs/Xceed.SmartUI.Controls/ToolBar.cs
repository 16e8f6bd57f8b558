// Stand-in for Xceed.SmartUI.Controls (Xceed SmartUI for WinForms, commercial): the toolbar and its
// tools.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Xceed.SmartUI.Controls.ToolBar
{
    /// <summary>A row of tools.</summary>
    public class SmartToolBar : SmartControl
    {
        public SmartToolBar() { }

        public SmartToolBar(IContainer container) : base(container) { }
    }

    /// <summary>A button.</summary>
    public class Tool : SmartItem
    {
        public Tool() { }

        public Tool(string text) : base(text) { }

        public Tool(string text, Image image) : base(text, image) { }
    }

    /// <summary>A vertical line between tools.</summary>
    public class SeparatorTool : Tool
    {
        protected override Size CalculateSize(Graphics graphics, Font font, StringFormat format) => new Size(6, 20);

        protected override void PaintBackground(SmartItemPaintEventArgs e) { }

        protected override void PaintForeground(SmartItemPaintEventArgs e)
        {
            int x = e.Bounds.X + e.Bounds.Width / 2;
            e.Graphics.DrawLine(SystemPens.ControlDark, x, e.Bounds.Top + 2, x, e.Bounds.Bottom - 3);
        }

        internal override bool IsClickable => false;

        internal override bool IsSeparator => true;

        internal override void ItemClicked(ClickSource source) { }
    }

    /// <summary>A button that stays pressed while checked; a click toggles it.</summary>
    public class CheckTool : Tool
    {
        private bool isChecked;

        public CheckTool() { }

        public CheckTool(string text) : base(text) { }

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
            Checked = !Checked;
            base.ItemClicked(source);
        }

        protected override void PaintBackground(SmartItemPaintEventArgs e)
        {
            base.PaintBackground(e);
            if (!isChecked) return;
            e.Graphics.FillRectangle(SystemBrushes.ControlLightLight, e.Bounds);
            e.Graphics.DrawRectangle(SystemPens.ControlDarkDark, e.Bounds.X, e.Bounds.Y, e.Bounds.Width - 1, e.Bounds.Height - 1);
        }
    }

    /// <summary>Text that cannot be clicked.</summary>
    public class LabelTool : Tool
    {
        public LabelTool() { }

        public LabelTool(string text) : base(text) { }

        internal override bool IsClickable => false;
    }

    /// <summary>A button whose click drops its sub-items down as a menu.</summary>
    public class MenuTool : Tool
    {
        public MenuTool() { }

        public MenuTool(string text) : base(text) { }

        internal override bool HasDropDownArrow => true;

        internal override bool DropsDownOnClick => true;
    }

    /// <summary>A button with a drop-down arrow: the button part acts, the arrow shows the sub-items.</summary>
    public class MixedTool : Tool
    {
        public MixedTool() { }

        public MixedTool(string text) : base(text) { }

        internal override bool HasDropDownArrow => true;
    }

    /// <summary>A text box in the toolbar; the text typed is the tool's Text.</summary>
    public partial class TextBoxTool : Tool
    {
        private readonly TextBox textBox = new TextBox();

        public TextBoxTool()
        {
            textBox.TextChanged += (s, e) => { if (base.Text != textBox.Text) base.Text = textBox.Text; };
            textBox.KeyDown += (s, e) => OnKeyDown(e);
        }

        public TextBoxTool(string text) : this()
        {
            Text = text;
        }

        public override string Text
        {
            get => textBox.Text;
            set
            {
                textBox.Text = value ?? string.Empty;
                base.Text = textBox.Text;
            }
        }

        public TextBox TextBox => textBox;

        /// <summary>The text box the tool shows.</summary>
        public TextBox VirtualTextBox => textBox;

        public bool Focused => textBox.Focused;

        public event KeyEventHandler KeyDown;

        protected virtual void OnKeyDown(KeyEventArgs e) => KeyDown?.Invoke(this, e);

        public int TextBoxWidth { get; set; } = 120;

        protected override Size CalculateSize(Graphics graphics, Font font, StringFormat format) =>
            new Size(FixedWidth > 0 ? FixedWidth : TextBoxWidth + 4, Math.Max(20, textBox.PreferredHeight + 2));

        protected override void PaintForeground(SmartItemPaintEventArgs e) { }

        internal override Control HostedControl => textBox;

        internal override Rectangle HostedBounds(Rectangle bounds) =>
            new Rectangle(bounds.X + 2, bounds.Y + (bounds.Height - textBox.PreferredHeight) / 2, Math.Max(10, bounds.Width - 4), textBox.PreferredHeight);

        internal override bool IsClickable => false;
    }

    /// <summary>A drop-down list in the toolbar; its sub-items are the choices.</summary>
    public class ComboBoxTool : Tool
    {
        private readonly ComboBox comboBox = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };

        public ComboBoxTool()
        {
            comboBox.DropDown += (s, e) => FillChoices();
            comboBox.SelectedIndexChanged += (s, e) =>
            {
                SmartItem item = comboBox.SelectedItem as SmartItem;
                if (item == null) return;
                base.Text = item.Text;
                OnSelectedItemChanged(EventArgs.Empty);
                item.PerformClick();
            };
        }

        private void FillChoices()
        {
            comboBox.BeginUpdate();
            comboBox.Items.Clear();
            comboBox.DisplayMember = "Text";
            foreach (SmartItem item in Items)
                if (item.Visible) comboBox.Items.Add(item);
            comboBox.EndUpdate();
        }

        public SmartItem SelectedItem
        {
            get => comboBox.SelectedItem as SmartItem;
            set
            {
                FillChoices();
                comboBox.SelectedItem = value;
            }
        }

        public int SelectedIndex
        {
            get => SelectedItem == null ? -1 : Items.IndexOf(SelectedItem);
            set => SelectedItem = value >= 0 && value < Items.Count ? Items[value] : null;
        }

        public event EventHandler SelectedItemChanged;

        protected virtual void OnSelectedItemChanged(EventArgs e) => SelectedItemChanged?.Invoke(this, e);

        public int ComboBoxWidth { get; set; } = 150;

        protected override Size CalculateSize(Graphics graphics, Font font, StringFormat format) =>
            new Size(FixedWidth > 0 ? FixedWidth : ComboBoxWidth + 4, Math.Max(20, comboBox.PreferredHeight + 2));

        protected override void PaintForeground(SmartItemPaintEventArgs e) { }

        internal override Control HostedControl => comboBox;

        internal override Rectangle HostedBounds(Rectangle bounds) =>
            new Rectangle(bounds.X + 2, bounds.Y + (bounds.Height - comboBox.PreferredHeight) / 2, Math.Max(10, bounds.Width - 4), comboBox.PreferredHeight);

        internal override bool IsClickable => false;
    }
}
