// Stand-in for Xceed.UI (Xceed's shared look-and-feel assembly, commercial): the styles and header
// states the grid and its callers use.
using System;
using System.Drawing;

namespace Xceed.UI
{
    /// <summary>Overall look of a control; the stand-in draws every style the same plain way.</summary>
    public enum UIStyle
    {
        System,
        Standard,
        WindowsClassic,
        WindowsXP,
        Office2003,
        Office2007,
        Office2010,
        Custom
    }

    /// <summary>State flags of a column header, combined by the callers with Or.</summary>
    public struct ColumnHeaderUIState
    {
        public const int First = 1;
        public const int Last = 2;
        public const int Alone = 4;
        public const int SortAscending = 8;
        public const int SortDescending = 16;
        public const int TextLeft = 32;
        public const int TextRight = 64;
        public const int Down = 128;
        public const int Hot = 256;

        private readonly int flags;

        public ColumnHeaderUIState(int flags)
        {
            this.flags = flags;
        }

        public bool IsSortAscending => (flags & SortAscending) != 0;
        public bool IsSortDescending => (flags & SortDescending) != 0;
        public bool IsDown => (flags & Down) != 0;
        public bool IsHot => (flags & Hot) != 0;
    }

    /// <summary>Lays out and draws the parts of a themed element.</summary>
    public class Theme
    {
        public static readonly Theme Instance = new Theme();

        /// <summary>
        /// Splits a header into the text part and, for a sorted header, a glyph part of 8 pixels
        /// at the far side; padding is kept on both sides of the text.
        /// </summary>
        public virtual void CalculateColumnHeaderRectangles(Rectangle bounds, ColumnHeaderUIState state, bool rightToLeft,
            int padding, out Rectangle textRectangle, out Rectangle glyphRectangle)
        {
            int glyph = state.IsSortAscending || state.IsSortDescending ? 8 : 0;
            int textWidth = Math.Max(0, bounds.Width - 2 * padding - (glyph > 0 ? glyph + padding : 0));
            if (rightToLeft)
            {
                glyphRectangle = new Rectangle(bounds.X + padding, bounds.Y, glyph, bounds.Height);
                textRectangle = new Rectangle(bounds.Right - padding - textWidth, bounds.Y, textWidth, bounds.Height);
            }
            else
            {
                textRectangle = new Rectangle(bounds.X + padding, bounds.Y, textWidth, bounds.Height);
                glyphRectangle = new Rectangle(textRectangle.Right + padding, bounds.Y, glyph, bounds.Height);
            }
        }

        /// <summary>Plain header: face colour, a darker line at the bottom and right, pressed or hot shading.</summary>
        public virtual void PaintColumnHeaderBackground(Graphics graphics, Rectangle bounds, ColumnHeaderUIState state)
        {
            Color face = state.IsDown ? SystemColors.ControlDark : state.IsHot ? SystemColors.ControlLight : SystemColors.Control;
            using (var brush = new SolidBrush(face))
                graphics.FillRectangle(brush, bounds);
            using (var pen = new Pen(SystemColors.ControlDark))
            {
                graphics.DrawLine(pen, bounds.Left, bounds.Bottom - 1, bounds.Right - 1, bounds.Bottom - 1);
                graphics.DrawLine(pen, bounds.Right - 1, bounds.Top, bounds.Right - 1, bounds.Bottom - 1);
            }
        }

        /// <summary>A small triangle pointing up for ascending and down for descending.</summary>
        public virtual void PaintSortGlyph(Graphics graphics, Rectangle glyph, ColumnHeaderUIState state)
        {
            if (glyph.Width <= 0) return;
            int cx = glyph.X + glyph.Width / 2, cy = glyph.Y + glyph.Height / 2;
            Point[] points = state.IsSortAscending
                ? new[] { new Point(cx - 4, cy + 2), new Point(cx + 4, cy + 2), new Point(cx, cy - 2) }
                : new[] { new Point(cx - 4, cy - 2), new Point(cx + 4, cy - 2), new Point(cx, cy + 2) };
            graphics.FillPolygon(SystemBrushes.ControlDarkDark, points);
        }
    }
}
