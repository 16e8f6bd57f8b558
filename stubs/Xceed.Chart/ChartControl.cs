// Stand-in for Xceed.Chart (Xceed Chart for WinForms, commercial): the chart control, which draws
// its charts and labels on screen or into a bitmap.
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Xceed.Chart.Core;
using Xceed.Chart.Standard;

namespace Xceed.Chart
{
    public class ChartFrame
    {
        public int BevelWidth { get; set; }
    }

    public class ChartBackground
    {
        public FillEffect FillEffect { get; } = new FillEffect(Color.White);
        public ChartFrame StandardFrame { get; } = new ChartFrame();
    }

    public class ChartSettings
    {
        public bool EnableAntialiasing { get; set; } = true;
    }

    /// <summary>Draws the chart into a bitmap.</summary>
    public class ImageExport
    {
        private readonly ChartControl control;

        internal ImageExport(ChartControl control) { this.control = control; }

        public void RenderToBitmap(Bitmap bitmap)
        {
            using (Graphics g = Graphics.FromImage(bitmap))
                control.Render(g, new Rectangle(0, 0, bitmap.Width, bitmap.Height));
        }
    }

    /// <summary>A control showing one or more charts, with labels and legends.</summary>
    public class ChartControl : Control
    {
        public ChartControl()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
            Charts.Add(new Core.Chart());
            ImageExport = new ImageExport(this);
        }

        public ChartCollection Charts { get; } = new ChartCollection();
        public ChartBackground Background { get; } = new ChartBackground();
        public ChartSettings Settings { get; } = new ChartSettings();
        public LegendCollection Legends { get; } = new LegendCollection();
        public List<ChartLabel> Labels { get; } = new List<ChartLabel>();
        public ImageExport ImageExport { get; }

        internal void Render(Graphics g, Rectangle area)
        {
            g.SmoothingMode = Settings.EnableAntialiasing ? System.Drawing.Drawing2D.SmoothingMode.AntiAlias : System.Drawing.Drawing2D.SmoothingMode.None;
            using (Brush brush = Background.FillEffect.CreateBrush(area)) g.FillRectangle(brush, area);
            foreach (Core.Chart chart in Charts) chart.Render(g, area, Legends);
            foreach (ChartLabel label in Labels)
                label.TextProps.Draw(g, label.Text, new PointF(area.X + area.Width * label.HorizontalMargin / 100f, area.Y + area.Height * label.VerticalMargin / 100f));
        }

        protected override void OnPaint(PaintEventArgs e) => Render(e.Graphics, ClientRectangle);
    }
}
