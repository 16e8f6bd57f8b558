/*
 * Supplies fixed colors for the field table whatever the row passed in holds: names get the same
 * beige as the other colorers, old values and pointers black, new values dark green and merged
 * values bright green.
 */
using System.Drawing;
using GALRIRIX.Merger;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// Summary description for AddPathResultColorer.
	/// </summary>
	public class AddPathResultColorer : IFieldsColorer
	{
		private Color FNewNamesColor = Color.DarkGreen;
		private Color FNewPointersColor = Color.FromArgb(200, 200, 200);
		private Color FDefaultColor = Color.FromArgb(0, 0, 0);
		#region IFieldsColorer Members

		public Color NameColor(FieldValues row)
		{
			return Color.FromArgb(236, 233, 216);
		}

		public Color OldColor(FieldValues row)
		{
			return FDefaultColor;
		}

		public Color NewColor(FieldValues row)
		{
			return FNewNamesColor;
		}

		public Color MergedColor(FieldValues row)
		{
			return Color.FromArgb(0, 255, 0);
		}

		public Color PointerColor(FieldValues row)
		{
			return Color.FromArgb(0, 0, 0);
		}

		#endregion
	}
}
