/*
 * Specifier for multi-line text fields. It uses the same reflection access as the simple string
 * case, but its editor is a scrolling, non-wrapping multi-line box twice the default width and
 * five times the default height, and it refuses in-place editing.
 */
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.Merger
{
	public class MultiLineStringFieldSpecifier : SimpleStringFieldSpecifier
	{
		public MultiLineStringFieldSpecifier( string rgn, string rn, string n) : base( rgn, rn, n)
		{
			
		}

		public override Control CreateEditor()
		{			
			TextBox tBox = new TextBox();
			Size hs = tBox.Size;
			tBox.Size = new Size( hs.Width * 2, hs.Height * 5 );
			tBox.ScrollBars = ScrollBars.Both;
			tBox.WordWrap = false;
			tBox.AcceptsReturn = true;
			tBox.AcceptsTab = true;
			tBox.Multiline = true;
			return tBox;
		}

		public override bool CanBeEditedInPlace
		{
			get{	return false; }
		}
	}
}
