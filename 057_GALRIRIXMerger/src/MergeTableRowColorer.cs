/*
 * Base field colorer that compares a row's old, new and merged values. Old and new are red when
 * they differ and black when equal. Merged is red only when it is non-null and matches neither,
 * otherwise green. The pointer is green when merged equals old or new, else red. Subclasses
 * override the virtual methods.
 */
using System.Drawing;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// Summary description for MergeTableRowColorer.
	/// </summary>
	/// 
	public class MergeTableRowColorer: IFieldsColorer
	{
		protected Color EqualsColor = Color.DarkGreen;
		protected Color ConflictColor = Color.FromArgb(255, 0, 0);
		protected Color ReadOnlyColor = Color.FromArgb(125, 125, 125);
		protected Color DefaultColor = Color.FromArgb(255, 255, 255);

		public Color NameColor(FieldValues row)
		{
			return Color.FromArgb(236, 233, 216);
		}

		public virtual Color OldColor(FieldValues row)
		{
			if(row.New != row.Old)
				return ConflictColor;
			else
				return Color.FromArgb(0, 0, 0);
		}
		
		public virtual Color NewColor(FieldValues row)
		{
            if (row.New != row.Old)
				return ConflictColor;
			else
				return Color.FromArgb(0, 0, 0);
		}

		public virtual Color MergedColor(FieldValues row)
		{
			if((row.Merged != row.New) && (row.Merged != row.Old) && (row.Merged != null))
				return ConflictColor;
			else
                return EqualsColor;
		}

		public virtual Color PointerColor(FieldValues row)
		{
			if((row.Old == row.Merged) || (row.New == row.Merged))
				return EqualsColor;
			else
				return ConflictColor;
		}
	}
}
