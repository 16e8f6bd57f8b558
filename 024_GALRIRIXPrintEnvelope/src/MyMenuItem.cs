/*
 * Menu item whose size is fixed rather than measured from its text: the given width minus 2 by 42
 * (twice 21) high.
 */
using System.Drawing;
using Xceed.SmartUI.Controls.MenuBar;

namespace GALRIRIX.PrintEnvelope
{
	public class MyMenuItem : MenuItem
	{
		private int width;
		private int height = 21;

		public MyMenuItem(int width):base()
		{
			this.width = width-2;
		}

		protected override Size CalculateSize(Graphics graphics, Font font, StringFormat format)
		{
			base.CalculateSize(graphics, font, format);
			return new Size(width, 2 * height);
		}
	}
}
