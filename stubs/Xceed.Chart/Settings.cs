// Stand-in for Xceed.Chart (Xceed Chart for WinForms, commercial): enums and the small setting
// objects the callers fill in.
using System;
using System.Drawing;

namespace Xceed.Chart.GraphicsCore
{
    public enum MarginMode { Stretch, TopLeft, Manual }
    public enum GradientStyle { Horizontal, Vertical }
    public enum GradientVariant { Variant1, Variant2, Variant3, Variant4 }
    public enum PredefinedProjection { Projection0, Orthogonal, Perspective }
    public enum VertAlign { Top, Center, Bottom }
    public enum HorzAlign { Left, Center, Right }
}

namespace Xceed.Chart.Standard
{
    using Xceed.Chart.GraphicsCore;

    /// <summary>How an area is filled: one colour, or a gradient drawn with its first colour.</summary>
    public class FillEffect
    {
        private Color color = Color.LightGray;
        private Color endColor = Color.Empty;
        private float transparency;

        public FillEffect() { }

        public FillEffect(Color color)
        {
            this.color = color;
        }

        public void SetSolidColor(Color color)
        {
            this.color = color;
            endColor = Color.Empty;
        }

        public void SetGradient(GradientStyle style, GradientVariant variant, Color beginColor, Color endColor)
        {
            color = beginColor;
            this.endColor = endColor;
            Style = style;
        }

        public void SetTransparencyPercent(float percent) => transparency = Math.Max(0, Math.Min(100, percent));

        /// <summary>Fills with a hatch of two colours.</summary>
        public void SetPattern(System.Drawing.Drawing2D.HatchStyle style, Color foreColor, Color backColor)
        {
            hatch = style;
            color = foreColor;
            endColor = backColor;
            hatched = true;
        }

        private System.Drawing.Drawing2D.HatchStyle hatch;
        private bool hatched;

        internal GradientStyle Style;

        internal Color Color => Color.FromArgb((int)(255 * (100 - transparency) / 100), color);

        internal Brush CreateBrush(RectangleF bounds)
        {
            if (hatched) return new System.Drawing.Drawing2D.HatchBrush(hatch, Color, endColor);
            if (endColor.IsEmpty || bounds.Width <= 0 || bounds.Height <= 0) return new SolidBrush(Color);
            var end = Color.FromArgb((int)(255 * (100 - transparency) / 100), endColor);
            return new System.Drawing.Drawing2D.LinearGradientBrush(bounds, Color, end,
                Style == GradientStyle.Horizontal ? System.Drawing.Drawing2D.LinearGradientMode.Vertical : System.Drawing.Drawing2D.LinearGradientMode.Horizontal);
        }
    }

    /// <summary>A box behind a text.</summary>
    public class Backplane
    {
        public bool Visible { get; set; }
        public FillEffect FillEffect { get; } = new FillEffect(Color.White);
    }

    /// <summary>A line: its width and colour.</summary>
    public class LineProperties
    {
        public int Width { get; set; } = 1;
        public Color Color { get; set; } = Color.Black;
    }

    /// <summary>How a text is drawn.</summary>
    public class TextProperties
    {
        public Font Font { get; set; } = new Font("Arial", 8f);
        public Color Color { get; set; } = Color.Black;
        public VertAlign VertAlign { get; set; } = VertAlign.Center;
        public HorzAlign HorzAlign { get; set; } = HorzAlign.Center;
        public Backplane Backplane { get; } = new Backplane();
        /// <summary>Angle of the text in degrees, counter-clockwise.</summary>
        public int Orientation { get; set; }
        public bool TextOverlapsImage { get; set; }

        internal void Draw(Graphics g, string text, PointF anchor)
        {
            if (string.IsNullOrEmpty(text)) return;
            SizeF size = g.MeasureString(text, Font);
            float x = HorzAlign == HorzAlign.Left ? 0 : HorzAlign == HorzAlign.Right ? -size.Width : -size.Width / 2;
            float y = VertAlign == VertAlign.Top ? 0 : VertAlign == VertAlign.Bottom ? -size.Height : -size.Height / 2;
            var state = g.Save();
            g.TranslateTransform(anchor.X, anchor.Y);
            if (Orientation != 0) g.RotateTransform(-Orientation);
            var box = new RectangleF(x, y, size.Width, size.Height);
            if (Backplane.Visible)
                using (Brush brush = Backplane.FillEffect.CreateBrush(box)) g.FillRectangle(brush, box);
            using (var brush = new SolidBrush(Color)) g.DrawString(text, Font, brush, box.Location);
            g.Restore(state);
        }
    }

    /// <summary>A text put on the chart control; its margins place it, in percent of the control.</summary>
    public class ChartLabel
    {
        public string Text { get; set; } = string.Empty;
        public TextProperties TextProps { get; } = new TextProperties();
        public float HorizontalMargin { get; set; } = 50;
        public float VerticalMargin { get; set; } = 50;
    }
}
