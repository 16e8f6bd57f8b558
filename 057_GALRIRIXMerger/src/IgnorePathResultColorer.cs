/*
 * Colors each field the same way whatever the row holds, so nothing stands out as changed: the
 * name cell is beige as in the other colorers, and old, new, merged and pointer cells are black.
 */
using System.Drawing;
using GALRIRIX.Merger;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// Summary description for IgnorePathResultColorer.
	/// </summary>
	public class IgnorePathResultColorer : IFieldsColorer
	{
		private Color FNewPointers = Color.FromArgb(200, 200, 200);
		private Color FFieldsColor = Color.FromArgb(255, 255, 255);

		#region IFieldsColorer Members

		public Color NameColor(FieldValues row)
		{
			return Color.FromArgb(236, 233, 216);
		}

		public Color OldColor(FieldValues row)
		{
			return Color.FromArgb(0, 0, 0);
		}

		public Color NewColor(FieldValues row)
		{
			return Color.FromArgb(0, 0, 0);
		}

		public Color MergedColor(FieldValues row)
		{
			return Color.FromArgb(0, 0, 0);
		}

		public Color PointerColor(FieldValues row)
		{
			return Color.FromArgb(0, 0, 0);
		}
		#endregion
	}
}
