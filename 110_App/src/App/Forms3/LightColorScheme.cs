/*
 * A scheme whose colors never depend on the candidate. Primary is the shared beige (236,233,216),
 * and Secondary, Accent, Background and Foreground are all black, so differences between values
 * never show in color.
 */
using System.Drawing;
using App.Access;


namespace App.Forms3
{
	public class LightColorScheme : IColorProvider
	{
		public Color Primary(Candidate container)
		{
			return Color.FromArgb(236, 233, 216);
		}
		
		public Color Secondary(Candidate container)
		{
			return Color.FromArgb(0, 0, 0);
		}
		
		public Color Accent(Candidate container)
		{
			return Color.FromArgb(0, 0, 0);
		}
		public Color Background(Candidate container)
		{
			return Color.FromArgb(0, 0, 0);
		}

		public Color Foreground(Candidate container)
		{
			return Color.FromArgb(0, 0, 0);
		}
		
		private Color borderColor = Color.FromArgb(200, 200, 200);
		private Color backgroundColor = Color.FromArgb(255, 255, 255);
	}
}
