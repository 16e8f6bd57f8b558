/*
 * A property column whose host control is a large multi-line TextBox with both scroll bars, no
 * wrapping, and Return and Tab accepted as input; the column reports itself as not editable.
 */
using System.Windows.Forms;
using System.Drawing;

namespace App.Adapters2
{
	public class MultilineColumn : global::App.Forms3.PropertyColumn
	{
		public MultilineColumn(string title, string header, string propertyName) : base(title, header, propertyName)
		{
		}

		public override System.Windows.Forms.Control GetHostControl()
		{
			TextBox textBox = new TextBox();

			Size size = textBox.Size;
			// Twice the default width and five times the default height.
			textBox.Size = new Size(size.Width * 2, size.Height * 5);
			textBox.ScrollBars = ScrollBars.Both;
			textBox.WordWrap = false;
			textBox.AcceptsReturn = true;
			textBox.AcceptsTab = true;
			textBox.Multiline = true;

			return textBox;
		}

		public override bool AllowsEditing()
		{
			return false;
		}
	}
}
