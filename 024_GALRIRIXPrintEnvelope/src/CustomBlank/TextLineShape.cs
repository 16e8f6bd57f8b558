/*
 * Draws and edits one text line of a field on a parent control that must be both an IView and a
 * Control. Mouse positions arrive in pixels, and TransformPoint converts them to millimetres at
 * the given zoom. Hit and HitNode test the line's rectangle and its two end handles, and Update
 * moves or stretches the line according to Moving, Resizing and the handle last hit. Changes go
 * through the TextLineLocation setters; their OnChange, like the field's, is handled by selecting
 * this shape and invalidating the parent, so edits lead to a repaint through Paint.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    public class TextLineShape
    {
        private String _Title = String.Empty;
        private PointF _StartPoint = PointF.Empty;
        /// <summary>
        /// Side length of a square resize handle, in the same millimetre units as the line.
        /// </summary>
        public static float SIZE_NODE = 1.6F;

        /// <summary>
        /// The line's rectangle, starting at X, Y and measuring Length by MaxFontHeight; it is used
        /// for hit tests and as the text layout box.
        /// </summary>
        public RectangleF Bounds
        {
            get
            {
                return new RectangleF(TextLocation.X, TextLocation.Y, TextLocation.Length, Specification.MaxFontHeight);
            }
        }
        public float X
        {
            get
            {
                return TextLocation.X;
            }
            set
            {
                TextLocation.X=value;
            }
        }

        public float Y
        {
            get
            {
                return TextLocation.Y;
            }
            set
            {
                TextLocation.Y = value;
            }
        }

        public float Length
        {
            get
            {
                return TextLocation.Length;
            }
            set
            {
                TextLocation.Length = value;
            }
        }

        /// <summary>
        /// Call when a drag starts: Update measures each movement from this point and moves the
        /// point along as the drag goes on.
        /// </summary>
        public void UpdateStartPoint(Point point, PointF scale)
        {
            _StartPoint = TransformPoint(point, scale);
        }

        private bool _Resizing = false;
        public bool Resizing
        {
            get
            {
                return _Resizing;
            }
            // Moving and Resizing exclude each other: switching one on switches the other off.
            set
            {
                if (value)
                {
                    _Moving = false;
                }
                _Resizing = value;
            }
        }

        private Boolean _Moving=false;
        public Boolean Moving
        {
            get
            {
                return _Moving;
            }
            set
            {
                if (value)
                {
                    _Resizing = false;
                }
                _Moving = value;
            }
        }

        /// <summary>
        /// Handle rectangles are rebuilt only when the shape is painted selected, in single
        /// selection, and is not a PostIndexSpecification; before the first such paint, HitNode
        /// finds nothing. _CurrentNode is the last handle hit, 0 for left and 1 for right, or -1
        /// before any hit.
        /// </summary>
        private RectangleF[] _Nodes;
        private int _CurrentNode = -1;

        private IView _Parent;
        private IFieldSpecification _Spec;
        private ITextLineLocation _TextL;

        public IFieldSpecification Specification
        {
            get
            {
                return _Spec;
            }
        }
        

        public TextLineShape(
            IView parent,
            String title,
            IFieldSpecification spec,
            ITextLineLocation textLocation)
        {
            _Parent = parent;
            _Title = title;
            _Spec = spec;
            _TextL = textLocation;
            TextLocation.OnChange += _TextL_OnChange;
            _Spec.OnChange += _TextL_OnChange;
        }

        

        /// <summary>
        /// Converts the pixel point to millimetres and tests it against Bounds.
        /// </summary>
        public Boolean Hit(Point point, PointF scale)
        {
            PointF p = TransformPoint(point, scale);
            return Bounds.Contains(p);
        }

        public Boolean HitNode(Point point, PointF scale)
        {
            if (_Nodes == null)
                return false;
            PointF p = TransformPoint(point, scale);
            for (int i = 0; i < _Nodes.Length; i++)
            {
                RectangleF r = _Nodes[i];
                if (r.Contains(p))
                {
                    // During a resize the current handle is kept, so dragging across the other
                    // handle does not switch edges.
                    if (!_Resizing)
                        _CurrentNode = i;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Applies the movement from _StartPoint to the new point. Each assignment to X, Y or
        /// Length goes through TextLineLocation, so it records a history item and raises OnChange,
        /// which repaints the parent.
        /// </summary>
        public void Update(Point point, PointF scale)
        {
            PointF p = TransformPoint(point, scale);
            if (Moving)
            {
                X +=(p.X-_StartPoint.X);
                Y +=(p.Y-_StartPoint.Y);
                _StartPoint = p;
            }
            if (Resizing)
            {
                // Dragging the left handle moves X by the amount Length shrinks, keeping the right
                // edge fixed: X 10 and Length 30 dragged by +5 give X 15 and Length 25. If Length
                // falls below 1, it is set to 1 and X and the start point stay unchanged.
                if (_CurrentNode == 0)
                {
                    Length -= (p.X-_StartPoint.X);
                    if (Length < 1)
                    {
                        Length = 1;
                    }
                    else
                    {
                        X += (p.X-_StartPoint.X);
                        _StartPoint = p;
                    }
                }

                if (_CurrentNode == 1)
                {
                    Length +=(p.X-_StartPoint.X);
                }

                // Clamping returns before the start point moves, so the next movement is measured
                // from the last point where the drag took effect.
                if (Length < 1)
                {
                    Length = 1;
                    return;
                }

                _StartPoint = p;
            }

        }

        public void Paint(Graphics g)
        {
            PaintTextLocation(g);

            
        }

        /// <summary>
        /// Draws nothing when the field or this line is disabled. A selected shape uses the full
        /// field colour; others use the same colour at alpha 100 of 255.
        /// </summary>
        private void PaintTextLocation(Graphics g)
        {
            if (!Specification.Enabled)
                return;
            if (!TextLocation.Enabled)
                return;
            g.FillRectangle(Brushes.Transparent, Bounds);
            if (_Parent.IsSelect(this))
            {
                Pen penN = new Pen(Specification.Color, 0.1f);
                penN.DashStyle = DashStyle.Solid;
                g.DrawRectangle(
                    penN,
                    X,
                    Y,
                    Length,
                    Specification.MaxFontHeight);

                // When the two heights differ, a dotted line is drawn at Y plus MaxFontHeight
                // minus MinFontHeight: Y 10, max 6 and min 4 put it at 12.
                if (Specification.MaxFontHeight != Specification.MinFontHeight)
                {
                    Color colorX = Specification.Color;
                    colorX = Color.FromArgb(100, colorX.R, colorX.G, colorX.B);
                    Pen penX = new Pen(colorX, 0.1f);
                    penX.DashStyle = DashStyle.Dot;
                    g.DrawLine(
                        penX,
                        X,
                        Y - Specification.MinFontHeight + Specification.MaxFontHeight,
                        X + Length,
                        Y - Specification.MinFontHeight + Specification.MaxFontHeight);
                }

                // Handles are centred on the left and right edges at half height, and are created
                // only in single selection for fields that are not a PostIndexSpecification.
                if (!(Specification is PostIndexSpecification) && !_Parent.IsMultiselect)
                {
                    _Nodes = new RectangleF[2];
                    _Nodes[0] = new RectangleF(
                        X - SIZE_NODE / 2,
                        Y - SIZE_NODE / 2 + Specification.MaxFontHeight/2,
                        SIZE_NODE,
                        SIZE_NODE);
                    _Nodes[1] = new RectangleF(
                        X + Length - SIZE_NODE / 2,
                        Y - SIZE_NODE / 2 + Specification.MaxFontHeight/2,
                        SIZE_NODE,
                        SIZE_NODE);
                    g.FillRectangles(Brushes.WhiteSmoke, _Nodes);
                    g.DrawRectangles(new Pen(Color.Black, 0.1f), _Nodes);
                }
            }
            else
            {
                Color color = Specification.Color;
                color = Color.FromArgb(100, color.R, color.G, color.B);
                Pen pen = new Pen(color, 0.1f);
                pen.DashStyle = DashStyle.Solid;

                if (Specification.MaxFontHeight != Specification.MinFontHeight)
                {
                    Pen penDash = new Pen(color, 0.1f);
                    penDash.DashStyle = DashStyle.Dot;
                    g.DrawLine(
                        penDash,
                        X,
                        Y - Specification.MinFontHeight + Specification.MaxFontHeight,
                        X + Length,
                        Y - Specification.MinFontHeight + Specification.MaxFontHeight);
                }
                g.DrawRectangle(
                    pen,
                    X,
                    Y,
                    Length,
                    Specification.MaxFontHeight);
            }


            // An empty FontName falls back to Arial and ignores Bold and Italic; otherwise the two
            // flags are combined into the style. The font size is MaxFontHeight in millimetres,
            // matching the rectangle's height.
            Font font = null;
            if (_Spec.FontName == String.Empty)
            {
                font = new Font("Arial", Specification.MaxFontHeight, GraphicsUnit.Millimeter);
            }
            else
            {
                System.Drawing.FontStyle fs = System.Drawing.FontStyle.Regular;
                if (_Spec.Bold && _Spec.Italic)
                {
                    fs = FontStyle.Bold | FontStyle.Italic;
                }
                else if (_Spec.Bold)
                {
                    fs = FontStyle.Bold;
                }
                else if (_Spec.Italic)
                {
                    fs = FontStyle.Italic;
                }
                font = new Font(_Spec.FontName, Specification.MaxFontHeight, fs, GraphicsUnit.Millimeter);
            }

            StringFormat sformat = new StringFormat();
            sformat.Alignment = StringAlignment.Near;

            Color color1 = Specification.Color;
            color1 = _Parent.IsSelect(this) ? color1 : Color.FromArgb(100, color1.R, color1.G, color1.B);

            String text = "";
            // Names containing the literal searched for here are treated as index fields. The one
            // exact name compared below is drawn as the sample digits 123456 with DrawBigDigits
            // instead of as text, and any other such name shows that literal as its label.
            Boolean isIndex = Specification.Name.IndexOf("Индекс") >= 0;
            if (isIndex)
            {
                if (Specification.Name == "Индекс для машинной обработки")
                {
                    text = "123456";
                    DrawBigDigits(g, new Pen(new SolidBrush(color1)), Bounds.X, Bounds.Y, text, 9f);
                    return;
                }
                else
                {
                    text = "Индекс";
                }
            }
            else
            {
                // Other fields are labelled with the shape title and the field name joined by a
                // space, with every occurrence of the first Replace literal changed to the second.
                text = string.Format("{0} {1}", _Title, Specification.Name).Replace("строки", "строка");
            }
            g.DrawString(
                text,
                font, new SolidBrush(color1), new RectangleF(Bounds.X, Bounds.Y, Bounds.Width, Bounds.Height), sformat);
        }

        #region IXmlSerializable Members





        public ITextLineLocation TextLocation
        {
            get
            {
                return _TextL;
            }
        }

        #endregion

        #region BigDigits Helper

        /// <summary>
        /// Нарисовать цифру шести знаков машинного индекса
        /// </summary>
        /// <param name="left">Координата по Х</param>
        /// <param name="top">Координата по Y</param>
        /// <param name="sIndex">Индекс</param>
        public static void DrawBigDigits(Graphics g, Pen pen, float left, float top, string sIndex, float deltaLeft)
        {
            // Draws at most the first six characters after trimming. Each character's code minus
            // 48 (the code of '0') gives the digit, and any other character draws nothing but
            // still advances left by deltaLeft.
            sIndex = sIndex.Trim();
            int i = 6;
            if (sIndex.Length < i)
                i = sIndex.Length;
            char[] d = sIndex.ToCharArray();
            for (int iD = 0; iD <= i - 1; iD++)
            {

                int digit = d[iD];

                digit = digit - 48;

                if (digit >= 0 && digit <= 9)
                {
                    PointF beginPoint = PointF.Empty;
                    // A row of _IndexDigits holds up to seven x,y grid pairs, ended by -1. Pair
                    // (a, b) is placed at left + 5a, top + 5b, and each point after the first is
                    // joined to the one before, so a row draws one polyline. A row without -1 uses
                    // all seven pairs.
                    for (int iBack = 0; iBack <= _IndexDigits.GetLength(1) - 1; iBack += 2)
                    {
                        if (_IndexDigits[digit, iBack] == -1)
                            break;
                        PointF endPoint = new PointF(
                            left + Convert.ToSingle(_IndexDigits[digit, iBack] * 5.0F),
                            top + Convert.ToSingle(_IndexDigits[digit, iBack + 1]) * 5.0F);
                        if (iBack > 0)
                        {
                            g.DrawLine(pen, beginPoint, endPoint);
                        }
                        // положение предыдущей точки
                        beginPoint = endPoint;
                    }
                }
                left += deltaLeft;
            }
        }

        private static short[,] _IndexDigits = new short[,] {
		{ 0, 0, 0, 2, 1, 2, 1, 0, 0, 0,  -1, -1, -1, -1 }, // 0
		{ 0, 1, 1, 0, 1, 2, 1, 2,  -1, -1, -1, -1,  -1, -1 }, // 1
		{ 0, 0, 1, 0, 1, 1, 0, 2, 1, 2,  -1, -1, -1, -1 }, // 2
		{ 0, 0, 1, 0, 0, 1, 1, 1, 0, 2,  -1, -1, -1, -1 }, // 3
		{ 0, 0, 0, 1, 1, 1, 1, 0, 1, 2,  -1, -1, -1, -1 }, // 4
		{ 1, 0, 0, 0, 0, 1, 1, 1, 1, 2, 0, 2,  -1, -1 }, // 5
		{ 1, 0, 0, 1, 0, 2, 1, 2, 1, 1, 0, 1,  -1, -1 }, // 6
		{ 0, 0, 1, 0, 0, 1, 0, 2,  -1, -1, -1, -1,  -1, -1 }, // 7
		{ 0, 0, 0, 2, 1, 2, 1, 0, 0, 0, 0, 1, 1, 1 }, // 8
		{ 0, 2, 1, 1, 1, 0, 0, 0, 0, 1, 1, 1,  -1, -1 }, // 9
		{ 0, 2, 1, 1, 1, 0, 0, 0, 0, 1, 1, 1,  -1, -1 }
	};
        #endregion

        #region Helper

        /// <summary>
        /// Converts a millimetre rectangle to pixels at the given zoom as value × scale × dpi /
        /// 25.4, truncated toward zero. At 96 dpi and scale 1, 25.4 mm becomes 96 pixels.
        /// </summary>
        public static Rectangle TransformRctangleToPixel(Graphics g, PointF scale, RectangleF rect)
        {
            int x = (int)((rect.X)*scale.X *g.DpiX/254.0*10);
            int y = (int)((rect.Y)*scale.Y *g.DpiY/254.0*10);
            int width = (int)((rect.Width) * scale.X * g.DpiX / 254.0*10);
            int height = (int)((rect.Height) * scale.Y * g.DpiY / 254.0*10);
            return new Rectangle(x,y,width,height);
        }

        /// <summary>
        /// Applies the same millimetre-to-pixel conversion to a size, using the DPI of the
        /// control's window.
        /// </summary>
        public static Size TransformPointToPixel(Control control, SizeF size, PointF scale)
        {
            Graphics g = Graphics.FromHwnd(control.Handle);
            int width = (int)((size.Width) * scale.X * g.DpiX / 254.0*10);
            int height = (int)((size.Height) * scale.Y * g.DpiY / 254.0*10);
            return new Size(width, height);
        }

        /// <summary>
        /// Reverses TextLineShape.TransformRctangleToPixel as pixels ÷ scale × 25.4 ÷ dpi: at 96
        /// dpi and scale 2, pixel 192 maps to 25.4 mm. The parent must be a Control because its
        /// window handle supplies the DPI.
        /// </summary>
        public PointF TransformPoint(Point point, PointF scale)
        {
            using (Graphics g = Graphics.FromHwnd((_Parent as Control).Handle))
            {
                float x = (float)((float)point.X / scale.X *254.0/g.DpiX/10.0);
                float y = (float)((float)point.Y / scale.Y *254.0/g.DpiY/10.0);
                return new PointF(x, y);
            }
        }
        #endregion

        #region Event Handlers

        /// <summary>
        /// Handles OnChange from both the field and this line. In single selection it selects this
        /// shape, passing false, then invalidates the parent so Paint runs again.
        /// </summary>
        void _TextL_OnChange(object sender, EventArgs e)
        {
            if (!_Parent.IsMultiselect)
            {
                _Parent.Select(this,false);
            }
            (_Parent as Control).Invalidate();
        }
        #endregion
    }
}
