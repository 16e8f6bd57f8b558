/*
 * Drives one shared drop-down of suggestions for any number of attached text boxes. Clicking a
 * box, or pressing Up or Down in it, opens the list beneath that box, and choosing an entry writes
 * that entry's value into the box. Each entry shows a display name and carries the inserted value
 * in its Tag. The activeTextBox field ties the open list to its box: ShowDropDown sets it and
 * HideDropDown clears it, and handlers use it to decide which box a choice targets. The list never
 * closes on its own, so every way of dismissing it is wired through text box and form events.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace App.Core2
{
    public class SuggestionBox : IDisposable
    {
        private List<TextBox> textBoxes = new List<TextBox>();
        private TextBox activeTextBox;
        private ToolStripDropDown dropDown;

        public SuggestionBox()
        {
            this.dropDown = new ToolStripDropDown();
            // With AutoClose off, the drop-down does not close by itself. Escape, leaving the box,
            // clicking or deactivating the form, and picking an item each close it explicitly.
            this.dropDown.AutoClose = false;
        }

        public SuggestionBox(Dictionary<string, string> items)
          : this()
        {
            // A null dictionary gives an empty list. Entries are added in enumeration order, the
            // key as display text and the value as inserted text.
            if (items == null)
                return;
            foreach (KeyValuePair<string, string> keyValuePair in items)
                this.AddItem(keyValuePair.Key, keyValuePair.Value);
        }

        public void Attach(TextBox tb)
        {
            if (tb == null || tb.Disposing || tb.IsDisposed)
                return;
            this.textBoxes.Add(tb);
            tb.KeyDown += new KeyEventHandler(this.OnTextBoxKeyDown);
            tb.Leave += new EventHandler(this.OnTextBoxLeave);
            tb.Click += new EventHandler(this.OnTextBoxClick);
            // Disabling a box or making it read-only is handled like leaving it, so the list
            // closes if it was showing under that box.
            tb.EnabledChanged += new EventHandler(this.OnTextBoxLeave);
            tb.ReadOnlyChanged += new EventHandler(this.OnTextBoxLeave);
            // Form hooks are added only if the box already sits on a form; a box attached earlier
            // gets no form handlers. Each further box on the same form subscribes the form
            // handlers again.
            if (!(tb.TopLevelControl is Form topLevelControl) || topLevelControl.Disposing || topLevelControl.IsDisposed)
                return;
            topLevelControl.Click += new EventHandler(this.OnFormClick);
            topLevelControl.Deactivate += new EventHandler(this.OnFormDeactivate);
            topLevelControl.Resize += new EventHandler(this.OnFormResize);
            topLevelControl.Move += new EventHandler(this.OnFormMove);
        }

        public void Detach(TextBox tb)
        {
            if (tb == null)
                return;
            // The box is dropped from the list even when disposed, but then its handlers are not
            // removed.
            this.textBoxes.Remove(tb);
            if (tb.Disposing || tb.IsDisposed)
                return;
            tb.KeyDown -= new KeyEventHandler(this.OnTextBoxKeyDown);
            tb.Leave -= new EventHandler(this.OnTextBoxLeave);
            tb.Click -= new EventHandler(this.OnTextBoxClick);
            tb.EnabledChanged -= new EventHandler(this.OnTextBoxLeave);
            tb.ReadOnlyChanged -= new EventHandler(this.OnTextBoxLeave);
            if (!(tb.TopLevelControl is Form topLevelControl) || topLevelControl.Disposing || topLevelControl.IsDisposed)
                return;
            topLevelControl.Click -= new EventHandler(this.OnFormClick);
            topLevelControl.Deactivate -= new EventHandler(this.OnFormDeactivate);
            topLevelControl.Resize -= new EventHandler(this.OnFormResize);
            topLevelControl.Move -= new EventHandler(this.OnFormMove);
        }

        public void AddItem(string name, string value)
        {
            ToolStripMenuItem toolStripMenuItem = new ToolStripMenuItem();
            toolStripMenuItem.Text = name;
            toolStripMenuItem.Tag = value;
            toolStripMenuItem.Click += new EventHandler(this.OnItemClick);
            this.dropDown.Items.Add((ToolStripItem)toolStripMenuItem);
        }

        public void RemoveItem(ToolStripMenuItem item)
        {
            this.dropDown.Items.Remove((ToolStripItem)item);
        }

        public ToolStripItem FindByText(string name)
        {
            foreach (ToolStripItem item in this.dropDown.Items)
            {
                if (item.Text == name)
                    return item;
            }
            return (ToolStripItem)null;
        }

        public ToolStripItem FindByTag(string value)
        {
            foreach (ToolStripItem item in this.dropDown.Items)
            {
                // Compares the Tag's string form, so entries made by AddItem are found by their
                // inserted value.
                if (item.Tag != null && item.Tag.ToString() == value)
                    return item;
            }
            return (ToolStripItem)null;
        }

        public void Dispose()
        {
            if (this.textBoxes == null)
                return;
            // Walks backwards because Detach removes each box from this same list; the null
            // assignment below makes a second Dispose return at once.
            for (int index = this.textBoxes.Count - 1; index >= 0; --index)
                this.Detach(this.textBoxes[index]);
            this.textBoxes = (List<TextBox>)null;
        }

        private void OnTextBoxKeyDown(object sender, KeyEventArgs e)
        {
            TextBox textBox = sender as TextBox;
            if (textBox == null || textBox.ReadOnly || !textBox.Enabled)
                return;
            // Up and Down open the list first, so one keystroke on a closed list both opens it and
            // moves the highlight.
            if (e.KeyCode == Keys.Down)
            {
                this.ShowDropDown(textBox);
                this.SelectNext();
            }
            else if (e.KeyCode == Keys.Up)
            {
                this.ShowDropDown(textBox);
                this.SelectPrevious();
            }
            else if (e.KeyCode == Keys.Return)
                this.AcceptSelection(textBox);
            else
            {
                if (e.KeyCode != Keys.Escape)
                    return;
                this.HideDropDown();
            }
        }

        private void OnTextBoxClick(object sender, EventArgs e)
        {
            TextBox textBox = sender as TextBox;
            if (textBox == null || textBox.ReadOnly || !textBox.Enabled)
                return;
            if (!this.dropDown.Visible)
                this.ShowDropDown(textBox);
            else
                this.HideDropDown();
        }

        private void OnTextBoxLeave(object sender, EventArgs e)
        {
            TextBox textBox = sender as TextBox;
            // Only the box the list is showing under closes it; leaving any other attached box
            // leaves the list alone.
            if (textBox == null || (object)this.activeTextBox != (object)textBox)
                return;
            this.HideDropDown();
        }

        private void OnItemClick(object sender, EventArgs e)
        {
            ToolStripItem item = sender as ToolStripItem;
            if (item == null || this.activeTextBox == null || (this.activeTextBox.ReadOnly || !this.activeTextBox.Enabled))
                return;
            // Inserts the entry's Tag when present and falls back to its display text.
            this.SetText(this.activeTextBox, item.Tag != null ? item.Tag.ToString() : item.Text);
            this.HideDropDown();
        }

        private void OnFormMove(object sender, EventArgs e)
        {
            // Showing again recomputes the position from the box, which keeps the list under it
            // after the form moves. With no active box, ShowDropDown returns at once.
            this.ShowDropDown(this.activeTextBox);
        }

        private void OnFormResize(object sender, EventArgs e)
        {
            this.ShowDropDown(this.activeTextBox);
        }

        private void OnFormDeactivate(object sender, EventArgs e)
        {
            this.HideDropDown();
        }

        private void OnFormClick(object sender, EventArgs e)
        {
            this.HideDropDown();
        }

        private void ShowDropDown(TextBox textBox)
        {
            // An empty list is never shown, and read-only or disabled boxes never open it.
            if (textBox == null || textBox.ReadOnly || (!textBox.Enabled || this.dropDown.Items.Count == 0))
                return;
            // Set before Show so item clicks and leave events know which box the list belongs to.
            this.activeTextBox = textBox;
            // The offset (0, box height) places the list's top-left corner at the box's
            // bottom-left corner.
            this.dropDown.Show((Control)textBox, new Point(0, textBox.Height));
        }

        private void HideDropDown()
        {
            this.activeTextBox = (TextBox)null;
            this.dropDown.Close();
        }

        private void SelectNext()
        {
            if (this.dropDown.Items.Count == 0)
                return;
            for (int index = 0; index < this.dropDown.Items.Count; ++index)
            {
                if (this.dropDown.Items[index].Selected)
                {
                    // Wraps around: with three entries and the third highlighted, the first is
                    // selected next. With none highlighted, the loop finds nothing and the first
                    // is selected.
                    if (index + 1 < this.dropDown.Items.Count)
                        this.dropDown.Items[index + 1].Select();
                    else
                        this.dropDown.Items[0].Select();
                    return;
                }
            }
            this.dropDown.Items[0].Select();
        }

        private void SelectPrevious()
        {
            if (this.dropDown.Items.Count == 0)
                return;
            for (int index = 0; index < this.dropDown.Items.Count; ++index)
            {
                if (this.dropDown.Items[index].Selected)
                {
                    // Wraps from the first entry to the last. Unlike SelectNext, nothing is
                    // selected when no entry is highlighted yet.
                    if (index > 0)
                        this.dropDown.Items[index - 1].Select();
                    else
                        this.dropDown.Items[this.dropDown.Items.Count - 1].Select();
                    break;
                }
            }
        }

        private void AcceptSelection(TextBox textBox)
        {
            if (this.dropDown.Items.Count == 0)
                return;
            // Uses the highlighted entry if there is one; with none, Enter only closes the list
            // and the text is unchanged.
            for (int index = 0; index < this.dropDown.Items.Count; ++index)
            {
                if (this.dropDown.Items[index].Selected)
                {
                    ToolStripItem item = this.dropDown.Items[index];
                    this.SetText(textBox, item.Tag != null ? item.Tag.ToString() : item.Text);
                    break;
                }
            }
            // Closes the drop-down directly rather than through HideDropDown, so activeTextBox
            // stays set to this box and a later form move or resize shows the list again.
            this.dropDown.Close();
        }

        private void SetText(TextBox textBox, string value)
        {
            textBox.Text = value;
            // Puts the caret after the inserted text with nothing selected.
            textBox.SelectionStart = value.Length;
            textBox.SelectionLength = 0;
        }
    }
}
