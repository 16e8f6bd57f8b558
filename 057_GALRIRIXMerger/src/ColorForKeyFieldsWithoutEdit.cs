/*
 * Paints key fields in a read-only style and leaves every other field to MergeTableRowColorer: for
 * a row where IsKeyField is true, old, new and merged values come out black and the pointer gray,
 * whatever the values hold.
 */
using System.Drawing;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// Summary description for ColorForKeyFieldsWithoutEdit.
	/// </summary>

	public class ColorForKeyFieldsWithoutEdit: MergeTableRowColorer
	{
		public override Color OldColor(FieldValues row)
		{
			if(row.IsKeyField())
				return Color.FromArgb(0, 0, 0);
			else
				return base.OldColor (row);
		}

		public override Color NewColor(FieldValues row)
		{
			if(row.IsKeyField())
				return Color.FromArgb(0, 0, 0);
			else
				return base.NewColor (row);
		}

		public override Color MergedColor(FieldValues row)
		{
			if(row.IsKeyField())
				return Color.FromArgb(0, 0, 0);
			else
				return base.MergedColor (row);
		}

		public override Color PointerColor(FieldValues row)
		{
			if(row.IsKeyField())
				return ReadOnlyColor;
			else
				return base.PointerColor (row);
		}
	}
}
