/*
 * A scheme whose colors never depend on the candidate. Primary is the shared beige, Secondary is
 * black from textColor, Accent is dark green, Background is bright green (0,255,0) and Foreground
 * is black.
 */
using System.Drawing;
using App.Access;


namespace App.Forms3
{
	public class DefaultColorScheme : IColorProvider
	{
		public Color Primary(Candidate container)
		{
			return Color.FromArgb(236, 233, 216);
		}
		
		public Color Secondary(Candidate container)
		{
			return textColor;
		}
		
		public Color Accent(Candidate container)
		{
			return accentColor;
		}
		public Color Background(Candidate container)
		{
			return Color.FromArgb(0, 255, 0);
		}

		public Color Foreground(Candidate container)
		{
			return Color.FromArgb(0, 0, 0);
		}
		
		private Color accentColor = Color.DarkGreen;
		private Color borderColor = Color.FromArgb(200, 200, 200);
		private Color textColor = Color.FromArgb(0, 0, 0);
	}
}
