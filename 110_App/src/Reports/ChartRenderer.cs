/*
 * Renders report charts as 24-bit bitmaps: an area chart of dated values, a pie chart of named
 * values, and a scatter diagram built from a Bracket's LowerBound, UpperBound and Rate. Each of
 * the three dispatching entry points reads AppConfig.k().ShowWelcome. It then calls either an
 * Xceed.Chart variant, which configures a ChartControl and exports it with
 * ImageExport.RenderToBitmap, or a GDI+ variant that draws on a Graphics directly. The histogram
 * and pie variants overwrite NaN and infinite values in the caller's collection with 0 before use.
 * Both scatter variants derive the same crossing value and thousand-rounded range, then call their
 * helpers in a fixed order. All pens, brushes and palettes are static and shared by every call.
 */
using System;
using AmaCore;
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Xceed.Chart.Core;
using Xceed.Chart.GraphicsCore;
using Xceed.Chart.Standard;
using Xceed.Chart.Utilities;


namespace Reports
{
    /// <summary>
    /// All methods are static, so callers need no instance; the attribute makes the type visible to
    /// COM.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public sealed class ChartRenderer
    {
        /// <summary>
        /// These grey shades and accent colours feed the static pens and brushes below. The GDI+
        /// histogram uses UpperFillColor above its line, AreaFillColor below it and LineColor for
        /// the line itself.
        /// </summary>
        private static System.Drawing.Color TitleColor = System.Drawing.Color.FromArgb(102, 102, 102);
        private static System.Drawing.Color FrameColor = System.Drawing.Color.FromArgb(153, 153, 153);
        private static System.Drawing.Color UpperFillColor = System.Drawing.Color.FromArgb(204, 204, 204);
        private static System.Drawing.Color AreaFillColor = System.Drawing.Color.FromArgb(102, 102, 255);
        private static System.Drawing.Color LineColor = System.Drawing.Color.FromArgb(204, 51, 51);
        /// <summary>
        /// This is black at alpha 40 out of 255, so lines drawn with GridPen stay faint over the
        /// fills and lines beneath them.
        /// </summary>
        private static System.Drawing.Color GridColor = System.Drawing.Color.FromArgb(40, System.Drawing.Color.Black);
        /// <summary>
        /// These objects are created once at type initialisation and reused by every GDI+ drawing
        /// call. AxisPen, MarkerPen and TextBrush refer to the framework's shared stock black pen
        /// and brush rather than to new objects.
        /// </summary>
        private static System.Drawing.Pen FramePen = new System.Drawing.Pen(FrameColor);
        private static System.Drawing.Brush TitleBrush = new System.Drawing.SolidBrush(TitleColor);
        private static System.Drawing.Pen AxisPen = System.Drawing.Pens.Black;
        private static System.Drawing.Brush UpperFillBrush = new System.Drawing.SolidBrush(UpperFillColor);
        private static System.Drawing.Brush AreaFillBrush = new System.Drawing.SolidBrush(AreaFillColor);
        private static System.Drawing.Pen LinePen = new System.Drawing.Pen(LineColor);
        private static System.Drawing.Pen GridPen = new System.Drawing.Pen(GridColor);
        private static System.Drawing.Pen MarkerPen = System.Drawing.Pens.Black;
        private static System.Drawing.Brush TextBrush = System.Drawing.Brushes.Black;
        /// <summary>
        /// CreateFillEffect cycles through these two colours when pie colouring is off: white for
        /// even ranks and gray for odd ones.
        /// </summary>
        private static System.Drawing.Color[] AlternateColors = new System.Drawing.Color[] { System.Drawing.Color.White, System.Drawing.Color.Gray };
        /// <summary>
        /// Fourteen slice colours, indexed by rank from the largest slice. Both pie renderers clamp
        /// any index past the last entry to the final colour.
        /// </summary>
        private static System.Drawing.Color[] PaletteColors = new System.Drawing.Color[] { System.Drawing.Color.OrangeRed, System.Drawing.Color.Orange, System.Drawing.Color.Yellow, System.Drawing.Color.LimeGreen, System.Drawing.Color.PaleTurquoise, System.Drawing.Color.DodgerBlue, System.Drawing.Color.MediumOrchid, System.Drawing.Color.Firebrick, System.Drawing.Color.SandyBrown, System.Drawing.Color.Moccasin, System.Drawing.Color.DarkKhaki, System.Drawing.Color.ForestGreen, System.Drawing.Color.Teal, System.Drawing.Color.Blue };

        /// <summary>
        /// Создание диаграммы типа "гистограмма"
        /// </summary>
        public static System.Drawing.Bitmap get_Chart_Hist(int Width, int Height, string Title, System.Drawing.Font TitleFont, DatedValueCollection Data, string AxisFormat = "{0:#,###,###,###,##0}")
        {
            System.Drawing.Bitmap Result;

            // ShowWelcome selects the Xceed.Chart renderer, which takes no Title or TitleFont;
            // otherwise the GDI+ renderer draws the title itself.
            if (AppConfig.k().ShowWelcome)
            {
                Result = get_Chart_Hist_WEB(Width, Height, Data, AxisFormat);
            }
            else
            {
                Result = get_Chart_Hist_NONWEB(Width, Height, Title, TitleFont, Data, AxisFormat);
            }
            return Result;
        }


        /// <summary>
        /// Создание круговой диаграммы
        /// </summary>
        public static System.Drawing.Bitmap get_Chart_TOL(int Width, int Height, string Title, System.Drawing.Font TitleFont, NamedValueCollection Data, string AxisFormat = "{0:#,###,###,###,##0}", bool AsLegend = true)
        {

            System.Drawing.Bitmap Result;

            // The Xceed path drops Title, TitleFont and AxisFormat and uses AsLegend to choose
            // between palette and alternating slice fills. The GDI+ path ignores AsLegend and
            // always uses the palette.
            if (AppConfig.k().ShowWelcome)
            {
                Result = RenderPieChart(Width, Height, Data, AsLegend);
            }
            else
            {
                Result = get_Chart_TOL_NONWEB(Width, Height, Title, TitleFont, Data, AxisFormat);
            }
            return Result;
        }

        /// <summary>
        /// Создание диаграммы по граничным значениям
        /// </summary>
        public static System.Drawing.Bitmap RenderScatterChartWithTitle(int Width, int Height, string Title, System.Drawing.Font TitleFont, Bracket Data)
        {
            System.Drawing.Bitmap Result;

            // Same switch as the other entry points. The Xceed scatter variant draws no title,
            // while the GDI+ variant draws Title in a font that shrinks until it fits.
            if (AppConfig.k().ShowWelcome)
            {
                Result = RenderScatterDiagram(Width, Height, Data);
            }
            else
            {
                Result = DrawScatterBitmap(Width, Height, Title, TitleFont, Data);
            }
            return Result;
        }


        /// <summary>
        /// Создание диаграммы типа "гистограмма" средствами Xceed.Chart
        /// </summary>
        public static System.Drawing.Bitmap get_Chart_Hist_WEB(int Width, int Height, DatedValueCollection Data, string AxisFormat = "{0:#,###,###,###,##0}")
        {
            // Returns null for a null collection or a single point. Otherwise builds a flat area
            // chart with one X-axis label per point and value labels thinned to every n-th point.
            System.Drawing.Bitmap Result;

            if (Data == null || Data.Count < 2)
            {
                Result = null;
            }
            else
            {
                // Last valid index; the value-adding loop further down reuses it.
                int num3 = Data.Count - 1;
                for (int num2 = 0; num2 <= num3; num2 = (num2 + 1))
                {
                    // Non-finite values are replaced inside the caller's collection, so any later
                    // use of the same data also sees 0.
                    if (double.IsNaN(Data.A(num2).abdc) || double.IsInfinity(Data.A(num2).abdc))
                    {
                        Data.A(num2).abdc = 0.0;
                    }
                }

                // Width and Height on the control set the chart size, and later give the
                // dimensions of the exported bitmap.
                Xceed.Chart.ChartControl chart = new Xceed.Chart.ChartControl();
                System.Windows.Forms.Control control = (System.Windows.Forms.Control)chart;
                control.Width = Width;
                control.Height = Height;

                // цвет фона
                chart.Background.FillEffect.SetSolidColor(System.Drawing.Color.White);

                // обводка без граней
                chart.Background.StandardFrame.BevelWidth = 0;

                // сглаживание графиков
                chart.Settings.EnableAntialiasing = false;

                // шрифт подписей
                System.Drawing.Font font = new System.Drawing.Font(StringTable.bNP(), 7.5f);

                // ссылка на главный график
                Xceed.Chart.Core.Chart area = chart.Charts[0];

                // указать режим поведения полей
                area.MarginMode = Xceed.Chart.GraphicsCore.MarginMode.Manual;

                // установка полей
                area.Margins = new System.Drawing.RectangleF(6f, 5.0f, 88.0f, 84.0f);


                // подписи
                area.Axis(StandardAxis.PrimaryY).Text.Font = font;
                area.Axis(StandardAxis.PrimaryY).SetMajorShowAtWall(ChartWallType.Back, true);

                area.Axis(StandardAxis.PrimaryX).Text.Font = font;
                area.Axis(StandardAxis.PrimaryX).SetMajorShowAtWall(ChartWallType.Back, true);
                // Automatic labels are off, so the X axis shows only the strings added to Labels
                // in the data loop, one per point and in the same order.
                area.Axis(StandardAxis.PrimaryX).DimensionScale.AutoLabels = false;
                // Labels are drawn rotated by 270 degrees, so each takes only its text height
                // along the axis.
                area.Axis(StandardAxis.PrimaryX).SetPredefinedTextLayout(PredefinedTextLayout.Rotated270);
                // Points sit on the tick marks rather than between them, which matches the
                // one-label-per-point list.
                area.Axis(StandardAxis.PrimaryX).DimensionScale.DisplayDataPointsBetweenTicks = false;

                // Hiding the depth axis, together with the hidden walls and the orthogonal
                // projection below, leaves a flat two-dimensional chart.
                area.Axis(StandardAxis.Depth).Visible = false;

                area.Walls.GetWall(ChartWallType.Left).Visible = false;
                area.Walls.GetWall(ChartWallType.Left).Width = 0.0f;
                area.Walls.GetWall(ChartWallType.Left).Border.Width = 0;

                area.Walls.GetWall(ChartWallType.Floor).Visible = false;
                area.Walls.GetWall(ChartWallType.Floor).Width = 0.0f;
                area.Walls.GetWall(ChartWallType.Floor).Border.Width = 0;

                area.Walls.GetWall(ChartWallType.Back).Visible = false;
                area.Walls.GetWall(ChartWallType.Back).Width = 0.0f;
                area.Walls.GetWall(ChartWallType.Back).Border.Width = 0;

                area.View.SetPredefinedProjection(PredefinedProjection.Orthogonal);

                // A single area series holds every value. Its legend entry is turned off, and no
                // legend is added to this chart.
                Xceed.Chart.Core.AreaSeries s = (Xceed.Chart.Core.AreaSeries)area.Series.Add(Xceed.Chart.Core.SeriesType.Area);

                s.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None;
                s.AreaFillEffect.SetGradient(Xceed.Chart.GraphicsCore.GradientStyle.Horizontal, Xceed.Chart.GraphicsCore.GradientVariant.Variant1, System.Drawing.Color.LightGray, System.Drawing.Color.White);
                s.AreaFillEffect.SetTransparencyPercent(50.0f);
                // Every point is given a data label, but the DrawEvery value set below keeps only
                // every n-th one.
                s.DataLabels.Mode = Xceed.Chart.Core.DataLabelsMode.Every;
                s.DataLabels.ArrowLength = 2.0f;
                s.DataLabels.Text.Font = font;
                s.Markers.Visible = true;
                s.Markers.Style = Xceed.Chart.Core.PointStyle.Cylinder;
                s.Markers.Height = 0.6f;
                s.Markers.Width = 0.6f;
                s.Markers.FillEffect.SetSolidColor(System.Drawing.Color.LightGray);

                s.AreaBorder.Width = 2;


                // прореживание подписей
                int n = Data.Count / 10;
                // The thinning factor comes from the point count. For example, 5 points give 0,
                // then 1 (every label); 25 give 2, then 1; 35 give 3, then 2; 100 give 10, then 9.
                // So charts of up to 29 points show every label.
                if (n < 1)
                    n = n + 1;

                if (n >= 2)
                    n = n - 1;

                s.DataLabels.DrawEvery = n;

                // Labels may overlap the plotted area, so a white backplane is switched on behind
                // each one.
                s.DataLabels.Text.TextOverlapsImage = true;

                s.DataLabels.Text.Backplane.Visible = true;

                s.DataLabels.Text.Backplane.FillEffect.SetSolidColor(System.Drawing.Color.White);

                int num1;

                // A binary, case-sensitive comparison with StringTable.bNp() picks the label
                // format. On a match, every value is multiplied by 100 and labelled with bNQ;
                // otherwise values are plotted unchanged and labelled with bNq.
                if (Operators.CompareString(AxisFormat, StringTable.bNp(), false) == 0)
                {
                    s.DataLabels.Format = StringTable.bNQ();
                    num1 = 100;
                }
                else
                {
                    s.DataLabels.Format = StringTable.bNq();
                    num1 = 1;
                }

                // Points are added in collection order. Each value is scaled by num1 and paired
                // with its member A, formatted by StringTable.bNR(), as the X label, so values and
                // labels stay aligned by index.
                for (int num2 = 0; num2 <= num3; num2 = (num2 + 1))
                {
                    s.Add(Data.A(num2).abdc * num1);
                    area.Axis(StandardAxis.PrimaryX).Labels.Add(Data.A(num2).A.ToString(StringTable.bNR()));
                }

                // The bitmap copies the control's size in 24-bit RGB, and RenderToBitmap paints
                // the configured chart into it.
                System.Drawing.Bitmap image = new System.Drawing.Bitmap(((System.Windows.Forms.Control)chart).Width, ((System.Windows.Forms.Control)chart).Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                chart.ImageExport.RenderToBitmap(image);

                Result = image;
            }

            return Result;
        }

        /// <summary>
        /// Создание круговой диаграммы средствами Xceed.Chart
        /// </summary>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="Data"></param>
        /// <param name="IsLegend"></param>
        /// <returns></returns>
        public static System.Drawing.Bitmap RenderPieChart(int Width, int Height, NamedValueCollection Data, bool IsLegend = true)
        {
            // Returns null for a null or empty collection or a zero total. Otherwise draws at most
            // 13 individual slices, each above 2 percent of the total, and folds the rest into one
            // grey slice.
            System.Drawing.Bitmap Result;

            // The zero-total check also guards the later division by Data.Total() that turns
            // values into percentages.
            if (Data == null || Data.Count < 1)
            {
                Result = null;
            }
            else if (Data.Total() == 0.0)
            {
                Result = null;
            }
            else
            {
                int count = Data.Count;
                int num4 = count - 1;
                // As in the histogram, non-finite values become 0 in the caller's collection.
                for (int num2 = 0; num2 <= num4; num2 = (num2 + 1))
                {
                    if (double.IsNaN(Data.A(num2).abdd) || double.IsInfinity(Data.A(num2).abdd))
                    {
                        Data.A(num2).abdd = 0.0;
                    }
                }

                // график
                Xceed.Chart.ChartControl chart = new Xceed.Chart.ChartControl();
                System.Windows.Forms.Control control = (System.Windows.Forms.Control)chart;
                control.Width = Width;
                control.Height = Height;

                // цвет фона
                chart.Background.FillEffect.SetSolidColor(System.Drawing.Color.White);

                // обводка без граней
                chart.Background.StandardFrame.BevelWidth = 0;

                // шрифт подписей
                System.Drawing.Font font = new System.Drawing.Font(StringTable.bNP(), 7.5f);

                // легенда графика
                Xceed.Chart.Core.Legend legend2 = chart.Legends.Add();
                // A legend is added and docked to the right in manual mode, while the series below
                // sets its own legend mode to None.
                legend2.SetPredefinedLegendStyle(PredefinedLegendStyle.Right);
                legend2.Data.TextProps.Font = font;
                legend2.Mode = Xceed.Chart.Core.LegendMode.Manual;

                // ссылка на главный график
                Xceed.Chart.Core.Chart area = chart.Charts[0];

                // установка полей
                area.Margins = new System.Drawing.RectangleF(27f, 18f, 50f, 65f);

                // The left, floor and back walls are hidden and given zero width, and the view is
                // orthogonal, so no wall is drawn around the pie.
                area.Walls.GetWall(ChartWallType.Left).Visible = false;
                area.Walls.GetWall(ChartWallType.Left).Width = 0.0f;
                area.Walls.GetWall(ChartWallType.Left).Border.Width = 0;

                area.Walls.GetWall(ChartWallType.Floor).Visible = false;
                area.Walls.GetWall(ChartWallType.Floor).Width = 0.0f;
                area.Walls.GetWall(ChartWallType.Floor).Border.Width = 0;

                area.Walls.GetWall(ChartWallType.Back).Visible = false;
                area.Walls.GetWall(ChartWallType.Back).Width = 0.0f;
                area.Walls.GetWall(ChartWallType.Back).Border.Width = 0;

                area.View.SetPredefinedProjection(PredefinedProjection.Orthogonal);

                Xceed.Chart.Core.PieSeries series = (Xceed.Chart.Core.PieSeries)area.Series.Add(Xceed.Chart.Core.SeriesType.Pie);

                series.PieBorder.Color = System.Drawing.Color.Black;
                series.PieBorder.Width = 1;
                // The first slice starts at 50 degrees, and slices are added from the largest
                // down.
                series.BeginAngle = 50;
                // Fill is taken per data point, so the FillEffect passed with each AddPie call
                // colours that slice.
                series.Appearance.FillMode = Xceed.Chart.Core.AppearanceFillMode.DataPoints;
                series.Legend.Format = StringTable.bNr();
                series.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None;
                series.LabelMode = Xceed.Chart.Core.PieLabelMode.Spider;
                series.DataLabels.Mode = Xceed.Chart.Core.DataLabelsMode.Every;
                series.DataLabels.Format = StringTable.bNr();
                series.DataLabels.Text.Font = font;
                series.DataLabels.ArrowPointerLength = 2;
                series.DataLabels.ArrowLength = 2;

                // создать коллекцию для сортировки
                double[] numArray1 = new double[num4 + 1];
                // Values and names are copied into parallel arrays so they can be sorted without
                // reordering the caller's collection.
                string[] textArray1 = new string[num4 + 1];
                for (int num2 = 0; num2 <= num4; num2 = (num2 + 1))
                {
                    numArray1[num2] = Data.A(num2).abdd;
                    textArray1[num2] = Data.A(num2).A;
                }
                // Sorts values ascending and moves each name along with its value, so the largest
                // value ends at index num4 and the smallest at 0.
                Array.Sort<double, string>(numArray1, textArray1);

                // сумма значений, не попадающих на диаграмму
                double num8 = 0.0;
                // num is the last index folded away by count, with -1 meaning none. With more than
                // 13 entries the smallest are summed into num8. For example, 20 entries give num4
                // = 19 and num = 6, so indices 0 to 6 (seven values) go to the remainder and the
                // 13 largest stay.
                int num = -1;
                int num5 = 13;
                if (Data.Count > num5)
                {
                    num = num4 - num5;
                    for (int num2 = 0; num2 <= num; num2 = (num2 + 1))
                    {
                        num8 += numArray1[num2];
                    }
                }
                // Percentage threshold: a kept entry must exceed 2 percent of the total to get its
                // own slice. The same number is printed in the remainder's label.
                double num9 = 2.0;

                // Multiplier from value to percent of the total. For a total of 500 it is 0.2, so
                // a value of 8 gives 1.6 percent and goes to the remainder.
                double num7 = (100.0 / Data.Total());

                // Walks from the largest value down, stopping just above the entries already
                // folded by count. A value at exactly 2 percent is not kept.
                for (int num2 = num4; num2 >= num + 1; num2 = (num2 + -1))
                {
                    if ((numArray1[num2] * num7) > num9)
                    {
                        // The fill is chosen by the value's rank from the largest value down.
                        // Names are cut to 30 characters.
                        series.AddPie(numArray1[num2], 3.0, TruncateText(textArray1[num2], 30), CreateFillEffect(num4 - num2, IsLegend));
                    }
                    else
                    {
                        // Entries at or below the threshold join the count-folded ones in a single
                        // remainder.
                        num8 += numArray1[num2];
                    }
                }

                // The remainder slice is added last, in light grey, and only when its sum is
                // positive. Its label joins StringTable.bNS(), the threshold printed as 2, and
                // CachedString950().
                if (num8 > 0.0)
                {
                    series.AddPie(num8, 3.0, StringTable.bNS() + Convert.ToString(num9) + StringTable.CachedString950(), new Xceed.Chart.Standard.FillEffect(System.Drawing.Color.LightGray));
                }

                // Same export as the histogram: a 24-bit bitmap at the control's size.
                System.Drawing.Bitmap image = new System.Drawing.Bitmap(((System.Windows.Forms.Control)chart).Width, ((System.Windows.Forms.Control)chart).Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                chart.ImageExport.RenderToBitmap(image);

                Result = image;
            }

            return Result;
        }


        /// <summary>
        /// Создание диаграммы по граничным значениям средствами Xceed.Chart
        /// </summary>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="Data"></param>
        /// <returns></returns>
        public static System.Drawing.Bitmap RenderScatterDiagram(int Width, int Height, Bracket Data)
        {
            // Always returns a bitmap; invalid Bracket values produce a message instead of the
            // diagram. A valid diagram uses equal tick lists on both axes up to xymax. It plots
            // the line ComputeOffset(x, true), offset by Rate, and the line ComputeOffset(x,
            // false) through the origin. It hatches the bands between the diagonal and the offset
            // line, and marks where they cross.
            Xceed.Chart.ChartControl chart = new Xceed.Chart.ChartControl();
            System.Windows.Forms.Control control = (System.Windows.Forms.Control)chart;
            control.Width = Width;
            control.Height = Height;

            // цвет фона
            chart.Background.FillEffect.SetSolidColor(System.Drawing.Color.White);

            // обводка без граней
            chart.Background.StandardFrame.BevelWidth = 0;

            // сглаживание графиков
            chart.Settings.EnableAntialiasing = false;

            // ссылка на главный график
            Xceed.Chart.Core.Chart area = chart.Charts[0];


            // Non-positive bounds or rate, or equal bounds, hide the plot area and show only the
            // StringTable.bNs() label at the top left. The equal-bounds test also keeps the umax
            // division from dividing by zero.
            if (Data.LowerBound <= 0 || Data.Rate <= 0 || Data.UpperBound <= 0 || Data.LowerBound - Data.UpperBound == 0)
            {
                area.Visible = false;

                Xceed.Chart.Standard.ChartLabel label1;
                label1 = new ChartLabel();
                label1.Text = StringTable.bNs();
                label1.TextProps.VertAlign = VertAlign.Top;
                label1.TextProps.HorzAlign = HorzAlign.Left;
                label1.TextProps.Font = new System.Drawing.Font(StringTable.bNP(), 12.0f);
                label1.TextProps.Backplane.Visible = false;
                chart.Labels.Add(label1);
            }
            else
            {

                // шрифт подписей
                System.Drawing.Font font = new System.Drawing.Font(StringTable.bNP(), 7.5f);

                // указать режим поведения полей
                area.MarginMode = Xceed.Chart.GraphicsCore.MarginMode.Manual;

                // установка полей
                area.Margins = new System.Drawing.RectangleF(10f, 2f, 88f, 84f);

                // Расчитать размер области отображения графика
                double umax = System.Math.Round((Data.LowerBound * Data.Rate / (Data.LowerBound - Data.UpperBound)), 2);
                // umax is where the diagonal meets the offset line. Solving x =
                // UpperBound·x/LowerBound + Rate gives Rate·LowerBound/(LowerBound − UpperBound),
                // rounded to 2 decimals. xymax is 110 percent of LowerBound, or of umax when that
                // is larger, rounded to whole thousands with halves to even. Example: LowerBound
                // 1000, UpperBound 600 and Rate 200 give umax 500 and xymax 1000; UpperBound 900
                // instead gives umax 2000 and xymax 2000.
                double xymax = System.Math.Round(Data.LowerBound * 1.1 / 1000) * 1000;

                if (umax > Data.LowerBound)
                    xymax = System.Math.Round(umax * 1.1 / 1000) * 1000;

                // подписи и метки
                ConfigureAxisTicks(area.Axis(StandardAxis.PrimaryX), font, umax, xymax); // ось X
                // Both axes, X just above and Y here, get the same fixed tick list: fifths of
                // xymax plus umax.
                ConfigureAxisTicks(area.Axis(StandardAxis.PrimaryY), font, umax, xymax); // ось Y
                area.Axis(StandardAxis.Depth).Visible = false;

                // текст оси X
                area.Axis(StandardAxis.PrimaryX).SetPredefinedTextLayout(PredefinedTextLayout.Rotated270);

                // режим отображения числовой шкалы
                area.Axis(StandardAxis.PrimaryX).ScaleMode = Xceed.Chart.Core.AxisScaleMode.Numeric;

                // координатная точка
                Xceed.Chart.Core.PointSeries point_series = (Xceed.Chart.Core.PointSeries)area.Series.Add(Xceed.Chart.Core.SeriesType.Point);
                point_series.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None;
                point_series.PointStyle = Xceed.Chart.Core.PointStyle.Ellipse;
                point_series.PointFillEffect.SetSolidColor(System.Drawing.Color.Black);
                point_series.Size = 1f;
                // The crossing point is added with umax for both coordinates and labelled
                // StringTable.bNT().
                point_series.AddPoint((double)umax, (double)umax, 0.0, StringTable.bNT());
                point_series.UseXValues = true;
                point_series.DataLabels.Format = StringTable.bNt();
                point_series.DataLabels.Text.Backplane.Visible = false;
                point_series.DataLabels.ArrowLength = 1;
                point_series.DataLabels.ArrowPointerLength = 0;

                // подпись горизонтальной оси
                Xceed.Chart.Standard.ChartLabel label = new ChartLabel();
                // The axis captions are chart-level labels placed by margins. Both format
                // Data.abde into their text: bNU for the horizontal caption and bNu for the
                // vertical one.
                label.Text = string.Format(StringTable.bNU(), Data.abde);
                label.HorizontalMargin = 50;
                label.VerticalMargin = 100;
                label.TextProps.VertAlign = VertAlign.Bottom;
                label.TextProps.Font = new System.Drawing.Font(StringTable.bNP(), 10.0f);
                label.TextProps.Backplane.Visible = false;
                chart.Labels.Add(label);

                // подпись вертикальной оси
                Xceed.Chart.Standard.ChartLabel label2;
                label2 = new ChartLabel();
                label2.Text = string.Format(StringTable.bNu(), Data.abde);
                label2.HorizontalMargin = 4;
                label2.VerticalMargin = 70;
                label2.TextProps.VertAlign = VertAlign.Bottom;
                label2.TextProps.HorzAlign = HorzAlign.Center;
                label2.TextProps.Font = new System.Drawing.Font(StringTable.bNP(), 10.0f);
                label2.TextProps.Backplane.Visible = false;
                // The vertical caption is turned 90 degrees so it runs along its axis.
                label2.TextProps.Orientation = 90;
                chart.Labels.Add(label2);

                // область графика
                DrawAxisLabels(area, xymax, umax, Data);

                // First hatched band: a fully transparent base along the diagonal from 0 to umax,
                // with the rise up to the Rate line stacked on it. Only the region between the
                // diagonal and the offset line, left of the crossing point, is filled.
                AddAreaPair(area, 0.0, 0, umax, umax, Data.Rate, 0.0, 0.0, umax);

                // Second band, right of the crossing point. The base follows the offset line from
                // umax to ComputeOffset(xymax, true) at xymax, and the stacked part adds the gap
                // up to xymax, so the band's top runs along the diagonal.
                AddAreaPair(area, umax, umax, ComputeOffset(Data, xymax, true), xymax, 0.0, umax, xymax - ComputeOffset(Data, xymax, true), xymax);

                // базовая прямая
                AddLineSeries(area, 0.0, 0.0, xymax, 0.0);

                // The offset line runs from Rate at 0 to ComputeOffset(xymax, true) at xymax; the
                // next call draws the line from the origin to ComputeOffset(xymax, false).
                AddLineSeries(area, Data.Rate, 0.0, ComputeOffset(Data, xymax, true), xymax);

                AddLineSeries(area, 0.0, 0.0, ComputeOffset(Data, xymax, false), xymax);

                // A three-point polyline runs from umax on one axis through the crossing point to
                // umax on the other, drawing the guide lines from the point to both axes.
                Xceed.Chart.Core.LineSeries line_series = (Xceed.Chart.Core.LineSeries)area.Series.Add(Xceed.Chart.Core.SeriesType.Line);
                line_series.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None;
                line_series.AddXYZ(umax, 0.0, 0.0);
                line_series.AddXYZ(umax, umax, 0.0);
                line_series.AddXYZ(0.0, umax, 0.0);
                line_series.UseXValues = true;
                // Every helper series in this class gets StringTable.ao() as its data-label
                // format.
                line_series.DataLabels.Format = StringTable.ao();
            }


            // The bitmap is produced in both branches, so invalid data still yields an image
            // carrying the message.
            System.Drawing.Bitmap image = new System.Drawing.Bitmap(((System.Windows.Forms.Control)chart).Width, ((System.Windows.Forms.Control)chart).Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
            chart.ImageExport.RenderToBitmap(image);

            return image;
        }


        /// <summary>
        /// Adds six annotated dimension marks to the Xceed scatter chart. Each mark combines an
        /// AddLineSeries segment, one or two AddShapeMarker cones and an AddTextPoint label, placed
        /// at fractions of umax or of the span from umax to xymax.
        /// </summary>
        public static void DrawAxisLabels(Xceed.Chart.Core.Chart chrt, double xymax, double umax, Bracket Data)
        {
            // Marker size and text offset, 1.38 percent of the range: 13.8 for an xymax of 1000.
            double step = xymax * 0.0138;

            // The first mark, at umax/2, spans from 0 to the line through the origin. It has cones
            // at both ends and bNV centred one step beside it.
            double y = umax / 2.0;
            double x1 = ComputeOffset(Data, y, false);
            AddLineSeries(chrt, x1, y, 0.0, y);
            AddShapeMarker(chrt, y, x1, step, true);
            AddShapeMarker(chrt, y, 0.0, step, false);
            AddTextPoint(chrt, y + step, x1 / 2.0, HorzAlign.Center, StringTable.bNV());

            // The second mark sits a third of the way from umax to xymax. It spans from the line
            // through the origin to the offset line, with its label at the midpoint.
            y = umax + (xymax - umax) / 3.0;
            x1 = ComputeOffset(Data, y, false);
            double x2 = ComputeOffset(Data, y, true);
            AddLineSeries(chrt, x1, y, x2, y);
            AddShapeMarker(chrt, y, x2, step, true);
            AddShapeMarker(chrt, y, x1, step, false);
            AddTextPoint(chrt, y + step, x1 + (x2 - x1) / 2.0, HorzAlign.Center, string.Format(StringTable.bNv(), StringTable.CachedString745()));

            // The third mark starts on the diagonal, where position and value are both y, and runs
            // four steps past it to a right-aligned bNW label.
            y = umax + (xymax - umax) * 5.0 / 12.0;
            x1 = y;
            x2 = x1 + step * 4.0;
            AddLineSeries(chrt, x1, y, x2, y);
            AddShapeMarker(chrt, y, x1, step, false);
            AddTextPoint(chrt, y, x2, HorzAlign.Right, StringTable.bNW());

            y = umax + (xymax - umax) * 2.0 / 3.0;
            // The fourth mark, two thirds of the way to xymax, starts midway between the offset
            // line and the diagonal. The checked conversions to long throw OverflowException for
            // out-of-range values. With LowerBound 1000, UpperBound 600, Rate 200, umax 500 and
            // xymax 1000: y = 833.3, left = 700, right = 833, x1 = 766.5, x2 = 888.2.
            long left = checked((long)System.Math.Round(ComputeOffset(Data, y, true)));
            long right = checked((long)System.Math.Round(y));
            x1 = left + checked(right - left) / 2.0;
            x2 = right + step * 4.0;
            AddLineSeries(chrt, x1, y, x2, y);
            AddShapeMarker(chrt, y, x1, step, false);
            AddTextPoint(chrt, y, x2, HorzAlign.Right, StringTable.bNw());

            // The fifth mark, at umax/2, starts midway between the diagonal and the offset line.
            // With the same example: left = 250, right = 350, x1 = 300, x2 = 405.2.
            y = umax / 2.0;
            left = checked((long)System.Math.Round(y));
            right = checked((long)System.Math.Round(ComputeOffset(Data, y, true)));
            x1 = left + checked(right - left) / 2.0;
            x2 = right + step * 4.0;
            AddLineSeries(chrt, x1, y, x2, y);
            AddShapeMarker(chrt, y, x1, step, false);
            AddTextPoint(chrt, y, x2, HorzAlign.Right, StringTable.bNX());

            // The sixth mark, at two thirds of umax, starts on the offset line. If that point is
            // within six steps of umax, the label moves to three steps past umax; otherwise it
            // goes five steps past the start. Example: y = 333.3 and x1 = 400 give a gap of 100,
            // which exceeds 82.8, so x2 = 469.
            y = umax * 2.0 / 3.0;
            x1 = ComputeOffset(Data, y, true);
            if (checked((long)System.Math.Round(umax - x1)) <= step * 6.0)
            {
                x2 = umax + step * 3.0;
            }
            else
            {
                x2 = x1 + step * 5.0;
            }
            AddLineSeries(chrt, x1, y, x2, y);
            AddShapeMarker(chrt, y, x1, step, false);
            AddTextPoint(chrt, y, x2, HorzAlign.Right, string.Format(StringTable.bNx(), StringTable.CachedString745()));
        }

        /// <summary>
        /// Adds one two-point line series. Each pair goes to AddXYZ in the order given with depth
        /// 0, with no legend entry and the shared ao() label format.
        /// </summary>
        public static void AddLineSeries(Xceed.Chart.Core.Chart chrt, double y1, double x1, double y2, double x2)
        {
            Xceed.Chart.Core.LineSeries line_series = (Xceed.Chart.Core.LineSeries)chrt.Series.Add(Xceed.Chart.Core.SeriesType.Line);
            line_series.AddXYZ(y1, x1, 0.0);
            line_series.AddXYZ(y2, x2, 0.0);
            line_series.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None;
            line_series.UseXValues = true;
            line_series.DataLabels.Format = StringTable.ao();
        }

        /// <summary>
        /// Adds a zero-size black point whose data label carries text. The label uses the 8-point
        /// font, no backplane, no arrow, and the given horizontal alignment.
        /// </summary>
        public static void AddTextPoint(Xceed.Chart.Core.Chart chrt, double x, double y, HorzAlign align, string text)
        {
            Xceed.Chart.Core.PointSeries point_series = (Xceed.Chart.Core.PointSeries)chrt.Series.Add(Xceed.Chart.Core.SeriesType.Point);
            // x and y are passed to AddPoint in reverse, so the y argument fills the place
            // AddLineSeries gives its first (y1) value.
            point_series.AddPoint(y, x, 0.0, text);
            point_series.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None;
            point_series.PointStyle = Xceed.Chart.Core.PointStyle.Ellipse;
            point_series.PointFillEffect.SetSolidColor(System.Drawing.Color.Black);
            point_series.Size = 0f;
            point_series.UseXValues = true;
            point_series.DataLabels.Format = StringTable.bNt();
            point_series.DataLabels.Text.Backplane.Visible = false;
            point_series.DataLabels.Text.HorzAlign = align;
            point_series.DataLabels.ArrowLength = 0;
            point_series.DataLabels.ArrowPointerLength = 0;
            point_series.DataLabels.Text.Font = new System.Drawing.Font(StringTable.bNP(), 8f);
        }

        /// <summary>
        /// Adds a cone-shaped marker of the given size: Cone when up is true, InvertedCone
        /// otherwise. Its centre is moved half a size away from the given y, down for up and up
        /// otherwise; for example, y = 100, size 13.8 and up give 93.1.
        /// </summary>
        public static void AddShapeMarker(Xceed.Chart.Core.Chart chrt, double x, double y, double size, bool up)
        {
            Xceed.Chart.Core.ShapeSeries shape_series = (Xceed.Chart.Core.ShapeSeries)chrt.Series.Add(Xceed.Chart.Core.SeriesType.Shape);
            shape_series.UseXValues = true;
            y = y + (up ? -size / 2.0 : size / 2.0);
            shape_series.AddShape(y, x, 0.0, size, size, 0.0);
            shape_series.ShapeStyle = up ? Xceed.Chart.Core.BarStyle.Cone : Xceed.Chart.Core.BarStyle.InvertedCone;
            shape_series.ShapeFillEffect.SetSolidColor(System.Drawing.Color.Black);
            shape_series.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None;
            shape_series.DataLabels.Format = StringTable.ao();
        }

        /// <summary>
        /// Value of a straight line: UpperBound/LowerBound times x, plus Rate when withRate is set.
        /// With LowerBound 1000, UpperBound 600 and Rate 200, x = 500 gives 300, or 500 with the
        /// rate. LowerBound must be non-zero; the scatter renderers check that it is positive
        /// before calling any helper that uses it.
        /// </summary>
        public static double ComputeOffset(Bracket Data, double x, bool withRate)
        {
            return Data.UpperBound * x / Data.LowerBound + (withRate ? Data.Rate : 0.0);
        }

        /// <summary>
        /// Adds two area series. s1 is fully transparent and runs through (x1, y1) and (x2, y2); s2
        /// is hatched and stacked on s1 through (x3, y3) and (x4, y4), so only the band between s1
        /// and the stacked sum shows. Each pair goes to AddXY in the order given.
        /// </summary>
        public static void AddAreaPair(Xceed.Chart.Core.Chart chrt, double x1, double y1, double x2, double y2, double x3, double y3, double x4, double y4)
        {
            Xceed.Chart.Core.AreaSeries s1 = (Xceed.Chart.Core.AreaSeries)chrt.Series.Add(Xceed.Chart.Core.SeriesType.Area);
            s1.MultiAreaMode = Xceed.Chart.Core.MultiAreaMode.Series;
            s1.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None;
            s1.AreaFillEffect.SetTransparencyPercent(100f);
            s1.DataLabels.Format = StringTable.ao();
            s1.UseXValues = true;
            s1.AddXY(x1, y1);
            s1.AddXY(x2, y2);

            Xceed.Chart.Core.AreaSeries s2 = (Xceed.Chart.Core.AreaSeries)chrt.Series.Add(Xceed.Chart.Core.SeriesType.Area);
            s2.MultiAreaMode = Xceed.Chart.Core.MultiAreaMode.Stacked;
            s2.Legend.Mode = Xceed.Chart.Core.SeriesLegendMode.None;
            s2.AreaFillEffect.SetPattern(System.Drawing.Drawing2D.HatchStyle.DarkUpwardDiagonal, System.Drawing.Color.White, System.Drawing.Color.Black);
            s2.DataLabels.Format = StringTable.ao();
            s2.UseXValues = true;
            s2.AddXY(x3, y3);
            s2.AddXY(x4, y4);
        }




        /// <summary>
        /// Создание диаграммы типа "гистограмма" рисованием на изображении
        /// </summary>
        public static System.Drawing.Bitmap get_Chart_Hist_NONWEB(int Width, int Height, string Title, System.Drawing.Font TitleFont, DatedValueCollection Data, string AxisFormat = "{0:#,###,###,###,##0}")
        {

            // Returns null for fewer than two points, because points are spaced by dividing the
            // plot width by Count - 1. Otherwise draws the title, filled areas, line, markers,
            // value and date labels and a value axis on a white image ten pixels wider than Width.
            System.Drawing.Bitmap Result;

            if (Data == null || Data.Count < 2)
            {
                Result = null;
                return Result;
            }

            int count = Data.Count;
            int num3 = count - 1;
            for (int num2 = 0; num2 <= num3; num2 = (num2 + 1))
            {
                if (double.IsNaN(Data.A(num2).abdc) || double.IsInfinity(Data.A(num2).abdc))
                {
                    Data.A(num2).abdc = 0.0;
                }
            }

            // The image is Width + 10 wide while the layout uses Width; the frame below spans the
            // full image.
            System.Drawing.Bitmap image = new System.Drawing.Bitmap((Width + 10), Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
            System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(image);
            graphics.Clear(System.Drawing.Color.White);


            int num4 = 0x10;
            // The title font is a fresh 16-point regular font in TitleFont's family. The caller's
            // font is left untouched, and only the replacements are disposed.
            TitleFont = new System.Drawing.Font(TitleFont.FontFamily, (float)num4, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);

            // разместить подпись графика
            System.Drawing.SizeF sizef2 = graphics.MeasureString(Title, TitleFont);
            // Shrinks the title one point at a time until it fits Width, disposing each discarded
            // font before making the next.
            while (sizef2.Width > Width)
            {
                TitleFont.Dispose();
                num4 = (num4 - 1);
                TitleFont = new System.Drawing.Font(TitleFont.FontFamily, (float)num4, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
                sizef2 = graphics.MeasureString(Title, TitleFont);
            }

            // The finally block disposes whichever title font is current, even if drawing throws.
            try
            {
                // область графика
                System.Drawing.Font font = new System.Drawing.Font(TitleFont.FontFamily, 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
                // sizef3 gives the label row height, sizef the width of the last value's label,
                // and sizef4 the width of the maximum value's label. These set the bands and
                // margins below.
                System.Drawing.SizeF sizef3 = graphics.MeasureString(StringTable.bNy(), font);
                System.Drawing.SizeF sizef = graphics.MeasureString(string.Format(AxisFormat, Data.A((Data.Count - 1)).abdc), font);
                System.Drawing.SizeF sizef4 = graphics.MeasureString(string.Format(AxisFormat, Data.Maximum()), font);

                // Layout: the title band is 1.6 title heights and the bottom band three label rows
                // for the dates. The left margin comes from the widest value label, and the right
                // margin from the last value label, which is printed right of the final point.
                // Example: Width 400 with margins of 58 and 48 leaves a plot 294 pixels wide.
                int num6 = (int)Math.Ceiling(sizef2.Height * 1.6);
                int num7 = (int)Math.Ceiling((double)(sizef3.Height * 3f));
                int num = (int)Math.Ceiling((double)sizef4.Width) + 8;
                int num5 = (int)Math.Ceiling((double)sizef.Width) + 8;

                int num8 = Width - num - num5;
                int num9 = Height - num6 - num7;

                graphics.DrawRectangle(FramePen, 1, 1, (Width + 10) - 2, (Height - 2));
                int x;
                int y;
                // Centres the title horizontally, or starts it at 0 if it is still wider than
                // Width, and centres it vertically in the title band.
                if (sizef2.Width > Width)
                {
                    x = 0;
                }
                else
                {
                    x = (int)Math.Ceiling((double)((Width - sizef2.Width) / 2f));
                }

                if (sizef2.Height > num6)
                {
                    y = 0;
                }
                else
                {
                    y = (int)Math.Ceiling((double)((num6 - sizef2.Height) / 2f));
                }

                // область подписи
                graphics.DrawString(Title, TitleFont, TitleBrush, x, y);


                // настроить параметры для столбиков
                double minval = Data.Minimum();
                // A positive minimum starts the scale at 0. Otherwise the floor of 110 percent of
                // the minimum is used, so -40 becomes -44 and 0 stays 0.
                if (minval > 0.0)
                {
                    minval = 0.0;
                }
                else
                {
                    minval = (int)Math.Floor(minval * 1.1);
                }
                double maxval = Data.Maximum();
                // All-zero data gets a top of 1, so the value range is never empty.
                if ((minval == 0.0) && (maxval == 0.0))
                {
                    maxval = 1.0;
                }

                // props receives the baseline row, the plot height, the minimum, and a top of the
                // ceiling of 110 percent of the maximum (1000 gives 1100). Its ToPixel gives the
                // row for each point here and for each axis label later.
                AxisScale props = new AxisScale((num6 + num9), num9, minval, Math.Ceiling(maxval * 1.1));


                // разместить столбики
                int num12 = (int)Math.Ceiling(num8 / ((double)(Data.Count - 1)));
                num8 = (num12 * (Data.Count - 1));

                System.Collections.ArrayList list = new System.Collections.ArrayList();
                int num14 = Data.Count - 1;
                for (int j = 0; j <= num14; j++)
                {
                    list.Add(new System.Drawing.Point((num + (j * num12)), props.ToPixel(Data.A(j).abdc)));
                }

                // Fill above the line: the points plus the two top corners of the plot close a
                // polygon painted with UpperFillBrush.
                System.Collections.ArrayList list3 = new System.Collections.ArrayList(list);
                System.Drawing.Point last = (System.Drawing.Point)list3[(list3.Count - 1)];
                list3.Add(new System.Drawing.Point(last.X, num6));
                System.Drawing.Point first = (System.Drawing.Point)list3[0];
                list3.Add(new System.Drawing.Point(first.X, num6));
                graphics.FillPolygon(UpperFillBrush, (System.Drawing.Point[])list3.ToArray(typeof(System.Drawing.Point)));

                // Fill below the line closes down to the baseline with AreaFillBrush. Both fills
                // come before DrawLines so the line stays on top.
                list3 = new System.Collections.ArrayList(list);
                last = (System.Drawing.Point)list3[(list3.Count - 1)];
                list3.Add(new System.Drawing.Point(last.X, (num6 + num9)));
                first = (System.Drawing.Point)list3[0];
                list3.Add(new System.Drawing.Point(first.X, (num6 + num9)));
                graphics.FillPolygon(AreaFillBrush, (System.Drawing.Point[])list3.ToArray(typeof(System.Drawing.Point)));
                graphics.DrawLines(LinePen, (System.Drawing.Point[])list.ToArray(typeof(System.Drawing.Point)));

                // For each point: a faint vertical grid line across the plot, a 5-pixel marker
                // square centred on the point, and its value label to the right, centred
                // vertically on it.
                int num13 = list.Count - 1;
                for (int j = 0; j <= num13; j++)
                {
                    System.Drawing.Point point2;
                    point2 = ((System.Drawing.Point)list[j]);
                    graphics.DrawLine(GridPen, point2.X, num6, point2.X, (num6 + num9));
                    graphics.DrawRectangle(MarkerPen, (point2.X - 2), (point2.Y - 2), 5, 5);
                    graphics.DrawString(string.Format(AxisFormat, Data.A(j).abdc), font, TextBrush, (point2.X + 4), (point2.Y - (int)(font.Height / 2)));
                }


                // разместить оси координат
                graphics.DrawLine(AxisPen, num, (num6 + num9), (num + num8), (num6 + num9));
                // Draws ticks below each point and date labels centred under them, formatted with
                // StringTable.bNR() as in the Xceed variant.
                int num15 = list.Count - 1;
                for (int j = 0; j <= num15; j++)
                {
                    System.Drawing.Point point3;
                    point3 = ((System.Drawing.Point)list[j]);
                    graphics.DrawLine(AxisPen, point3.X, (num6 + num9), point3.X, (num6 + num9 + 3));
                    string text2 = Data.A(j).A.ToString(StringTable.bNR());
                    System.Drawing.SizeF sizef5 = graphics.MeasureString(text2, font);
                    graphics.DrawString(text2, font, TextBrush, (point3.X - (sizef5.Width / 2f)), (num6 + num9 + 8));
                }
                // Vertical axis at the left margin.
                graphics.DrawLine(AxisPen, num, num6, num, (num6 + num9));


                // разместить подписи вертикальной оси
                bool flag = false;
                // num17 is the label step from props.CeilingStep, given a minimum spacing of two
                // rows. num16 is the value being labelled and num18 the previous label's row;
                // num18's initial 2000 is overwritten before it is ever read.
                double num17 = props.CeilingStep((int)Math.Ceiling((double)(sizef3.Height * 2f)));
                double num16 = minval;
                int num18 = 2000;

                // Walks labels up from the baseline. When the next row passes the top, it is
                // clamped to the top once and labelled there, unless it lies within 1.5 rows of
                // the previous label; the next pass past the top ends the loop. A step of 0 or
                // less labels the baseline and then goes straight to this top check.
                y = (num6 + num9);
                while (y >= num6)
                {
                    graphics.DrawLine(AxisPen, (num - 3), y, num, y);
                    graphics.DrawString(string.Format(AxisFormat, num16), font, TextBrush, 2f, (y - (sizef3.Height / 2f)));
                    if (num17 > 0.0)
                    {
                        num16 += num17;
                        num18 = y;
                        y = props.ToPixel(num16);
                    }
                    else
                    {
                        num18 = y;
                        y = (num6 - 1);
                    }
                    if ((y < num6) && !flag)
                    {
                        y = num6;
                        flag = true;
                        if (((num18 - y) < (sizef3.Height * 1.5)))
                        {
                            break;
                        }
                    }
                }
            }
            finally
            {
                TitleFont.Dispose();
            }

            Result = image;
            return Result;
        }


        /// <summary>
        /// Создание круговой диаграммы рисованием на изображении
        /// </summary>
        public static System.Drawing.Bitmap get_Chart_TOL_NONWEB(int Width, int Height, string Title, System.Drawing.Font TitleFont, NamedValueCollection Data, string AxisFormat = "{0:#,###,###,###,##0}")
        {
            // Returns null for a null or empty collection. Otherwise draws the title, pie, legend
            // and share labels with GDI+ at exactly Width by Height; a non-positive total leaves
            // only the title on the image.
            System.Drawing.Bitmap Result;
            int num14 = 0;
            if (Data == null || Data.Count < 1)
            {
                Result = null;
                return Result;
            }

            int count = Data.Count;
            int num3 = count - 1;
            for (int num2 = 0; num2 <= num3; num2 = (num2 + 1))
            {
                if (double.IsNaN(Data.A(num2).abdd) || double.IsInfinity(Data.A(num2).abdd))
                {
                    Data.A(num2).abdd = 0.0;
                }
            }

            System.Drawing.Bitmap image = new System.Drawing.Bitmap(Width, Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
            System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(image);
            graphics.Clear(System.Drawing.Color.White);

            // The title font starts at 10 points in TitleFont's family and shrinks a point at a
            // time until the title fits Width.
            int num = 10;
            TitleFont = new System.Drawing.Font(TitleFont.FontFamily, (float)num, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);

            // размер заголовка
            System.Drawing.SizeF sizef8 = graphics.MeasureString(Title, TitleFont);
            while (sizef8.Width > Width)
            {
                TitleFont.Dispose();
                num = (num - 1);
                TitleFont = new System.Drawing.Font(TitleFont.FontFamily, (float)num, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
                sizef8 = graphics.MeasureString(Title, TitleFont);
            }

            // Legend and slice labels use a 7-point font and a solid black brush.
            System.Drawing.Font font = new System.Drawing.Font(TitleFont.FontFamily, 7f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            System.Drawing.Brush brush = new System.Drawing.SolidBrush(System.Drawing.Color.Black);
            // The title measured in this small font sets the bottom margin num11.
            System.Drawing.SizeF sizef2 = graphics.MeasureString(Title, font);

            // The pie's left edge is 8 pixels in. Its top is 8 pixels plus two title heights, or
            // just 8 when the title is blank.
            int x = 8;
            int num9 = (int)Math.Round((double)(8f + (sizef8.Height * 2f)));
            int num11 = (int)Math.Round((double)(sizef2.Height + 8f));
            if (Title.Trim().Length == 0)
            {
                num9 = 8;
            }

            // num14 is the legend column width: the widest formatted name plus 4 pixels, plus 30
            // for the 10-pixel swatch and the gap.
            int num12 = Data.Count - 1;
            for (int num2 = 0; num2 <= num12; num2 = (num2 + 1))
            {
                System.Drawing.SizeF sizef4 = graphics.MeasureString(string.Format(StringTable.CachedString784(), Data.A(num2).A), font);
                if (num14 < sizef4.Width)
                {
                    num14 = (int)Math.Round((double)sizef4.Width);
                }
            }
            num14 = (num14 + 4 + 30);

            try
            {
                int num3x;
                int num4;
                // The title is drawn only when non-blank, centred horizontally and 4 pixels from
                // the top.
                if (Title.Trim().Length > 0)
                {
                    if (sizef8.Width > Width)
                    {
                        num3x = 0;
                    }
                    else
                    {
                        num3x = (int)Math.Ceiling((double)((Width - sizef8.Width) / 2f));
                    }

                    num4 = 4;
                    graphics.DrawString(Title, TitleFont, TitleBrush, num3x, num4);
                }

                // The pie is a square whose side is the smaller of two values: the height left
                // after the top and bottom margins, and the width left of the legend. Example:
                // Height 300, top 40 and bottom 19 give 241; Width 400 with a 150-pixel legend
                // gives 242; the side is 241.
                int num15 = Height - num9 - num11;
                if ((Width - x - num14) < num15)
                {
                    num15 = (Width - x - num14);
                }
                System.Drawing.Rectangle rectangle = new System.Drawing.Rectangle(x, num9, num15, num15);
                // point is the pie centre and num5 its radius; slice labels are placed at 0.8 of
                // the radius.
                System.Drawing.Point point = new System.Drawing.Point(x + (int)(rectangle.Width / 2), num9 + (int)(rectangle.Height / 2));
                int num5 = (int)(num15 / 2);
                float num6 = 0f;
                // num6 accumulates swept degrees and num8 accumulates rounded shares.
                double num7 = Data.Total();
                double num8 = 0.0;
                if (num7 > 0.0)
                {
                    int num13 = Data.Count - 1;
                    for (int num2 = 0; num2 <= num13; num2 = (num2 + 1))
                    {
                        System.Drawing.Brush brush2;
                        // The colour index clamps to the last palette entry (UBound gives 13 for
                        // the 14 colours), so the fifteenth and later slices reuse it.
                        if (num2 > Information.UBound(PaletteColors, 1))
                        {
                            brush2 = new System.Drawing.SolidBrush(PaletteColors[Information.UBound(PaletteColors, 1)]);
                        }
                        else
                        {
                            brush2 = new System.Drawing.SolidBrush(PaletteColors[num2]);
                        }
                        // A slice's angle is its value's share of 360 degrees. Legend rows are 15
                        // pixels apart, with the swatch at the column start and the name 10 pixels
                        // to its right.
                        float single2 = (float)((360.0 * Data.A(num2).abdd) / num7);
                        graphics.FillPie(brush2, rectangle, num6, single2);
                        num6 += single2;
                        graphics.DrawString(string.Format(StringTable.CachedString784(), Data.A(num2).A), font, brush, (float)(Width - num14 + 10), (float)(num9 + (num2 * 15) + 2));
                        graphics.FillRectangle(brush2, new System.Drawing.Rectangle(Width - num14, num9 + (num2 * 15), 10, 15));
                    }

                    // If the slices swept less than 0.0001 degrees in total, the whole image,
                    // title and legend included, is cleared to white.
                    if (num6 < 0.0001)
                    {
                        graphics.Clear(System.Drawing.Color.White);
                    }
                    else
                    {
                        // The second pass places labels. num6 is not reset, so angles start from
                        // the first pass's sum of about 360 degrees, which cos and sin treat like
                        // 0.
                        int num10 = Data.Count - 1;
                        for (int num2 = 0; num2 <= num10; num2 = (num2 + 1))
                        {
                            float single3 = (float)((360.0 * Data.A(num2).abdd) / num7);
                            // Converts the slice's mid-angle from degrees to radians.
                            double num17 = ((num6 + (single3 / 2f)) / 180f) * 3.1415926535897931;
                            // Shares are rounded to 4 decimals, and the last one takes the
                            // rounding difference so the shares add up to 1; three equal values
                            // give 0.3333, 0.3333 and 0.3334. Each label formats the share and the
                            // raw value with StringTable.bNZ().
                            double num18 = (double)(Data.A(num2).abdd / num7);
                            num18 = Math.Round(num18, 4);
                            num8 += num18;
                            if ((num2 == (Data.Count - 1)) && (num8 != 1.0))
                            {
                                num18 += 1.0 - num8;
                            }
                            graphics.DrawString(string.Format(StringTable.bNZ(), num18, Data.A(num2).abdd), font, brush, (float)(point.X + ((0.8 * num5) * Math.Cos(num17))), (float)(point.Y + ((0.8 * num5) * Math.Sin(num17))));
                            num6 += single3;
                        }
                    }
                }
            }
            finally
            {

                TitleFont.Dispose();

            }

            Result = image;
            return Result;
        }

        /// <summary>
        /// Создание диаграммы по граничным значениям рисованием на изображении
        /// </summary>
        public static System.Drawing.Bitmap DrawScatterBitmap(int Width, int Height, string Title, System.Drawing.Font TitleFont, Bracket Data)
        {
            // Draws the scatter diagram directly with GDI+ and always returns a bitmap; invalid
            // Bracket values give a centred message. Otherwise the layout is computed here, and
            // drawing is handed to DrawHatchedArea, then DrawAxisGrid, the point label and
            // DrawAxisScales, each painting over the previous ones.
            System.Drawing.Bitmap image = new System.Drawing.Bitmap(Width, Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
            System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(image);
            graphics.Clear(System.Drawing.Color.White);
            checked
            {
                graphics.DrawRectangle(FramePen, 1, 1, Width - 2, Height - 2);
            }
            // Same validity test as RenderScatterDiagram; the StringTable.bNs() message is centred
            // in a 12-point font.
            if (Data.LowerBound <= 0 || Data.Rate <= 0 || Data.UpperBound <= 0 || Data.LowerBound - Data.UpperBound == 0)
            {
                string text = StringTable.bNs();
                System.Drawing.Font font = new System.Drawing.Font(StringTable.bNP(), 12f);
                System.Drawing.SizeF sizef = graphics.MeasureString(text, font);
                graphics.DrawString(text, font, TextBrush, (float)System.Math.Round((double)((Width - sizef.Width) / 2f)), (float)System.Math.Round((double)((Height - sizef.Height) / 2f)));
            }
            else
            {
                // Расчитать размер области отображения графика
                double FMax = System.Math.Round((Data.LowerBound * Data.Rate / (Data.LowerBound - Data.UpperBound)), 2);
                // FMax and xymax are computed exactly as umax and xymax are in
                // RenderScatterDiagram.
                double xymax = System.Math.Round(Data.LowerBound * 1.1 / 1000) * 1000;

                if (FMax > Data.LowerBound)
                    xymax = System.Math.Round(FMax * 1.1 / 1000) * 1000;

                // The title font starts at 16 points and shrinks until the title fits Width, as in
                // the histogram.
                int num4 = 16;

                TitleFont = new System.Drawing.Font(TitleFont.FontFamily, (float)num4, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
                System.Drawing.SizeF sizef = graphics.MeasureString(Title, TitleFont);
                while (sizef.Width > Width)
                {
                    TitleFont.Dispose();
                    num4 = (num4 - 1);
                    TitleFont = new System.Drawing.Font(TitleFont.FontFamily, (float)num4, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
                    sizef = graphics.MeasureString(Title, TitleFont);
                }

                System.Drawing.Font font = new System.Drawing.Font(TitleFont.FontFamily, 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
                // The text of xymax, the largest tick value, sets both side margins and the bottom
                // band height.
                System.Drawing.SizeF sizef2 = graphics.MeasureString(xymax.ToString(), font);

                // The title band is 1.6 title heights, and the plot width and height are what
                // remain after the margins. K0 and K1 are pixels per unit horizontally and
                // vertically, so the plot spans xymax units both ways but need not be square in
                // pixels. Example: a 300-pixel plot width and xymax 1000 give K0 = 0.3.
                int num = (int)System.Math.Ceiling((sizef.Height * 1.6));
                graphics.DrawString(Title, TitleFont, TitleBrush, (float)System.Math.Ceiling((double)((Width - sizef.Width) / 2f)), (float)System.Math.Ceiling((double)((num - sizef.Height) / 2f)));
                int num2 = (int)System.Math.Ceiling((double)(sizef2.Height * 3f));
                int num3 = (int)System.Math.Ceiling((double)sizef2.Width) + 8;
                int num5 = (int)System.Math.Ceiling((double)sizef2.Width) + 8;
                int Width2 = Width - num3 - num5;
                int Height2 = Height - num - num2;
                double K0 = (double)Width2 / xymax;
                double K1 = (double)Height2 / xymax;
                DrawHatchedArea(graphics, num3, num, Height2, Width2, Data, xymax, FMax, K0, K1);
                // font is passed by ref and DrawAxisGrid replaces it with a 10-point font, so
                // DrawAxisScales receives that larger font.
                DrawAxisGrid(xymax, FMax, K0, K1, num3, num, Height2, Width2, Height, graphics, ref font, sizef2, Data.abde);

                System.Drawing.Font font2 = new System.Drawing.Font(TitleFont.FontFamily, 12f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
                System.Drawing.SizeF sizef3 = graphics.MeasureString(StringTable.bNT(), font2);
                checked
                {
                    // The bNT label is placed so its lower-right corner touches the crossing
                    // point.
                    graphics.DrawString(StringTable.bNT(), font2, TextBrush, num3 + ScaleToPixels(FMax, K0) - sizef3.Width, num + Height2 - ScaleToPixels(FMax, K1) - sizef3.Height);
                }
                DrawAxisScales(graphics, FMax, xymax, num3, num, Height2, K0, K1, Data, font, Width2);
            }

            return image;
        }

        /// <summary>
        /// Округление произведения до целого
        /// </summary>
        public static int ScaleToPixels(double x, double y)
        {
            // Rounds the product, halves to even, and converts it to int inside checked, so a
            // result outside the int range throws OverflowException. Callers pass 1.0 as y to use
            // it as plain rounding. Example: 500 × 0.3 gives 150.
            return checked((int)System.Math.Round((x * y)));
        }

        /// <summary>
        /// Draws both axes with their tick labels and grid lines, an arrow with a caption on the
        /// vertical axis, and a centred caption under the plot. Xmax receives xymax, Ymax the
        /// crossing value, and Format the Bracket's abde, which fills both captions.
        /// </summary>
        public static void DrawAxisGrid(double Xmax, double Ymax, double K0, double K1, int dX, int dY, int Height2, int Width2, int Height, System.Drawing.Graphics GR, ref System.Drawing.Font axisfont, System.Drawing.SizeF axissize, string Format)
        {
            System.Collections.ArrayList point_list = new System.Collections.ArrayList();
            int n = 5;
            double t1 = 0;
            double t2 = 0;
            // Ticks are the multiples of Xmax/5 rounded to whole units, with the crossing value
            // inserted after the tick that starts the interval holding it. Example: Xmax 1000 and
            // Ymax 500 give 200, 400, 500, 600, 800, 1000. For j = 4 the interval ends at Xmax;
            // otherwise it ends at the next multiple.
            double step = System.Math.Round(Xmax / n);

            int num5 = n;
            int j = 1;
            while (j <= num5)
            {
                t1 = j * step;
                if ((j + 1) != n)
                {
                    t2 = ((j + 1)) * step;
                }
                else
                {
                    t2 = Xmax;
                }
                // Each TickLabel stores the same value scaled by K0 and by K1, so one list serves
                // both axes.
                point_list.Add(new TickLabel(new System.Drawing.Point((int)System.Math.Round((t1 * K0)), (int)System.Math.Round((t1 * K1))), t1));
                if (Ymax >= t1 && Ymax < t2)
                {
                    point_list.Add(new TickLabel(new System.Drawing.Point((int)System.Math.Round((Ymax * K0)), (int)System.Math.Round((Ymax * K1))), Ymax));
                }
                j++;
            }

            checked
            {
                // Horizontal axis along the plot's bottom edge.
                GR.DrawLine(AxisPen, dX, Height2 + dY, dX + Width2, Height2 + dY);
            }
            int num4 = point_list.Count - 1;
            j = 0;
            System.Drawing.Point point = default(System.Drawing.Point);
            string text;
            System.Drawing.SizeF sizef;
            // For each tick: a 3-pixel mark below the axis, the label centred 8 pixels under it,
            // and a vertical grid line over the plot.
            while (j <= num4)
            {
                TickLabel temp1;
                temp1 = (TickLabel)point_list[j];
                point = temp1.Position;
                checked
                {
                    GR.DrawLine(AxisPen, dX + point.X, Height2 + dY, dX + point.X, Height2 + dY + 3);
                }
                text = temp1.Value.ToString();
                sizef = GR.MeasureString(text, axisfont);
                checked
                {
                    GR.DrawString(text, axisfont, TextBrush, dX + point.X - sizef.Width / 2f, (float)(Height2 + dY + 8));
                }
                checked
                {
                    GR.DrawLine(GridPen, dX + point.X, dY, dX + point.X, Height2 + dY);
                }
                j++;
            }
            // Vertical axis along the left margin.
            GR.DrawLine(AxisPen, dX, dY, dX, checked(Height2 + dY));
            int num3 = point_list.Count - 1;
            j = 0;

            // The same ticks go on the vertical axis: each label sits at x = 2, centred on its row
            // using the precomputed axissize height, with a horizontal grid line. Position.Y is
            // measured upward from the baseline.
            while (j <= num3)
            {
                TickLabel temp1;
                temp1 = (TickLabel)point_list[j];
                point = temp1.Position;
                checked
                {
                    GR.DrawLine(AxisPen, dX - 3, Height2 + dY - point.Y, dX, Height2 + dY - point.Y);
                }
                text = temp1.Value.ToString();
                GR.MeasureString(text, axisfont);
                GR.DrawString(text, axisfont, TextBrush, 2f, checked(Height2 + dY - point.Y) - axissize.Height / 2f);
                checked
                {
                    GR.DrawLine(GridPen, dX, Height2 + dY - point.Y, dX + Width2, Height2 + dY - point.Y);
                }
                j++;
            }
            // After the loops, point holds the last tick in the list, so the arrow runs 20 pixels
            // up from that tick's row.
            int x = dX;
            int y = checked(Height2 + dY - point.Y - 20);
            GR.DrawLine(AxisPen, x, checked(Height2 + dY - point.Y), x, y);
            // ArrowDirection.Down puts the base 8 pixels below the tip, so on screen the head
            // points up.
            DrawArrowHead(GR, x, y, ArrowDirection.Down);
            // The ref font is replaced with a 10-point font, which the caller keeps after return.
            axisfont = new System.Drawing.Font(axisfont.FontFamily, 10f);
            // The bNu caption goes right of the arrow, vertically centred on its tip. The bNU
            // caption is centred under the plot, 2 pixels above the image bottom.
            string text2 = string.Format(StringTable.bNu(), Format);
            System.Drawing.SizeF sizef2 = GR.MeasureString(text2, axisfont);
            GR.DrawString(text2, axisfont, TextBrush, (float)checked(x + 10), (float)(y - System.Math.Round((double)(sizef2.Height / 2f))));
            text2 = string.Format(StringTable.bNU(), Format);
            sizef2 = GR.MeasureString(text2, axisfont);
            GR.DrawString(text2, axisfont, TextBrush, (float)(dX + System.Math.Round((double)((Width2 - sizef2.Width) / 2f))), Height - sizef2.Height - 2f);
        }

        /// <summary>
        /// Draws six labelled annotation arrows matching the marks DrawAxisLabels adds on the Xceed
        /// chart. It uses the same fractions of FMax and Xmax and ScaleToPixels for every
        /// coordinate.
        /// </summary>
        public static void DrawAxisScales(System.Drawing.Graphics GR, double FMax, double Xmax, int dX, int dY, int Height2, double K0, double K1, Bracket Data, System.Drawing.Font axisfont, int Width2)
        {
            // The first arrow, at FMax/3, runs from the baseline to the line through the origin.
            // It has heads at both ends, with bNV to its right, centred on the span.
            double num = FMax / 3;
            int num2 = checked(dX + ScaleToPixels(num, K0));
            int num3 = 0;
            int num4 = ScaleToPixels(ComputeOffset(Data, num, false), K1);
            int num5 = checked(dY + Height2 - num3);
            int num6 = checked(dY + Height2 - num4);
            GR.DrawLine(AxisPen, num2, num5, num2, num6);
            DrawArrowHead(GR, num2, num5, ArrowDirection.Up);
            DrawArrowHead(GR, num2, num6, ArrowDirection.Down);
            string text = StringTable.bNV();
            System.Drawing.SizeF sizef = GR.MeasureString(text, axisfont);
            checked
            {
                GR.DrawString(text, axisfont, TextBrush, (float)(num2 + 2), (float)(num5 - ScaleToPixels((double)((sizef.Height + num5 - num6) / 2f), 1.0)));
            }
            // The second arrow sits a third of the way from FMax to Xmax and runs from the line
            // through the origin to the offset line. num is recomputed from the rounded pixel
            // column so both line values belong to the column actually drawn.
            num = FMax + (Xmax - FMax) / 3;
            num2 = checked(dX + ScaleToPixels(num, K0));
            num = checked(num2 - dX) / K0;
            num3 = ScaleToPixels(ComputeOffset(Data, num, false), K1);
            num5 = checked(dY + Height2 - num3);
            num4 = ScaleToPixels(ComputeOffset(Data, num, true), K1);
            num6 = checked(dY + Height2 - num4);
            GR.DrawLine(AxisPen, num2, num5, num2, num6);
            DrawArrowHead(GR, num2, num5, ArrowDirection.Up);
            DrawArrowHead(GR, num2, num6, ArrowDirection.Down);
            text = StringTable.bNz();
            sizef = GR.MeasureString(text, axisfont);
            // If the bNz label would run past the plot's right edge, the bNv text formatted with
            // CachedString745() is used instead.
            if (num2 + 2 + sizef.Width >= Width2 + dX)
            {
                text = string.Format(StringTable.bNv(), StringTable.CachedString745());
            }

            sizef = GR.MeasureString(text, axisfont);
            checked
            {
                GR.DrawString(text, axisfont, TextBrush, (float)(num2 + 2), (float)(num5 - ScaleToPixels((double)((sizef.Height + num5 - num6) / 2f), 1.0)));
            }
            // The third arrow is 20 pixels left of the second and rises 30 pixels from the
            // diagonal, where value equals position, with bNW centred above it.
            num2 = checked(num2 - 20);
            num = checked(num2 - dX) / K0;
            num3 = ScaleToPixels(num, K1);
            num5 = checked(dY + Height2 - num3);
            num6 = checked(num5 - 30);
            GR.DrawLine(AxisPen, num2, num5, num2, num6);
            DrawArrowHead(GR, num2, num5, ArrowDirection.Up);
            text = StringTable.bNW();
            sizef = GR.MeasureString(text, axisfont);
            GR.DrawString(text, axisfont, TextBrush, (float)checked(num2 - ScaleToPixels((double)(sizef.Width / 2f), 1.0)), num6 - sizef.Height);
            // The fourth arrow, halfway between FMax and Xmax, starts midway between the offset
            // line and the diagonal and ends 30 pixels above the diagonal. bNw sits above it,
            // shifted left by two thirds of its width.
            num = FMax + (Xmax - FMax) / 2;
            num2 = checked(dX + ScaleToPixels(num, K0));
            int num7 = ScaleToPixels(ComputeOffset(Data, num, true), K1);
            int num8 = ScaleToPixels(num, K1);
            checked
            {
                num5 = dY + Height2 - (num7 + ScaleToPixels((num8 - num7) / 2.0, 1.0));
                num6 = dY + Height2 - num8 - 30;
            }
            GR.DrawLine(AxisPen, num2, num5, num2, num6);
            DrawArrowHead(GR, num2, num5, ArrowDirection.Up);
            text = StringTable.bNw();
            sizef = GR.MeasureString(text, axisfont);
            GR.DrawString(text, axisfont, TextBrush, (float)checked(num2 - ScaleToPixels((double)(sizef.Width * 2f / 3f), 1.0)), num6 - sizef.Height);
            // The fifth arrow, at FMax/3, starts midway between the diagonal and the offset line
            // and ends midway between the offset line and the FMax row, with bNX above it.
            num = FMax / 3;
            num2 = checked(dX + ScaleToPixels(num, K0));
            num7 = ScaleToPixels(num, K1);
            num8 = ScaleToPixels(ComputeOffset(Data, num, true), K1);
            num5 = checked(dY + Height2 - (num7 + ScaleToPixels((num8 - num7) / 2.0, 1.0)));
            text = StringTable.bNX();
            sizef = GR.MeasureString(text, axisfont);
            num6 = checked(dY + Height2 - (num8 + ScaleToPixels((ScaleToPixels(FMax, K1) - num8) / 2.0, 1.0)));
            GR.DrawLine(AxisPen, num2, num5, num2, num6);
            DrawArrowHead(GR, num2, num5, ArrowDirection.Up);
            GR.DrawString(text, axisfont, TextBrush, (float)checked(num2 - ScaleToPixels((double)(sizef.Width / 2f), 1.0)), num6 - sizef.Height);
            // The sixth arrow, at two thirds of FMax, rises from the offset line. If the gap from
            // the offset line to the FMax row, less one label height, is 30 pixels or less, it
            // stops half a label height above the FMax row. Otherwise it ends 30 pixels above its
            // start.
            num = FMax * 2 / 3;
            num2 = checked(dX + ScaleToPixels(num, K0));
            num3 = ScaleToPixels(ComputeOffset(Data, num, true), K1);
            num5 = checked(dY + Height2 - num3);
            text = string.Format(StringTable.bNx(), StringTable.CachedString745());
            sizef = GR.MeasureString(text, axisfont);
            int num9 = ScaleToPixels(FMax, K1);
            if (checked((int)Math.Round((double)(num9 - sizef.Height - num3))) <= 30)
            {
                num6 = checked((int)Math.Round((double)(dY + Height2 - (num9 + sizef.Height / 2f))));
            }
            else
            {
                num6 = checked(num5 - 30);
            }
            GR.DrawLine(AxisPen, num2, num5, num2, num6);
            DrawArrowHead(GR, num2, num5, ArrowDirection.Up);
            GR.DrawString(text, axisfont, TextBrush, (float)checked(num2 - ScaleToPixels((double)(sizef.Width / 2f), 1.0)), num6 - sizef.Height);
        }

        /// <summary>
        /// Fills a black triangle with its tip at (PX, PY) and an 8-pixel-wide base 8 pixels away.
        /// The direction names which side the base lies on in pixel coordinates, so Down draws a
        /// head pointing up on screen and Right one pointing left.
        /// </summary>
        public static void DrawArrowHead(System.Drawing.Graphics GR, int PX, int PY, ArrowDirection aADIR)
        {
            System.Collections.ArrayList points_array = new System.Collections.ArrayList();
            points_array.Add(new System.Drawing.Point(PX, PY));
            ArrowDirection direction = aADIR;
            switch (direction)
            {
                case ArrowDirection.Down:
                    points_array.Add(checked(new System.Drawing.Point(PX - 4, PY + 8)));
                    points_array.Add(checked(new System.Drawing.Point(PX + 4, PY + 8)));
                    break;
                case ArrowDirection.Up:
                    points_array.Add(checked(new System.Drawing.Point(PX - 4, PY - 8)));
                    points_array.Add(checked(new System.Drawing.Point(PX + 4, PY - 8)));
                    break;
                case ArrowDirection.Left:
                    points_array.Add(checked(new System.Drawing.Point(PX - 8, PY - 4)));
                    points_array.Add(checked(new System.Drawing.Point(PX - 8, PY + 4)));
                    break;
                case ArrowDirection.Right:
                    points_array.Add(checked(new System.Drawing.Point(PX + 8, PY - 4)));
                    points_array.Add(checked(new System.Drawing.Point(PX + 8, PY + 4)));
                    break;
            }
            GR.FillPolygon(new System.Drawing.SolidBrush(System.Drawing.Color.Black), (System.Drawing.Point[])points_array.ToArray(typeof(System.Drawing.Point)));
        }

        /// <summary>
        /// Paints the two hatched triangles between the diagonal and the offset line, one on each
        /// side of the crossing point. It then draws the diagonal, the offset line, the line
        /// through the origin, the guide lines from the point to both axes, and a 6-pixel dot on
        /// the point.
        /// </summary>
        public static void DrawHatchedArea(System.Drawing.Graphics GR, int dX, int dY, int Height2, int Width2, Bracket Data, double Xmax, double FMax, double K0, double K1)
        {
            // px and py are the crossing point's pixel offsets from the plot's lower-left corner.
            int px = ScaleToPixels(FMax, K0);
            int py = ScaleToPixels(FMax, K1);
            System.Drawing.Brush hatch = new System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DarkUpwardDiagonal, System.Drawing.Color.White, System.Drawing.Color.Black);
            System.Collections.ArrayList points_array = new System.Collections.ArrayList();
            checked
            {
                points_array.Add(new System.Drawing.Point(dX, dY + Height2));
                points_array.Add(new System.Drawing.Point(dX, dY + Height2 - ScaleToPixels(Data.Rate, K1)));
                points_array.Add(new System.Drawing.Point(dX + px, dY + Height2 - py));
                GR.FillPolygon(hatch, (System.Drawing.Point[])points_array.ToArray(typeof(System.Drawing.Point)));
                points_array = new System.Collections.ArrayList();
                points_array.Add(new System.Drawing.Point(dX + px, dY + Height2 - py));
                // The plot's top-right corner is the diagonal's value at Xmax, since the plot
                // spans Xmax units on both axes.
                points_array.Add(new System.Drawing.Point(dX + Width2, dY));
                points_array.Add(new System.Drawing.Point(dX + Width2, dY + Height2 - ScaleToPixels(ComputeOffset(Data, Xmax, true), K1)));
                GR.FillPolygon(hatch, (System.Drawing.Point[])points_array.ToArray(typeof(System.Drawing.Point)));
                GR.DrawLine(AxisPen, dX, dY + Height2, dX + Width2, dY);
                GR.DrawLine(AxisPen, dX, dY + Height2 - ScaleToPixels(Data.Rate, K1), dX + Width2, dY + Height2 - ScaleToPixels(ComputeOffset(Data, Xmax, true), K1));
                GR.DrawLine(AxisPen, dX, dY + Height2, dX + Width2, dY + Height2 - ScaleToPixels(ComputeOffset(Data, Xmax, false), K1));
                GR.DrawLine(AxisPen, dX, dY + Height2 - py, dX + px, dY + Height2 - py);
                GR.DrawLine(AxisPen, dX + px, dY + Height2 - py, dX + px, dY + Height2);
                GR.FillEllipse(new System.Drawing.SolidBrush(System.Drawing.Color.Black), dX + px - 3, dY + Height2 - py - 3, 6, 6);
            }
        }


        /// <summary>
        /// Sets fixed major ticks for one Xceed axis by the same rule as DrawAxisGrid: multiples of
        /// boundary/5, plus base_part when it falls inside one of the intervals. Here base_part is
        /// added before the interval's start tick, so a boundary of 1000 and a base_part of 500
        /// give 200, 500, 400, 600, 800, 1000.
        /// </summary>
        public static void ConfigureAxisTicks(Xceed.Chart.Core.Axis oAxis, System.Drawing.Font axisfont, double base_part, double boundary)
        {
            // подписи
            oAxis.Text.Font = axisfont;
            oAxis.SetMajorShowAtWall(Xceed.Chart.Core.ChartWallType.Back, true);

            // отключить масштаб и выставить фиксированные метки
            oAxis.NumericScale.MajorTickMode = Xceed.Chart.Core.MajorTickModeNumeric.FromList;
            // The tick list is cleared first, so only the ticks added below remain in FromList
            // mode.
            oAxis.MajorTicks.Clear();

            int parts = 5;
            double t1 = 0;
            double t2 = 0;
            double step = System.Math.Round(boundary / parts);
            for (int j = 1; j <= parts; j++)
            {
                t1 = j * step;
                if ((j + 1) != parts)
                {
                    t2 = ((j + 1)) * step;
                }
                else
                {
                    t2 = boundary;
                }
                if (base_part >= t1 && base_part < t2)
                {
                    oAxis.MajorTicks.Add(base_part);
                }
                oAxis.MajorTicks.Add(t1);
            }
        }


        // метод возвращает заливку для сектора диаграммы
        public static Xceed.Chart.Standard.FillEffect CreateFillEffect(int step, bool paint = true)
        {
            // Returns a new solid fill for a slice rank. When paint is set it is a palette colour
            // clamped to the last entry; otherwise it is white or gray by rank parity, with rank 0
            // white and rank 1 gray.
            Xceed.Chart.Standard.FillEffect highlight = new Xceed.Chart.Standard.FillEffect();

            if (paint)
            {
                highlight.SetSolidColor(PaletteColors[Math.Min(step, PaletteColors.Length - 1)]);
            }
            else
            {
                highlight.SetSolidColor(AlternateColors[step % 2]);
            }

            return highlight;
        }

        // метод сокращает слишком длинный текст
        public static string TruncateText(string s, int size)
        {
            // Keeps the first size characters and appends StringTable.bNY(); strings of size
            // characters or fewer are returned unchanged. Example: 35 characters with size 30 give
            // the first 30 plus that suffix.
            string Result;

            if (s.Length > size)
            {
                Result = s.Remove(size, (s.Length - size)).Insert(size, StringTable.bNY());
            }
            else
            {
                Result = s;
            }

            return Result;
        }

        /// <summary>
        /// Pairs a tick value with its pixel offsets from the plot's lower-left corner.
        /// DrawAxisGrid reads X for the horizontal axis and Y, measured upward, for the vertical
        /// one.
        /// </summary>
        public class TickLabel
        {
            public System.Drawing.Point Position;
            public double Value;

            public TickLabel(System.Drawing.Point position, double value)
            {
                this.Position = position;
                Value = value;
            }
        }

        /// <summary>
        /// Names the side on which DrawArrowHead places the triangle's base relative to its tip, in
        /// pixel coordinates where y grows downward.
        /// </summary>
        public enum ArrowDirection : int
        {
            Down = 0,
            Up = 1,
            Left = 2,
            Right = 3,
        }
    }
}
