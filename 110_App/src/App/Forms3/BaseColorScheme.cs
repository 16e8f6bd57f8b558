/*
 * Chooses colors by comparing a candidate's LeftValue, KeyValue and RightValue with != and ==.
 * Secondary and Accent are red when Left differs from Key and black otherwise. Background and
 * Foreground are dark green unless Right differs from both Left and Key, and Background also
 * requires Right to be non-null.
 */
using System.Drawing;
using App.Access;


namespace App.Forms3
{
	/// <summary>
	/// Класс, предназначенный для создания цветовой схемы, применяемой для отображения информации
	/// </summary>
	public class BaseColorScheme : IColorProvider
	{
		/// <summary>
		/// Not virtual, so subclasses such as HighlightColorScheme cannot change it.
		/// </summary>
		public Color Primary(Candidate container)
		{
			return Color.FromArgb(236, 233, 216);
		}
		
		public virtual Color Secondary(Candidate container)
		{
			if (container.LeftValue() != container.KeyValue())
			{
				return errorColor;
			}
			else
			{
				return Color.FromArgb(0, 0, 0);
			}
		}
		
		public virtual Color Accent(Candidate container)
		{
			if (container.LeftValue() != container.KeyValue())
			{
				return errorColor;
			}
			else
			{
				return Color.FromArgb(0, 0, 0);
			}
		}
		public virtual Color Background(Candidate container)
		{
			// A null Right always gives accentColor here. Right equal to either Left or Key also
			// gives accentColor.
			if (container.RightValue() != container.LeftValue() && container.RightValue() != container.KeyValue() && container.RightValue() != null)
			{
				return errorColor;
			}
			else
			{
				return accentColor;
			}
		}

		public virtual Color Foreground(Candidate container)
		{
			// Unlike Background there is no null test, so a null Right with non-null Left and Key
			// is red here but green in Background.
			if (!(container.KeyValue() == container.RightValue()) && !(container.LeftValue() == container.RightValue()))
			{
				return errorColor;
			}
			else
			{
				return accentColor;
			}
		}
		
		/// <summary>
		/// Protected, so subclasses can return these colors; HighlightColorScheme uses
		/// disabledColor.
		/// </summary>
		protected Color accentColor = Color.DarkGreen;
		protected Color errorColor = Color.FromArgb(255, 0, 0);
		protected Color disabledColor = Color.FromArgb(125, 125, 125);
		protected Color highlightColor = Color.FromArgb(255, 255, 255);
	}
}
