// Stand-in for Xceed.Chart (Xceed Chart for WinForms, commercial): charts, axes and series.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using Xceed.Chart.GraphicsCore;
using Xceed.Chart.Standard;

namespace Xceed.Chart.Core
{
    public enum StandardAxis { PrimaryX, PrimaryY, PrimaryZ, SecondaryY }
    public enum ChartWallType { Left, Right, Back, Floor }
    public enum SeriesType { Bar, Line, Area, Point, Pie, Shape }
    public enum SeriesLegendMode { None, Series, DataPoints }
    public enum DataLabelsMode { None, Every }
    public enum PointStyle { Bar, Cylinder, Cone, Ellipse, Diamond, Donut }
    public enum PredefinedTextLayout { Horizontal, Angle90 }
    public enum AxisScaleMode { Dimension, Linear, Numeric }
    public enum LegendMode { Automatic, Manual, Series, DataPoints }
    public enum PredefinedLegendStyle { None, Label, LabelPercent }
    public enum AppearanceFillMode { Series, DataPoint }
    public enum PieLabelMode { DataPointLabel, Spider }
    public enum MultiAreaMode { Series, Stacked, Overlapped }
    public enum BarStyle { Bar, UpArrow, DownArrow }
    public enum MajorTickModeNumeric { Auto, ExplicitValues }

    public class NumericScale
    {
        public MajorTickModeNumeric MajorTickMode { get; set; } = MajorTickModeNumeric.Auto;
    }

    /// <summary>A wall of the chart's box.</summary>
    public class ChartWall
    {
        public bool Visible { get; set; } = true;
        public float Width { get; set; } = 1;
        public LineProperties Border { get; } = new LineProperties();
    }

    public class ChartWalls
    {
        private readonly Dictionary<ChartWallType, ChartWall> walls = new Dictionary<ChartWallType, ChartWall>();

        public ChartWall GetWall(ChartWallType type)
        {
            if (!walls.TryGetValue(type, out ChartWall wall)) walls[type] = wall = new ChartWall();
            return wall;
        }
    }

    public class ChartView
    {
        public PredefinedProjection Projection { get; private set; }

        public void SetPredefinedProjection(PredefinedProjection projection) => Projection = projection;
    }

    public class DimensionScale
    {
        public bool AutoLabels { get; set; } = true;
        public bool DisplayDataPointsBetweenTicks { get; set; } = true;
    }

    /// <summary>An axis: its font, its labels for categories, its range and its ticks.</summary>
    public class Axis
    {
        public TextProperties Text { get; } = new TextProperties();
        public bool Visible { get; set; } = true;
        public DimensionScale DimensionScale { get; } = new DimensionScale();
        public List<string> Labels { get; } = new List<string>();
        public AxisScaleMode ScaleMode { get; set; } = AxisScaleMode.Dimension;
        public PredefinedTextLayout TextLayout { get; private set; }
        public NumericScale NumericScale { get; } = new NumericScale();
        /// <summary>Values the ticks are drawn at when NumericScale.MajorTickMode is ExplicitValues.</summary>
        public List<double> MajorTicks { get; } = new List<double>();

        internal IEnumerable<double> Ticks(double min, double max) =>
            NumericScale.MajorTickMode == MajorTickModeNumeric.ExplicitValues && MajorTicks.Count > 0
                ? MajorTicks.Where(v => v >= min && v <= max)
                : Enumerable.Range(0, 6).Select(i => min + (max - min) * i / 5);
        internal readonly HashSet<ChartWallType> MajorWalls = new HashSet<ChartWallType>();

        public void SetPredefinedTextLayout(PredefinedTextLayout layout) => TextLayout = layout;

        public void SetMajorShowAtWall(ChartWallType wall, bool show)
        {
            if (show) MajorWalls.Add(wall);
            else MajorWalls.Remove(wall);
        }
    }

    /// <summary>Where a series shows in the legend.</summary>
    public class SeriesLegend
    {
        public SeriesLegendMode Mode { get; set; } = SeriesLegendMode.Series;
        public string Format { get; set; } = "<label>";
    }

    /// <summary>Texts drawn at the data points.</summary>
    public class DataLabels
    {
        public DataLabelsMode Mode { get; set; } = DataLabelsMode.None;
        public string Format { get; set; } = "<value>";
        public TextProperties Text { get; } = new TextProperties();
        public float ArrowLength { get; set; }
        public float ArrowPointerLength { get; set; }
        public int DrawEvery { get; set; } = 1;
    }

    public class Markers
    {
        public bool Visible { get; set; }
        public PointStyle Style { get; set; } = PointStyle.Ellipse;
        public float Width { get; set; } = 1;
        public float Height { get; set; } = 1;
        public FillEffect FillEffect { get; } = new FillEffect(Color.Gray);
    }

    public class SeriesAppearance
    {
        public AppearanceFillMode FillMode { get; set; } = AppearanceFillMode.Series;
    }

    /// <summary>One point of a series.</summary>
    internal sealed class DataPoint
    {
        public double Value;
        public double X;
        public string Label;
        public FillEffect Fill;
        public double SizeX, SizeY;
    }

    /// <summary>Base of every series: its points, legend, labels and markers.</summary>
    public abstract class Series
    {
        internal readonly List<DataPoint> Points = new List<DataPoint>();

        public string Name { get; set; }
        public SeriesLegend Legend { get; } = new SeriesLegend();
        public DataLabels DataLabels { get; } = new DataLabels();
        public Markers Markers { get; } = new Markers();
        public SeriesAppearance Appearance { get; } = new SeriesAppearance();
        public bool UseXValues { get; set; }
        public bool Visible { get; set; } = true;

        public void Add(double value) => Points.Add(new DataPoint { Value = value, X = Points.Count });

        public void Add(double value, string label) => Points.Add(new DataPoint { Value = value, X = Points.Count, Label = label });

        public void AddXY(double y, double x) => Points.Add(new DataPoint { Value = y, X = x });

        public void AddXYZ(double y, double x, double z) => Points.Add(new DataPoint { Value = y, X = x });

        public void AddPoint(double y, double x, double z, string label) => Points.Add(new DataPoint { Value = y, X = x, Label = label });

        public void ClearDataPoints() => Points.Clear();

        internal double XOf(DataPoint p, int index) => UseXValues ? p.X : index;

        internal virtual Color MainColor => Color.SteelBlue;
    }

    public class BarSeries : Series
    {
        public FillEffect BarFillEffect { get; } = new FillEffect(Color.SteelBlue);
        internal override Color MainColor => BarFillEffect.Color;
    }

    public class LineSeries : Series
    {
        public LineProperties LineBorder { get; } = new LineProperties();
        internal override Color MainColor => LineBorder.Color;
    }

    public class AreaSeries : Series
    {
        public FillEffect AreaFillEffect { get; } = new FillEffect(Color.LightSteelBlue);
        public LineProperties AreaBorder { get; } = new LineProperties();
        public MultiAreaMode MultiAreaMode { get; set; } = MultiAreaMode.Series;
        internal override Color MainColor => AreaFillEffect.Color;
    }

    public class PointSeries : Series
    {
        public PointStyle PointStyle { get; set; } = PointStyle.Ellipse;
        public FillEffect PointFillEffect { get; } = new FillEffect(Color.Black);
        /// <summary>Size of the points, in percent of the chart's width.</summary>
        public float Size { get; set; } = 1;
        internal override Color MainColor => PointFillEffect.Color;
    }

    public class ShapeSeries : Series
    {
        /// <summary>Adds a shape at (x, y); its sizes are in the units of the axes.</summary>
        public void AddShape(double y, double x, double z, double sizeX, double sizeY, double sizeZ) =>
            Points.Add(new DataPoint { Value = y, X = x, SizeX = sizeX, SizeY = sizeY });

        public BarStyle ShapeStyle { get; set; } = BarStyle.Bar;
        public FillEffect ShapeFillEffect { get; } = new FillEffect(Color.Gray);
        public float Size { get; set; } = 1;
        internal override Color MainColor => ShapeFillEffect.Color;
    }

    public class PieSeries : Series
    {
        public LineProperties PieBorder { get; } = new LineProperties();
        public float BeginAngle { get; set; }
        public PieLabelMode LabelMode { get; set; } = PieLabelMode.DataPointLabel;

        /// <summary>Adds a slice; detachment is how far it stands out, in percent.</summary>
        public void AddPie(double value, double detachment, string label, FillEffect fillEffect) =>
            Points.Add(new DataPoint { Value = value, X = detachment, Label = label, Fill = fillEffect });
    }

    /// <summary>The series of a chart.</summary>
    public class SeriesCollection : List<Series>
    {
        public Series Add(SeriesType type)
        {
            Series series;
            switch (type)
            {
                case SeriesType.Line: series = new LineSeries(); break;
                case SeriesType.Area: series = new AreaSeries(); break;
                case SeriesType.Point: series = new PointSeries(); break;
                case SeriesType.Pie: series = new PieSeries(); break;
                case SeriesType.Shape: series = new ShapeSeries(); break;
                default: series = new BarSeries(); break;
            }
            Add(series);
            return series;
        }
    }

    /// <summary>A legend: a list of labels with their colours.</summary>
    public class Legend
    {
        public LegendMode Mode { get; set; } = LegendMode.Automatic;
        public PredefinedLegendStyle Style { get; private set; }
        public LegendData Data { get; } = new LegendData();

        public void SetPredefinedLegendStyle(PredefinedLegendStyle style) => Style = style;
    }

    public class LegendData
    {
        public TextProperties TextProps { get; } = new TextProperties { HorzAlign = HorzAlign.Left };
    }

    public class LegendCollection : List<Legend>
    {
        public Legend Add()
        {
            var legend = new Legend();
            Add(legend);
            return legend;
        }
    }

    /// <summary>A chart of the control: its place (margins in percent), axes, walls and series.</summary>
    public class Chart
    {
        private readonly Dictionary<StandardAxis, Axis> axes = new Dictionary<StandardAxis, Axis>();

        public MarginMode MarginMode { get; set; } = MarginMode.Stretch;
        public RectangleF Margins { get; set; } = new RectangleF(10, 10, 80, 80);
        public ChartWalls Walls { get; } = new ChartWalls();
        public ChartView View { get; } = new ChartView();
        public SeriesCollection Series { get; } = new SeriesCollection();
        public bool Visible { get; set; } = true;

        public Axis Axis(StandardAxis axis)
        {
            if (!axes.TryGetValue(axis, out Axis result)) axes[axis] = result = new Axis();
            return result;
        }

        private static string FormatLabel(string format, DataPoint point, double total)
        {
            string percent = total != 0 ? (point.Value / total).ToString("P1", CultureInfo.CurrentCulture) : "";
            return (format ?? "<value>")
                .Replace("<value>", point.Value.ToString("#,##0.##", CultureInfo.CurrentCulture))
                .Replace("<percent>", percent)
                .Replace("<label>", point.Label ?? "");
        }

        /// <summary>Draws the chart into its part of the control's area.</summary>
        internal void Render(Graphics g, Rectangle area, LegendCollection legends)
        {
            if (!Visible) return;
            var r = new RectangleF(area.X + area.Width * Margins.X / 100f, area.Y + area.Height * Margins.Y / 100f,
                area.Width * Margins.Width / 100f, area.Height * Margins.Height / 100f);
            var pies = Series.OfType<PieSeries>().Where(s => s.Visible).ToList();
            if (pies.Count > 0)
            {
                RenderPie(g, r, pies[0], legends);
                return;
            }
            var xy = Series.Where(s => s.Visible && s.Points.Count > 0).ToList();
            if (xy.Count == 0) return;
            double minY = Math.Min(0, xy.SelectMany(s => s.Points).Min(p => p.Value));
            double maxY = xy.SelectMany(s => s.Points).Max(p => p.Value);
            if (maxY <= minY) maxY = minY + 1;
            double minX = xy.SelectMany(s => s.Points.Select((p, i) => s.XOf(p, i))).Min();
            double maxX = xy.SelectMany(s => s.Points.Select((p, i) => s.XOf(p, i))).Max();
            if (maxX <= minX) maxX = minX + 1;
            float X(double x) => (float)(r.X + (x - minX) / (maxX - minX) * r.Width);
            float Y(double y) => (float)(r.Bottom - (y - minY) / (maxY - minY) * r.Height);

            Axis axisX = Axis(StandardAxis.PrimaryX), axisY = Axis(StandardAxis.PrimaryY);
            using (var pen = new Pen(Color.Gray))
            {
                if (axisY.Visible) g.DrawLine(pen, r.X, r.Y, r.X, r.Bottom);
                if (axisX.Visible) g.DrawLine(pen, r.X, Y(Math.Max(minY, 0)), r.Right, Y(Math.Max(minY, 0)));
            }
            if (axisY.Visible)
                foreach (double v in axisY.Ticks(minY, maxY))
                {
                    using (var grid = new Pen(Color.Gainsboro)) g.DrawLine(grid, r.X, Y(v), r.Right, Y(v));
                    var text = new TextProperties { Font = axisY.Text.Font, HorzAlign = HorzAlign.Right };
                    text.Draw(g, v.ToString("#,##0.##", CultureInfo.CurrentCulture), new PointF(r.X - 3, Y(v)));
                }
            if (axisX.Visible)
            {
                var text = new TextProperties
                {
                    Font = axisX.Text.Font,
                    VertAlign = VertAlign.Top,
                    HorzAlign = axisX.TextLayout == PredefinedTextLayout.Angle90 ? HorzAlign.Right : HorzAlign.Center,
                    Orientation = axisX.TextLayout == PredefinedTextLayout.Angle90 ? 90 : 0
                };
                if (axisX.Labels.Count > 0)
                    for (int i = 0; i < axisX.Labels.Count; i++) text.Draw(g, axisX.Labels[i], new PointF(X(i), r.Bottom + 3));
                else
                    foreach (double v in axisX.Ticks(minX, maxX))
                    {
                        text.Draw(g, v.ToString("#,##0.##", CultureInfo.CurrentCulture), new PointF(X(v), r.Bottom + 3));
                    }
            }
            foreach (Series s in xy)
            {
                PointF[] pts = s.Points.Select((p, i) => new PointF(X(s.XOf(p, i)), Y(p.Value))).ToArray();
                float baseY = Y(Math.Max(minY, 0));
                switch (s)
                {
                    case AreaSeries area1:
                        var poly = new List<PointF> { new PointF(pts[0].X, baseY) };
                        poly.AddRange(pts);
                        poly.Add(new PointF(pts[pts.Length - 1].X, baseY));
                        using (Brush brush = area1.AreaFillEffect.CreateBrush(r)) g.FillPolygon(brush, poly.ToArray());
                        using (var pen = new Pen(area1.AreaBorder.Color, area1.AreaBorder.Width)) if (pts.Length > 1) g.DrawLines(pen, pts);
                        break;
                    case LineSeries line:
                        using (var pen = new Pen(line.LineBorder.Color, line.LineBorder.Width)) if (pts.Length > 1) g.DrawLines(pen, pts);
                        break;
                    case BarSeries bar:
                        float width = Math.Max(2, r.Width / Math.Max(1, pts.Length) * 0.6f);
                        using (Brush brush = bar.BarFillEffect.CreateBrush(r))
                            foreach (PointF p in pts) g.FillRectangle(brush, p.X - width / 2, Math.Min(p.Y, baseY), width, Math.Abs(baseY - p.Y));
                        break;
                    case PointSeries point:
                        float size = Math.Max(3, r.Width * point.Size / 100f);
                        using (var brush = new SolidBrush(point.PointFillEffect.Color))
                            foreach (PointF p in pts) g.FillEllipse(brush, p.X - size / 2, p.Y - size / 2, size, size);
                        break;
                    case ShapeSeries shape:
                        using (var brush = new SolidBrush(shape.ShapeFillEffect.Color))
                            for (int i = 0; i < pts.Length; i++)
                            {
                                DataPoint dp = shape.Points[i];
                                float w = Math.Max(4, (float)(dp.SizeX / (maxX - minX) * r.Width));
                                float h = Math.Max(4, (float)(dp.SizeY / (maxY - minY) * r.Height));
                                PointF p = pts[i];
                                bool up = shape.ShapeStyle != BarStyle.DownArrow;
                                g.FillPolygon(brush, up
                                    ? new[] { new PointF(p.X - w / 2, p.Y + h / 2), new PointF(p.X + w / 2, p.Y + h / 2), new PointF(p.X, p.Y - h / 2) }
                                    : new[] { new PointF(p.X - w / 2, p.Y - h / 2), new PointF(p.X + w / 2, p.Y - h / 2), new PointF(p.X, p.Y + h / 2) });
                            }
                        break;
                }
                if (s.Markers.Visible)
                    using (var brush = new SolidBrush(s.Markers.FillEffect.Color))
                        foreach (PointF p in pts) g.FillEllipse(brush, p.X - 3, p.Y - 3, 6, 6);
                if (s.DataLabels.Mode == DataLabelsMode.Every && !string.IsNullOrEmpty(s.DataLabels.Format))
                {
                    s.DataLabels.Text.VertAlign = VertAlign.Bottom;
                    int every = Math.Max(1, s.DataLabels.DrawEvery);
                    for (int i = 0; i < pts.Length; i += every)
                        s.DataLabels.Text.Draw(g, FormatLabel(s.DataLabels.Format, s.Points[i], 0), new PointF(pts[i].X, pts[i].Y - 2 - s.DataLabels.ArrowLength));
                }
            }
        }

        private void RenderPie(Graphics g, RectangleF r, PieSeries pie, LegendCollection legends)
        {
            double total = pie.Points.Sum(p => Math.Max(0, p.Value));
            float d = Math.Min(r.Width, r.Height);
            var circle = new RectangleF(r.X + (r.Width - d) / 2, r.Y + (r.Height - d) / 2, d, d);
            float angle = pie.BeginAngle;
            var colors = new[] { Color.SteelBlue, Color.IndianRed, Color.SeaGreen, Color.Goldenrod, Color.MediumPurple, Color.Teal, Color.Coral, Color.SlateGray };
            for (int i = 0; i < pie.Points.Count; i++)
            {
                DataPoint p = pie.Points[i];
                if (total <= 0 || p.Value <= 0) continue;
                float sweep = (float)(p.Value / total * 360);
                Color color = p.Fill?.Color ?? colors[i % colors.Length];
                using (var brush = new SolidBrush(color)) g.FillPie(brush, circle.X, circle.Y, circle.Width, circle.Height, angle, sweep);
                using (var pen = new Pen(pie.PieBorder.Color, pie.PieBorder.Width)) g.DrawPie(pen, circle.X, circle.Y, circle.Width, circle.Height, angle, sweep);
                if (pie.DataLabels.Mode == DataLabelsMode.Every)
                {
                    double mid = (angle + sweep / 2) * Math.PI / 180;
                    var at = new PointF((float)(circle.X + d / 2 + Math.Cos(mid) * d * 0.6), (float)(circle.Y + d / 2 + Math.Sin(mid) * d * 0.6));
                    pie.DataLabels.Text.HorzAlign = Math.Cos(mid) >= 0 ? HorzAlign.Left : HorzAlign.Right;
                    pie.DataLabels.Text.Draw(g, FormatLabel(pie.DataLabels.Format, p, total), at);
                }
                angle += sweep;
            }
            foreach (Legend legend in legends)
            {
                if (legend.Mode != LegendMode.DataPoints) continue;
                float y = r.Y;
                for (int i = 0; i < pie.Points.Count; i++)
                {
                    DataPoint p = pie.Points[i];
                    using (var brush = new SolidBrush(p.Fill?.Color ?? colors[i % colors.Length])) g.FillRectangle(brush, r.Right + 4, y + 2, 8, 8);
                    string text = legend.Style == PredefinedLegendStyle.LabelPercent ? FormatLabel("<percent> <label>", p, total) : p.Label;
                    legend.Data.TextProps.VertAlign = VertAlign.Top;
                    legend.Data.TextProps.Draw(g, text, new PointF(r.Right + 16, y));
                    y += legend.Data.TextProps.Font.Height + 2;
                }
            }
        }
    }

    public class ChartCollection : List<Chart>
    {
    }
}
