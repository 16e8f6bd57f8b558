/*
 * Shared static brushes created once when the type is first used. The column Paint methods use the
 * selection pair for the current row, so disposing any of these would affect every grid that uses
 * them.
 */
using System.Drawing;

namespace OBVEVO.Common.CS.Grid {
	internal sealed class GridBrushes {
		private GridBrushes() {
		}

		internal static SolidBrush WhiteBrush = new SolidBrush(Color.White);
		internal static SolidBrush SelectionForeBrush = new SolidBrush(Color.DarkRed);
		internal static SolidBrush SelectionBackBrush = new SolidBrush(Color.LightGray);
		internal static SolidBrush RedBrush = new SolidBrush(Color.Red);
		internal static SolidBrush BlueBrush = new SolidBrush(Color.Blue);
		internal static SolidBrush GrayBrush = new SolidBrush(Color.Gray);
		internal static SolidBrush DarkGreenBrush = new SolidBrush(Color.DarkGreen);
		/// <summary>
		/// The color comes from ValidationContext when this type initializes, not each time it is
		/// painted.
		/// </summary>
		internal static SolidBrush BadValueBrush = new SolidBrush(ValidationContext.GetBadValueColor());
		internal static SolidBrush AltBlueBrush = new SolidBrush(Color.Blue);
	}
}
