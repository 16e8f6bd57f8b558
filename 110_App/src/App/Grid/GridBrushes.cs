/*
 * Holds shared solid brushes for the grid columns' paint code. Each brush is created once, when
 * the class's static fields are initialized, and lives for the rest of the process.
 */
namespace App.Grid {
    internal sealed class GridBrushes {
        private GridBrushes() {
        }
        /// <summary>
        /// Every paint call receives these same instances, so callers must not dispose them.
        /// </summary>
        internal static System.Drawing.SolidBrush WhiteBrush = new System.Drawing.SolidBrush(System.Drawing.Color.White);
        internal static System.Drawing.SolidBrush DarkRedBrush = new System.Drawing.SolidBrush(System.Drawing.Color.DarkRed);
        internal static System.Drawing.SolidBrush LightGrayBrush = new System.Drawing.SolidBrush(System.Drawing.Color.LightGray);
        internal static System.Drawing.SolidBrush RedBrush = new System.Drawing.SolidBrush(System.Drawing.Color.Red);
        internal static System.Drawing.SolidBrush BlueBrush = new System.Drawing.SolidBrush(System.Drawing.Color.Blue);
        internal static System.Drawing.SolidBrush GrayBrush = new System.Drawing.SolidBrush(System.Drawing.Color.Gray);
        internal static System.Drawing.SolidBrush DarkGreenBrush = new System.Drawing.SolidBrush(System.Drawing.Color.DarkGreen);
        /// <summary>
        /// Reads its color from FormValidator.GetAlternateColor() only once, at static
        /// initialization.
        /// </summary>
        internal static System.Drawing.SolidBrush CustomBrush = new System.Drawing.SolidBrush(FormValidator.GetAlternateColor());
        internal static System.Drawing.SolidBrush HighlightBrush = new System.Drawing.SolidBrush(System.Drawing.Color.Blue);
    }
}
