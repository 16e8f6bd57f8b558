using System.Collections.Generic;
using System.Windows.Forms;

namespace OBVEVO.Common.CS.UI.Controls
{
	/// <summary>
	/// A shared drop-down of suggestions that can be attached to several text boxes; one menu
	/// instance serves all of them.
	/// </summary>
	public class AutocompleteMenu : global::System.IDisposable
	{
		/// <summary>
		/// The text box the menu is currently shown for; only ShowMenu sets it and CloseMenu clears
		/// it.
		/// </summary>
		private TextBox _currentTextBox;
		private List<TextBox> _textBoxes = new List<TextBox>();
		ToolStripDropDown _dropDown = new ToolStripDropDown();

		/// <summary>
		/// <see cref="AutocompleteMenu"/> class constructor.
		/// </summary>
		public AutocompleteMenu()
		{
			// Automatic closing is off because the text box must keep focus while arrows move the
			// selection; closing is done by the handlers below.
			_dropDown.AutoClose = false;
		}

		/// <summary>
		/// <see cref="AutocompleteMenu"/> class constructor.
		/// </summary>
		/// <param name="menuItems">Autocomplete menu items and menu items text.</param>
		public AutocompleteMenu(Dictionary<string, string> menuItems)
			: this()
		{
			if(menuItems != null)
				foreach(KeyValuePair<string, string> keyValue in menuItems)
					AddMenuItem(keyValue.Key, keyValue.Value);
		}

		/// <summary>
		/// Attach to a <see cref="TextBox"/> for autocomplete functionality.
		/// </summary>
		/// <param name="textBox">The <see cref="TextBox"/> object that will attach to use autocomplete functionality.</param>
		public void AttachTextBox(TextBox textBox)
		{
			// check if the parameter is not null and the textbox in a valid state
			if(textBox == null)
				return;
			// A disposed or disposing text box is not added, so it never gets handlers.
			if(textBox.Disposing || textBox.IsDisposed)
				return;

			// add to the internal autocomplete textbox list
			_textBoxes.Add(textBox);

			// register the text box events
			textBox.KeyDown += new System.Windows.Forms.KeyEventHandler(textBox_KeyDown);
			// Leave, disabling and switching to read-only all close the menu, but only if it is
			// open for this text box.
			textBox.Leave += new global::System.EventHandler(CloseMenuIfCurrentTextBoxNotActive);
			textBox.Click += new global::System.EventHandler(textBox_Click);
			textBox.EnabledChanged += new global::System.EventHandler(CloseMenuIfCurrentTextBoxNotActive);
			textBox.ReadOnlyChanged += new global::System.EventHandler(CloseMenuIfCurrentTextBoxNotActive);

			// check if the TextBox belongs to the form, if it is not then exit
			Form form = textBox.TopLevelControl as Form;
			// Form handlers are hooked only when the text box is already on a form; a box attached
			// before being placed on one gets no form events.
			if(form == null)
				return;
			if (form.Disposing || form.IsDisposed)
				return;

			// register the form events
			form.Click += new System.EventHandler(Form_Click);
			form.Deactivate += new System.EventHandler(Form_Deactivate);
			form.Resize += new System.EventHandler(Form_Resize);
			form.Move += new System.EventHandler(Form_Move);
		}

		/// <summary>
		/// Detach from <see cref="TextBox"/> for autocomplete functionality.
		/// </summary>
		/// <param name="textBox">The <see cref="TextBox"/> object that will detach to use autocomplete functionality.</param>
		public void DeattachTextBox(TextBox textBox)
		{
			// check if the parameter is not null then remove from the textbox list
			if(textBox == null)
				return;
			// The box is removed from the list even if disposed, so Dispose can finish without
			// touching it.
			_textBoxes.Remove(textBox);

			// check if the textbox in a valid state
			if(textBox.Disposing || textBox.IsDisposed)
				return;

			// deregister the text box events
			textBox.KeyDown -= new System.Windows.Forms.KeyEventHandler(textBox_KeyDown);
			textBox.Leave -= new global::System.EventHandler(CloseMenuIfCurrentTextBoxNotActive);
			textBox.Click -= new global::System.EventHandler(textBox_Click);
			textBox.EnabledChanged -= new global::System.EventHandler(CloseMenuIfCurrentTextBoxNotActive);
			textBox.ReadOnlyChanged -= new global::System.EventHandler(CloseMenuIfCurrentTextBoxNotActive);

			// check if the TextBox belongs to the form, if it is not then exit
			Form form = textBox.TopLevelControl as Form;
			if(form == null)
				return;
			if (form.Disposing || form.IsDisposed)
				return;

			// deregister the form events
			form.Click -= new System.EventHandler(Form_Click);
			form.Deactivate -= new System.EventHandler(Form_Deactivate);
			form.Resize -= new System.EventHandler(Form_Resize);
			form.Move -= new System.EventHandler(Form_Move);
		}

		/// <summary>
		/// Add the item to autocomplete menu.
		/// </summary>
		/// <param name="displayText">The autocomplete menu display text.</param>
		/// <param name="valueText">The value to be assign to the <see cref="TextBox"/> when autocomplete menu item was clicked.</param>
		public void AddMenuItem(string displayText, string valueText)
		{
			ToolStripMenuItem menuItem = new ToolStripMenuItem()
			{
				Text = displayText,
				Tag = valueText
			};

			// register the menu item click event
			menuItem.Click += new System.EventHandler(ClickMenuItem);

			// add this to the autocomplete menu dropdwon
			_dropDown.Items.Add(menuItem);
		}

		/// <summary>
		/// Remove the item from autocomplete menu.
		/// </summary>
		/// <param name="menuItem">The autocomplete menu display text.</param>
		public void RemoveMenuItem(ToolStripMenuItem menuItem)
		{
			// remove this from the autocomplete menu dropdwon
			_dropDown.Items.Remove(menuItem);
		}

		/// <summary>
		/// Find the menu item by <see cref="ToolStripItem"/> display text.
		/// </summary>
		/// <param name="displayText">The display text.</param>
		/// <returns></returns>
		public ToolStripItem GetItemByDisplayText(string displayText)
		{
			foreach(ToolStripItem item in _dropDown.Items)
				if(item.Text == displayText)
					return item;
			return null;
		}

		/// <summary>
		/// Find the menu item by <see cref="ToolStripItem"/> value text.
		/// </summary>
		/// <param name="valueText">The value text.</param>
		/// <returns></returns>
		public ToolStripItem GetItemByValueText(string valueText)
		{
			foreach(ToolStripItem item in _dropDown.Items)
				if(item.Tag != null && item.Tag.ToString() == valueText)
					return item;
			return null;
		}

		/// <summary>
		/// Dispose this autocomplete menu.
		/// </summary>
		public void Dispose()
		{
			// Dispose is safe to call twice: the list is null after the first call.
			if(_textBoxes != null)
			{
				// detach from textboxes collection
				for(int i = _textBoxes.Count - 1; i >= 0; i--)
					DeattachTextBox(_textBoxes[i]);

				_textBoxes = null;
			}
		}

		#region RERGISTERED EVENTS

		private void textBox_KeyDown(object sender, KeyEventArgs e)
		{
			// check if the sender is a valid textbox
			TextBox textBox = sender as TextBox;
			if(textBox == null)
				return;

			// check if the textbox is in readonly mode or disabled
			if(textBox.ReadOnly || !textBox.Enabled)
				return;

			// check if the down arrow key pressed, this is a highlight selection
			if(e.KeyCode == Keys.Down)
			{
				//show the autocomplete menu
				ShowMenu(textBox);
				// The first Down press shows the menu and selects the first item; later presses
				// move down with wrap-around.
				SelectNextMenuItem();
			}

			// check if the up arrow key pressed, this is a highlight selection
			else if(e.KeyCode == Keys.Up)
			{
				//show the autocomplete menu
				ShowMenu(textBox);
				SelectPreviousMenuItem();
			}

			// check if the enter key pressed, assigns the menu item value to textbox
			else if(e.KeyCode == Keys.Return)
			{
				// Enter applies the highlighted item; with none highlighted it only closes the
				// menu.
				ChangeToSelectedItemValue(textBox);
			}

			// check if the escape key pressed, closes the autocomplete menu
			else if(e.KeyCode == Keys.Escape)
			{
				CloseMenu();
			}
		}

		private void textBox_Click(object sender, System.EventArgs e)
		{
			// check if the sender is a valid textbox
			TextBox textBox = sender as TextBox;
			if(textBox == null)
				return;

			// check if the textbox is in readonly mode or disabled
			if(textBox.ReadOnly || !textBox.Enabled)
				return;

			// opens or closes the autocomplete menu
			if(!_dropDown.Visible)
				ShowMenu(textBox);
			else
				CloseMenu();
		}

		private void CloseMenuIfCurrentTextBoxNotActive(object sender, System.EventArgs e)
		{
			// check if the sender is a valid textbox
			TextBox textBox = sender as TextBox;
			if(textBox == null)
				return;

			//close the autocomplete menu
			if(_currentTextBox == textBox)
				CloseMenu();
		}

		private void ClickMenuItem(object sender, System.EventArgs e)
		{
			// check if the sender is a valid menu item
			ToolStripItem toolStripMenuItem = sender as ToolStripItem;
			if(toolStripMenuItem == null)
				return;

			// assign the value to the current textbox and close autocomplete menu
			if(_currentTextBox != null && !_currentTextBox.ReadOnly && _currentTextBox.Enabled)
			{
				// The item's value in Tag is preferred, and its display text is used when no value
				// was given.
				ChangeTextBoxValue(
					_currentTextBox,
					toolStripMenuItem.Tag != null ?
						toolStripMenuItem.Tag.ToString() :
						toolStripMenuItem.Text
				);

				CloseMenu();
			}
		}

		private void Form_Move(object sender, System.EventArgs e)
		{
			// Move and resize re-show the menu under the text box to keep it attached; when no
			// menu is open ShowMenu returns at once on null.
			ShowMenu(_currentTextBox);
		}

		private void Form_Resize(object sender, System.EventArgs e)
		{
			ShowMenu(_currentTextBox);
		}

		private void Form_Deactivate(object sender, System.EventArgs e)
		{
			CloseMenu();
		}

		private void Form_Click(object sender, System.EventArgs e)
		{
			CloseMenu();
		}

		#endregion

		/// <summary>
		/// Shows autocomplete menu for the given textbox.
		/// </summary>
		/// <param name="textBox">The textbox to show the autocomplete menu.</param>
		private void ShowMenu(TextBox textBox)
		{
			if(textBox == null)
				return;
			if(textBox.ReadOnly || !textBox.Enabled)
				return;
			// An empty menu is never shown, so later code can rely on at least one item existing.
			if(_dropDown.Items.Count == 0)
				return;

			// set the current textbox to be used as reference and calculate point of menu placement
			_currentTextBox = textBox;
			// Placed directly below the text box, one box height down from its top-left corner.
			_dropDown.Show(textBox, new System.Drawing.Point(0, textBox.Height));
		}

		/// <summary>
		/// Close autocomplete menu.
		/// </summary>
		private void CloseMenu()
		{
			// set the current textbox to null
			_currentTextBox = null;

			// close the auto complete menu
			_dropDown.Close();
		}

		/// <summary>
		/// Select the next menu item.
		/// </summary>
		private void SelectNextMenuItem()
		{
			if(_dropDown.Items.Count == 0)
				return;

			for(int i = 0; i < _dropDown.Items.Count; i++)
			{
				if(_dropDown.Items[i].Selected)
				{
					// Wraps around: with 4 items, Down from index 3 selects index 0.
					if(i + 1 < _dropDown.Items.Count)
						_dropDown.Items[i + 1].Select();
					else
						_dropDown.Items[0].Select();

					return;
				}
			}

			// if no menu item selected
			_dropDown.Items[0].Select();
		}

		/// <summary>
		/// Select the previous menu item.
		/// </summary>
		private void SelectPreviousMenuItem()
		{
			if(_dropDown.Items.Count == 0)
				return;

			for(int i = 0; i < _dropDown.Items.Count; i++)
			{
				if(_dropDown.Items[i].Selected)
				{
					// Wraps around: Up from index 0 selects the last item; with nothing selected
					// Up selects nothing.
					if(i > 0)
						_dropDown.Items[i - 1].Select();
					else
						_dropDown.Items[_dropDown.Items.Count - 1].Select();

					break;
				}
			}
		}

		/// <summary>
		/// Change the selected item value to textbox.
		/// </summary>
		private void ChangeToSelectedItemValue(TextBox textBox)
		{
			if(_dropDown.Items.Count == 0)
				return;

			// gets the selected menu item and assign the value to the textbox
			for(int i = 0; i < _dropDown.Items.Count; i++)
			{
				if(_dropDown.Items[i].Selected)
				{
					ToolStripItem item = _dropDown.Items[i];

					// assign value to the given textbox
					ChangeTextBoxValue(
						textBox,
						item.Tag != null ?
							item.Tag.ToString() :
							item.Text);

					break;
				}
			}

			// close the menu
			CloseMenu();
		}

		/// <summary>
		/// Assigns value to the textbox.
		/// </summary>
		/// <param name="txt">The textbox to change its value.</param>
		/// <param name="value">The value to be assign the textbox.</param>
		private void ChangeTextBoxValue(TextBox txt, string value)
		{
			//assign the given value the textbox
			txt.Text = value;

			//place the cursor at the end of the textbox and deselect it
			txt.SelectionStart = value.Length;
			// The caret goes after the inserted text with no selection, so typing continues at the
			// end.
			txt.SelectionLength = 0;
		}
	}
}
