/*
 * Combines a toolbar text box with a drop-down button of check items and a placeholder text. The
 * button is added to the same parent collection as the text box and is painted both by itself and
 * by the text box's paint, just left of the text box bounds. Its check items act as a single
 * choice: a click unchecks all, checks the clicked one and raises the selection-changed delegate,
 * and an item added while none is checked becomes selected. Focus clears the placeholder for
 * typing; losing focus with empty text shows it again.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using App.Resources;
using Microsoft.VisualBasic.CompilerServices;
using Xceed.SmartUI;
using Xceed.SmartUI.Controls.MenuBar;
using Xceed.SmartUI.Controls.ToolBar;
using Xceed.SmartUI.UIStyle;

namespace Dialogs2
{
	[ComVisible(true)]
	public class PlaceholderTextTool : TextBoxTool
	{
		private SelectionChangedHandler selectionChanged;

		public DropButton2 DropButton;

		/// <summary>
		/// Set by ClearPlaceholder and cleared by ShowPlaceholder. PaintForeground reads it so the
		/// placeholder is cleared only once while focused.
		/// </summary>
		private bool editing;

		private string placeholderText;

		/// <summary>
		/// Holds the default Color until SetPlaceholder is called. The constructor shows the
		/// placeholder first, so it starts as empty text.
		/// </summary>
		private Color placeholderColor;

		public void AddSelectionHandler(SelectionChangedHandler handler)
		{
			this.selectionChanged = (SelectionChangedHandler)Delegate.Combine(this.selectionChanged, handler);
		}

		public void RemoveSelectionHandler(SelectionChangedHandler handler)
		{
			this.selectionChanged = (SelectionChangedHandler)Delegate.Remove(this.selectionChanged, handler);
		}

		public PlaceholderTextTool() : base(StringTable.DefaultText())
		{
			this.editing = false;
			this.placeholderText = string.Empty;
			this.DropButton = new DropButton2(this);
			this.DropButton.ToolTipText = StringTable.DropButtonToolTip();
			this.ShowPlaceholder();
		}

		public bool IsShowingPlaceholder()
		{
			// Both text and color must match, so typed text equal to the placeholder but drawn in
			// black does not count.
			return Operators.CompareString(base.VirtualTextBox.Text, this.placeholderText, false) == 0 && base.VirtualTextBox.ForeColor == this.placeholderColor;
		}

		public bool IsPlaceholderActive()
		{
			return this.editing;
		}

		public int GetMinimumWidth()
		{
			return 200;
		}

		public int GetTotalWidth()
		{
			// The total width includes the drop button; SetTotalWidth does the reverse.
			return base.Width + this.DropButton.Bounds.Width;
		}

		public void SetPlaceholderActive(bool value)
		{
			this.editing = value;
		}

		public void SetTotalWidth(int width)
		{
			// Widths below 200 are raised to 200 before the button width is subtracted. For
			// example, 150 with a 24-wide button gives a text box width of 176.
			if (width < this.GetMinimumWidth())
			{
				width = this.GetMinimumWidth();
			}
			base.Width = width - this.DropButton.Bounds.Width;
		}

		protected override void OnAddedToCollection(EventArgs e)
		{
			// The drop button goes into the parent's items and takes this item's index before the
			// base handler runs.
			base.ParentSmartControl.Items.Add(this.DropButton);
			this.DropButton.Index = base.Index;
			base.OnAddedToCollection(e);
		}

		public void AddMenuItem(string text, string value)
		{
			CheckMenuItem item = new CheckMenuItem(text);
			// The value is kept in Tag and returned by GetSelectedText; the text is only
			// displayed.
			item.Tag = value;
			item.Click += new SmartItemClickEventHandler(this.OnMenuItemClick);
			this.DropButton.Items.Add(item);
			// An item added while none is checked is clicked. This checks it and raises the
			// selection-changed handlers.
			if (this.GetSelectedIndex() < 0)
			{
				item.DoClick();
			}
		}

		public void ClearMenuItems()
		{
			this.DropButton.Items.Clear();
		}

		private void OnMenuItemClick(object sender, SmartItemClickEventArgs e)
		{
			CheckMenuItem clicked = (CheckMenuItem)sender;
			// Every item is unchecked before the clicked one is checked, so at most one stays
			// checked.
			foreach (CheckMenuItem item in this.DropButton.Items)
			{
				item.Checked = false;
			}
			clicked.Checked = true;
			// Copied to a local before the null test, so the call uses the same list that was
			// tested.
			SelectionChangedHandler handler = this.selectionChanged;
			if (handler != null)
			{
				handler();
			}
		}

		public void SelectMenuItem(int index)
		{
			// Goes through the click handler with null event args, so handlers fire just as for a
			// user click.
			this.OnMenuItemClick(this.DropButton.Items[index], null);
		}

		public int GetSelectedIndex()
		{
			foreach (CheckMenuItem item in this.DropButton.Items)
			{
				if (item.Checked)
				{
					// Returns the Index of the first checked item, or -1 when none is checked.
					return item.Index;
				}
			}
			return -1;
		}

		public string GetSelectedText()
		{
			int index = this.GetSelectedIndex();
			string result;
			if (index >= 0)
			{
				// The Tag given to AddMenuItem. DefaultText is used when nothing is selected.
				result = Conversions.ToString(this.DropButton.Items[index].Tag);
			}
			else
			{
				result = StringTable.DefaultText();
			}
			return result;
		}

		public void SetPlaceholder(string text, Color color)
		{
			this.placeholderText = text;
			this.placeholderColor = color;
		}

		private void ShowPlaceholder()
		{
			this.editing = false;
			base.VirtualTextBox.ForeColor = this.placeholderColor;
			base.VirtualTextBox.Text = this.placeholderText;
		}

		private void ClearPlaceholder()
		{
			base.VirtualTextBox.Text = string.Empty;
			base.VirtualTextBox.ForeColor = Color.Black;
			this.editing = true;
		}

		public void SetIndex(int index)
		{
			this.DropButton.Index = index;
			// The button takes the given index and the text box the next one, which places the
			// button right before it.
			base.Index = index + 1;
		}

		protected override void PaintForeground(SmartItemPaintEventArgs e)
		{
			// Focus is checked on every paint. Focus clears the placeholder once, and losing focus
			// with empty text restores it.
			if (base.Focused)
			{
				if (!this.IsPlaceholderActive())
				{
					this.ClearPlaceholder();
				}
			}
			else if (Operators.CompareString(base.VirtualTextBox.Text, string.Empty, false) == 0)
			{
				this.ShowPlaceholder();
			}
			base.PaintForeground(e);
			// The button is drawn left of the text box bounds and 4 pixels wider than its own
			// bounds, so the text box's paint also draws it.
			Rectangle bounds = new Rectangle(e.Bounds.X - this.DropButton.Bounds.Width, e.Bounds.Y, this.DropButton.Bounds.Width + 4, this.DropButton.Bounds.Height);
			this.DropButton.PaintButton(bounds, e, base.Font);
		}

		public class DropButton2 : MenuTool
		{
			private const ThemePart FramePart = (ThemePart)38;

			private const ThemePart DividerPart = (ThemePart)66;

			private TextBoxTool textBox;

			public DropButton2(TextBoxTool textBox)
			{
				base.FitHeightToLayout = true;
				this.textBox = textBox;
			}

			public void PaintButton(Rectangle bounds, SmartItemPaintEventArgs e, Font font)
			{
				// The frame is the font height plus 7, centred vertically. For example, a 13-pixel
				// font in 22-high bounds at Y 0 gives height 20 and top 1.
				int height = font.Height + 7;
				int top = bounds.Y + (bounds.Height - height) / 2;
				Rectangle frame = new Rectangle(bounds.X, top, bounds.Width, height);
				e.SmartPaint.DrawThemePart(FramePart, frame);
				Rectangle background = new Rectangle(frame.X + 1, frame.Y + 1, frame.Width, frame.Height - 2);
				e.Graphics.FillRectangle(new SolidBrush(SystemColors.Window), background);
				// A 5-wide divider is drawn 19 pixels into the frame, right of the icon drawn at X
				// + 5.
				Rectangle divider = new Rectangle(frame.X + 19, frame.Y + 1, 5, frame.Height - 2);
				e.SmartPaint.DrawThemePart(DividerPart, divider);
				// The icon is loaded once for its height and again for drawing, and is centred
				// vertically in the frame.
				Image image = ImageResources.LoadIcon(StringTable.DropButtonImageName());
				e.Graphics.DrawImage(ImageResources.LoadIcon(StringTable.DropButtonImageName()), frame.X + 5, frame.Y + (frame.Height - image.Height) / 2);
			}

			protected override void PaintForeground(SmartItemPaintEventArgs e)
			{
				// Widened by 4 like the text box's call, so both paths draw a button of the same
				// size.
				Rectangle bounds = new Rectangle(e.Bounds.X, e.Bounds.Y, e.Bounds.Width + 4, e.Bounds.Height);
				this.PaintButton(bounds, e, this.textBox.Font);
			}

			protected override Size CalculateSize(Graphics graphics, Font font, StringFormat format)
			{
				Size size = base.CalculateSize(graphics, font, format);
				// Keeps the base height but fixes the width at 24.
				return new Size(24, size.Height);
			}
		}

		public delegate void SelectionChangedHandler();
	}
}
