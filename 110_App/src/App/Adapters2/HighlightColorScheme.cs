/*
 * Extends BaseColorScheme so that a candidate with a conflict overrides the comparison rules.
 * Secondary, Accent and Background turn black, and Foreground turns the inherited grey
 * disabledColor. Candidates without a conflict get the base colors. Primary is not virtual in the
 * base, so it stays unchanged.
 */
using App.Access;
using App.Forms3;

namespace App.Adapters2
{
	public class HighlightColorScheme:BaseColorScheme
	{
		public override System.Drawing.Color Secondary(Candidate container)
		{
			if (container.HasConflict())
			{
				return System.Drawing.Color.FromArgb(0, 0, 0);
			}
			else
			{
				return base.Secondary(container);
			}
		}
		
		public override System.Drawing.Color Accent(Candidate container)
		{
			if (container.HasConflict())
			{
				return System.Drawing.Color.FromArgb(0, 0, 0);
			}
			else
			{
				return base.Accent(container);
			}
		}
		public override System.Drawing.Color Background(Candidate container)
		{
			if (container.HasConflict())
			{
				return System.Drawing.Color.FromArgb(0, 0, 0);
			}
			else
			{
				return base.Background(container);
			}
		}

		/// <summary>
		/// This is the only override that uses disabledColor (125,125,125) instead of black.
		/// </summary>
		public override System.Drawing.Color Foreground(Candidate container)
		{
			if (container.HasConflict())
			{
				return disabledColor;
			}
			else
			{
				return base.Foreground(container);
			}
		}
	}
}
