/*
 * Provides a design surface for placing a blank's text fields, and a side panel for editing the
 * chosen field. View turns each text line of the current page's fields into a TextLineShape. It
 * paints them in millimetres, scaled by a zoom factor, over an optional stretched background
 * image. The mouse selects shapes by click, by click with key 0x11 held, or by rubber band;
 * selected shapes can then be dragged, resized or nudged with the arrow keys, and each mouse press
 * starts a History revision. A single selected shape's field becomes CurrentSpecification, raising
 * OnChangeField on change. EnvelopeFieldsProperties follows that, shows the field in its combo and
 * editors, and clones or deletes fields through an IFielder; View.Attach must run before the
 * panel's Attach, because the panel reads the view's current page.
 */
namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.IO;
    using System.Windows.Forms;

    /// <summary>
    /// Holds the shapes of one page in _Shapes, the selection in _SelectedShapes and a rubber band
    /// in _startPoint/_endPoint. The mouse handlers share these: a press starts a drag or a band, a
    /// move updates it, and a release ends it and clears the band.
    /// </summary>
    public class View : UserControl, IView, IFielder
    {
        /// <summary>
        /// Backing delegate for OnChangeField, invoked by RaiseOnChangeField when
        /// CurrentSpecification takes a different value.
        /// </summary>
        private EventHandler _ChangeFieldHandler;
        /// <summary>
        /// Backing delegate for OnChangePage, invoked after AddField, RemoveField, AttachPage and a
        /// changed CurrentPage.
        /// </summary>
        private EventHandler _ChangePageHandler;
        private Container components;
        private ICustomBlank _Blank;
        private IPageSpecification _Page;
        private IFieldSpecification _Field;
        /// <summary>
        /// One shape per text line of each field on the current page. Array order is paint order,
        /// so later entries are drawn on top and are hit-tested first. Stays null until AttachPage
        /// runs, which the mouse and paint handlers check for.
        /// </summary>
        private TextLineShape[] _Shapes;
        private Image _Background;
        /// <summary>
        /// Select replaces this list with a new one, while DeSelect changes it in place. Its count
        /// drives IsSingle and IsMultiselect.
        /// </summary>
        private ArrayList _SelectedShapes = new ArrayList();
        /// <summary>
        /// Uniform zoom factor used for both axes. It starts at 1 and only the Zoom methods change
        /// it.
        /// </summary>
        private System.Drawing.PointF _Scale = new System.Drawing.Point(1, 1);
        /// <summary>
        /// Client-pixel anchor of the rubber band. Point.Empty means no band is active, which
        /// SelectRegion and OnMouseMove test.
        /// </summary>
        private System.Drawing.Point _startPoint = System.Drawing.Point.Empty;
        private System.Drawing.Point _endPoint = System.Drawing.Point.Empty;

        public event EventHandler OnChangeField
        {
            add
            {
                this._ChangeFieldHandler += value;
            }
            remove
            {
                this._ChangeFieldHandler -= value;
            }
        }

        public event EventHandler OnChangePage
        {
            add
            {
                this._ChangePageHandler += value;
            }
            remove
            {
                this._ChangePageHandler -= value;
            }
        }

        public View()
        {
            // Repainting goes through an off-screen buffer and is redone on every resize, which
            // UpdateZoom triggers by changing Size.
            base.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            base.SetStyle(ControlStyles.DoubleBuffer, true);
            base.SetStyle(ControlStyles.UserPaint, true);
            base.SetStyle(ControlStyles.ResizeRedraw, true);
            this.InitializeComponent();
        }

        /// <summary>
        /// Builds shapes for one field and puts them ahead of the existing ones, so they are
        /// painted first and hit-tested last. Normal lines are labelled 1, 2, 3 and so on; extra
        /// lines get negative labels that end at -1, so three extra lines become -3, -2 and -1.
        /// _Shapes must already exist, so AttachPage has to have run first.
        /// </summary>
        public void AddField(IFieldSpecification specification)
        {
            ArrayList list = new ArrayList();
            foreach (ITextLineLocation location in specification.NormalLocation.Lines)
            {
                TextLineShape shape = new TextLineShape(this, (specification.NormalLocation.Lines.IndexOf(location) + 1).ToString(), specification, location);
                list.Add(shape);
            }
            foreach (ITextLineLocation location2 in specification.ExtraLocation.Lines)
            {
                TextLineShape shape2 = new TextLineShape(this, (-specification.ExtraLocation.Lines.Count + specification.ExtraLocation.Lines.IndexOf(location2)).ToString(), specification, location2);
                list.Add(shape2);
            }
            list.AddRange(this._Shapes);
            this._Shapes = (TextLineShape[])list.ToArray(typeof(TextLineShape));
            this.RaiseOnChangePage();
            base.Select();
        }

        /// <summary>
        /// Keeps every shape whose Specification is a different object from the given one, in the
        /// same order, then raises OnChangePage.
        /// </summary>
        public void RemoveField(IFieldSpecification specification)
        {
            ArrayList list = new ArrayList();
            foreach (TextLineShape shape in this._Shapes)
            {
                if (shape.Specification != specification)
                {
                    list.Add(shape);
                }
            }
            this._Shapes = (TextLineShape[])list.ToArray(typeof(TextLineShape));
            this.RaiseOnChangePage();
            base.Select();
        }

        /// <summary>
        /// numPage is zero-based, while the error text reports it one-based. The method throws if
        /// no blank is set or the blank has fewer than numPage+1 pages: with 2 pages, numPage 2
        /// fails because 2 &lt; 3. Otherwise it replaces all shapes with those of the page's
        /// fields, labelled as in AddField.
        /// </summary>
        public void AttachPage(int numPage)
        {
            if (this._Blank == null)
            {
                throw new Exception("Бланк не определен");
            }
            if (this._Blank.Pages.Count < (numPage + 1))
            {
                throw new Exception("В бланке нет страницы с номером " + (numPage + 1));
            }
            this._Page = this._Blank.Pages[numPage] as IPageSpecification;
            ArrayList list = new ArrayList();
            foreach (IFieldSpecification specification in this._Page.Fields)
            {
                TextLineShape shape;
                foreach (ITextLineLocation location in specification.NormalLocation.Lines)
                {
                    shape = new TextLineShape(this, (specification.NormalLocation.Lines.IndexOf(location) + 1).ToString(), specification, location);
                    list.Add(shape);
                }
                foreach (ITextLineLocation location2 in specification.ExtraLocation.Lines)
                {
                    TextLineShape shape2 = new TextLineShape(this, (-specification.ExtraLocation.Lines.Count + specification.ExtraLocation.Lines.IndexOf(location2)).ToString(), specification, location2);
                    list.Add(shape2);
                }
            }
            this._Shapes = (TextLineShape[])list.ToArray(typeof(TextLineShape));
            this.RaiseOnChangePage();
            base.Select();
        }

        /// <summary>
        /// Rejects a blank without pages, then subscribes to its OnChange so any change to the
        /// blank reruns UpdateZoom. It shows page 0 and sizes the control to the blank.
        /// </summary>
        public void Attach(ICustomBlank blank)
        {
            if (blank.Pages.Count == 0)
            {
                throw new Exception("В бланке не определено ни одной страницы");
            }
            this._Blank = blank;
            this._Blank.OnChange += new EventHandler(this._Blank_OnChange);
            this.AttachPage(0);
            this.UpdateZoom();
        }

        private void _Blank_OnChange(object sender, EventArgs e)
        {
            this.UpdateZoom();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Outlines the rubber band in the millimetre page space; with no band, SelectRegion is
        /// empty and a zero-size rectangle is drawn.
        /// </summary>
        private void DrawSelecRegion(Graphics g)
        {
            Pen pen = new Pen(Color.Blue, 0.1f);
            g.DrawRectangle(pen, this.SelectRegion.X, this.SelectRegion.Y, this.SelectRegion.Width, this.SelectRegion.Height);
        }

        /// <summary>
        /// Draws a dotted box around the whole selection, only when two or more shapes are
        /// selected.
        /// </summary>
        private void DrawSelection(Graphics g)
        {
            if (this.IsMultiselect)
            {
                System.Drawing.Pen p = new System.Drawing.Pen(Color.LimeGreen, 0.1f);
                p.DashStyle = DashStyle.Dot;
                g.DrawRectangle(p, this.SelectRect.X, this.SelectRect.Y, this.SelectRect.Width, this.SelectRect.Height);
            }
        }

        /// <summary>
        /// Sets a white background and a starting size that UpdateZoom replaces with the blank's
        /// size once a blank is attached.
        /// </summary>
        private void InitializeComponent()
        {
            this.BackColor = Color.White;
            base.Name = "View";
            base.Size = new System.Drawing.Size(0x1a8, 0xb0);
        }

        /// <summary>
        /// Tests by reference whether the object is in a copy of the selection list.
        /// </summary>
        public bool IsSelect(object o)
        {
            return new ArrayList(this._SelectedShapes).Contains(o);
        }

        /// <summary>
        /// Sets the background drawn by OnPaintBackground; assigning CurrentImage repaints the
        /// control.
        /// </summary>
        public void LoadBackgroundImage(string fileName)
        {
            FileStream stream = File.OpenRead(fileName);
            this.CurrentImage = Image.FromStream(stream);
            stream.Close();
            this.CurrentImage = Image.FromFile(fileName);
        }

        /// <summary>
        /// Asks History to roll back when GetKeyState reports both key 0x11 and key 90 as negative
        /// at the moment a character arrives.
        /// </summary>
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if ((CommonUtils.GetKeyState(0x11) < 0) && (CommonUtils.GetKeyState(90) < 0))
            {
                History.Instance.Rollback();
            }
        }

        /// <summary>
        /// Each arrow key nudges every selected shape by 0.5 in the millimetre units the shapes are
        /// painted in; other keys are ignored. The move happens on release, so holding a key moves
        /// the shapes once.
        /// </summary>
        protected override void OnKeyUp(KeyEventArgs e)
        {
            base.OnKeyUp(e);
            if (this._SelectedShapes != null)
            {
                foreach (TextLineShape shape in this._SelectedShapes)
                {
                    switch (e.KeyCode)
                    {
                        case Keys.Left:
                            shape.X -= 0.5f;
                            break;

                        case Keys.Up:
                            shape.Y -= 0.5f;
                            break;

                        case Keys.Right:
                            shape.X += 0.5f;
                            break;

                        case Keys.Down:
                            shape.Y += 0.5f;
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Every press opens a History revision before anything changes. For the left button only,
        /// the topmost enabled shape under the cursor goes through the selection rules, or a rubber
        /// band starts on empty space.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            History.Instance.BeginRevision();
            if (this._Shapes != null)
            {
                System.Drawing.Point p = new System.Drawing.Point(e.X, e.Y);
                if (e.Button == MouseButtons.Left)
                {
                    bool flag = false;
                    // Scans from the last shape to the first, which matches what is painted on
                    // top. The loop stops at the first enabled shape hit, so only the topmost one
                    // under the cursor goes through the selection rules below.
                    for (int i = this._Shapes.Length - 1; i >= 0; i--)
                    {
                        if (this._Shapes[i].Hit(p, this.ViewScale) && this._Shapes[i].TextLocation.Enabled)
                        {
                            // With zero or one shape selected, a click replaces the selection, or
                            // adds to it when key 0x11 is held.
                            if (!this.IsMultiselect)
                            {
                                this.Select(this._Shapes[i], CommonUtils.GetKeyState(0x11) < 0);
                            }
                            else if (CommonUtils.GetKeyState(0x11) < 0)
                            {
                                if (!this.IsSelect(this._Shapes[i]))
                                {
                                    this.Select(this._Shapes[i], true);
                                }
                                else
                                {
                                    this.DeSelect(this._Shapes[i]);
                                }
                            }
                            else if (!this.IsSelect(this._Shapes[i]))
                            {
                                this.Select(this._Shapes[i], false);
                            }
                            // Marks all selected shapes as moving for the drag in OnMouseMove;
                            // OnMouseUp clears the flag.
                            foreach (TextLineShape shape in this._SelectedShapes)
                            {
                                shape.Moving = true;
                            }
                            // The panel follows only a single selection; a group or an empty
                            // selection sets CurrentSpecification to null.
                            this.CurrentSpecification = this.IsSingle ? ((this._SelectedShapes[0] as TextLineShape).Specification as IFieldSpecification) : null;
                            flag = true;
                            break;
                        }
                    }
                    // Clicking empty space without key 0x11 clears the selection and anchors the
                    // band at the press point. With the key held, the selection stays and no band
                    // starts.
                    if (!flag && (CommonUtils.GetKeyState(0x11) >= 0))
                    {
                        this.DeSelect(null);
                        this._startPoint = new System.Drawing.Point(e.X, e.Y);
                        this._endPoint = this._startPoint;
                    }
                    // Records each selected shape's drag origin. Only a lone selected shape can be
                    // resized, and only when the press lands on its node.
                    if (this._SelectedShapes.Count > 0)
                    {
                        foreach (TextLineShape shape2 in this._SelectedShapes)
                        {
                            shape2.UpdateStartPoint(p, this.ViewScale);
                            if (this._SelectedShapes.Count == 1)
                            {
                                shape2.Resizing = shape2.HitNode(p, this.ViewScale);
                            }
                        }
                    }
                }
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (this._Shapes != null)
            {
                System.Drawing.Point p = new System.Drawing.Point(e.X, e.Y);
                // Without the left button, the cursor previews the press on the topmost hit, as in
                // OnMouseDown. It shows SizeAll over a member of a group, Hand over a shape whose
                // field is enabled, and Default otherwise.
                if (e.Button != MouseButtons.Left)
                {
                    this.Cursor = Cursors.Default;
                    for (int i = this._Shapes.Length - 1; i >= 0; i--)
                    {
                        if (this._Shapes[i].Hit(p, this.ViewScale) && this._Shapes[i].TextLocation.Enabled)
                        {
                            TextLineShape shape = this._Shapes[i];
                            if (this.IsMultiselect && this.IsSelect(this._Shapes[i]))
                            {
                                this.Cursor = Cursors.SizeAll;
                                break;
                            }
                            if ((shape == null) || !shape.Specification.Enabled)
                            {
                                break;
                            }
                            this.Cursor = Cursors.Hand;
                            break;
                        }
                    }
                }
                // Over a selected shape's node the cursor becomes SizeWE. While the left button is
                // held, each selected shape receives the pointer position through Update.
                if (this._SelectedShapes != null)
                {
                    foreach (TextLineShape shape2 in this._SelectedShapes)
                    {
                        if (shape2.HitNode(p, this.ViewScale))
                        {
                            this.Cursor = Cursors.SizeWE;
                        }
                        if (e.Button == MouseButtons.Left)
                        {
                            this.Cursor = Cursors.SizeAll;
                            shape2.Update(p, this.ViewScale);
                        }
                    }
                }
                // Extends the band only if one was anchored on press, and repaints so
                // DrawSelecRegion shows it.
                if ((e.Button == MouseButtons.Left) && (this._startPoint != System.Drawing.Point.Empty))
                {
                    this._endPoint = new System.Drawing.Point(e.X, e.Y);
                    this.Invalidate();
                }
            }
        }

        /// <summary>
        /// Ends any drag or resize. It then adds to the selection every enabled-location shape
        /// whose box lies fully inside the band, keeping what was already selected; the box is X,
        /// Y, Length wide and MaxFontHeight tall.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            this.Cursor = Cursors.Default;
            if (this._SelectedShapes != null)
            {
                foreach (TextLineShape shape in this._SelectedShapes)
                {
                    shape.Moving = false;
                }
                foreach (TextLineShape shape2 in this._SelectedShapes)
                {
                    shape2.Resizing = false;
                }
            }
            if (this.SelectRegion != System.Drawing.RectangleF.Empty)
            {
                foreach (TextLineShape shape3 in this._Shapes)
                {
                    if (shape3.TextLocation.Enabled && this.SelectRegion.Contains(new System.Drawing.RectangleF(shape3.X, shape3.Y, shape3.Length, shape3.Specification.MaxFontHeight)))
                    {
                        this.Select(shape3, true);
                    }
                }
            }
            // Clearing the anchor makes SelectRegion empty, so the band disappears on this
            // repaint.
            this._startPoint = System.Drawing.Point.Empty;
            this.Invalidate();
        }

        /// <summary>
        /// Draws in millimetres multiplied by ViewScale, so shape coordinates are page millimetres:
        /// at scale 2, a 10 mm line covers 20 mm on screen. Shapes paint in array order, then the
        /// group box and the band are drawn over them.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.PageUnit = GraphicsUnit.Millimeter;
            e.Graphics.SmoothingMode = SmoothingMode.Default;
            e.Graphics.ScaleTransform(this.ViewScale.X, this.ViewScale.Y);
            if (this._Shapes != null)
            {
                for (int i = 0; i < this._Shapes.Length; i++)
                {
                    this._Shapes[i].Paint(e.Graphics);
                }
                this.DrawSelection(e.Graphics);
                this.DrawSelecRegion(e.Graphics);
            }
        }

        /// <summary>
        /// Stretches the whole image over the client rectangle, so it follows the control size that
        /// UpdateZoom ties to the blank.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs pevent)
        {
            base.OnPaintBackground(pevent);
            if (this.CurrentImage != null)
            {
                GraphicsUnit pageUnit = GraphicsUnit.Pixel;
                Graphics graphics = pevent.Graphics;
                graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
                graphics.DrawImage(this.CurrentImage, this.ClientRectangle, this.CurrentImage.GetBounds(ref pageUnit), GraphicsUnit.Pixel);
            }
        }

        /// <summary>
        /// Converts a client pixel to page millimetres by dividing by the scale and the DPI, then
        /// multiplying by 25.4. For example, X=192 at scale 2 and 96 DPI gives 192/2/96*25.4 = 25.4
        /// mm.
        /// </summary>
        public System.Drawing.PointF TransformPoint(System.Drawing.Point point, System.Drawing.PointF scale)
        {
            Graphics graphics = Graphics.FromHwnd(base.Handle);
            float x = (float)((((double)point.X) / ((double)scale.X)) / ((double)graphics.DpiX));
            x *= 25.4f;
            float y = (float)((((double)point.Y) / ((double)scale.Y)) / ((double)graphics.DpiY));
            y *= 25.4f;
            graphics.Dispose();
            return new System.Drawing.PointF(x, y);
        }

        private void RaiseOnChangeField()
        {
            if (this._ChangeFieldHandler != null)
            {
                this._ChangeFieldHandler(this, new EventArgs());
            }
        }

        private void RaiseOnChangePage()
        {
            if (this._ChangePageHandler != null)
            {
                this._ChangePageHandler(this, new EventArgs());
            }
        }

        /// <summary>
        /// Fits the blank inside the parent with 20 pixels to spare, using the smaller of the two
        /// axis ratios for both axes. For example, a parent of 820x620 and a blank of 800x1200
        /// pixels at scale 1 give ratios 1.0 and 0.5, so the scale becomes 0.5.
        /// </summary>
        public void ZoomAdapt()
        {
            System.Drawing.Size size = TextLineShape.TransformPointToPixel(this, new System.Drawing.SizeF(this._Blank.Width, this._Blank.Height), new System.Drawing.PointF(1f, 1f));
            float num = ((float)(this.Parent.Width - 20)) / ((float)size.Width);
            float num2 = ((float)(this.Parent.Height - 20)) / ((float)size.Height);
            float y = num;
            if (num > num2)
            {
                y = num2;
            }
            this._Scale = new System.Drawing.PointF(y, y);
            this.UpdateZoom();
        }

        /// <summary>
        /// Adds 0.1 to both axes while X is under 5.0, so the last step can end slightly above 5.
        /// </summary>
        public void ZoomIn()
        {
            if ((double)this._Scale.X < 5.0)
            {
                this._Scale = new System.Drawing.PointF(this._Scale.X + 0.1f, this._Scale.Y + 0.1f);
                this.UpdateZoom();
            }
        }

        /// <summary>
        /// Subtracts 0.1 from both axes while X is above 0.1.
        /// </summary>
        public void ZoomOut()
        {
            if (this._Scale.X > 0.1f)
            {
                this._Scale = new System.Drawing.PointF((float)(this._Scale.X - 0.1f), (float)(this._Scale.Y - 0.1f));
                this.UpdateZoom();
            }
        }

        public void ZoomReal()
        {
            this._Scale = new System.Drawing.PointF(1f, 1f);
            this.UpdateZoom();
        }

        /// <summary>
        /// Ignores a TextLineShape whose field is disabled; anything that is not a TextLineShape,
        /// including null, is added without that check. With mult, the shape is appended to a copy
        /// of the current list; otherwise the selection becomes just this shape.
        /// </summary>
        public void Select(object shape, bool mult)
        {
            TextLineShape shape2 = shape as TextLineShape;
            if ((shape2 == null) || shape2.Specification.Enabled)
            {
                this._SelectedShapes = mult ? new ArrayList(this._SelectedShapes) : new ArrayList();
                this._SelectedShapes.Add(shape);
                this.Invalidate();
            }
        }

        /// <summary>
        /// Null clears the whole selection; otherwise only the first occurrence of the shape is
        /// removed. The control repaints in both cases.
        /// </summary>
        private void DeSelect(TextLineShape shape)
        {
            if (shape == null)
            {
                this._SelectedShapes.Clear();
            }
            this._SelectedShapes.Remove(shape);
            this.Invalidate();
        }

        /// <summary>
        /// Sizes the control to the blank's Width and Height at the current scale through
        /// TransformPointToPixel. It does nothing until a blank is set.
        /// </summary>
        private void UpdateZoom()
        {
            if (this._Blank != null)
            {
                System.Drawing.SizeF sizef = new System.Drawing.SizeF(this._Blank.Width, this._Blank.Height);
                this.Size = TextLineShape.TransformPointToPixel(this, sizef, this.ViewScale);
                this.Invalidate();
                base.Select();
            }
        }

        public bool IsMultiselect
        {
            get
            {
                return (this._SelectedShapes.Count > 1);
            }
        }

        public bool IsSingle
        {
            get
            {
                return (this._SelectedShapes.Count == 1);
            }
        }

        /// <summary>
        /// Bounding box of the selection: smallest X and Y, largest right edge (X+Length) and
        /// largest bottom (Y+MaxFontHeight), grown by 1 on each side. For example, shapes at X 10
        /// with length 30 and X 20 with length 40 give left 10 and right 60; after Inflate that is
        /// left 9, width 52.
        /// </summary>
        private System.Drawing.RectangleF SelectRect
        {
            get
            {
                float x = int.MaxValue;
                float y = int.MaxValue;
                float a = int.MinValue;
                float b = int.MinValue;
                foreach (TextLineShape shape in this._SelectedShapes)
                {
                    if (shape.X < x)
                    {
                        x = shape.X;
                    }
                    if (shape.Y < y)
                    {
                        y = shape.Y;
                    }
                    if ((shape.X + shape.Length) > a)
                    {
                        a = shape.X + shape.Length;
                    }
                    if ((shape.Y + shape.Specification.MaxFontHeight) > b)
                    {
                        b = shape.Y + shape.Specification.MaxFontHeight;
                    }
                }
                System.Drawing.RectangleF rectf = new System.Drawing.RectangleF(x, y, a - x, b - y);
                rectf.Inflate(1f, 1f);
                return rectf;
            }
        }

        /// <summary>
        /// The band in page millimetres, normalised so its origin is the top-left corner whichever
        /// way the mouse moved. For example, start (50,40) and end (10,20) give (10,20) with size
        /// 40x20. If start and end share an X or a Y, no branch applies and the result is a zero
        /// rectangle at the origin, which equals RectangleF.Empty.
        /// </summary>
        private System.Drawing.RectangleF SelectRegion
        {
            get
            {
                if (this._startPoint == System.Drawing.Point.Empty)
                {
                    return System.Drawing.RectangleF.Empty;
                }
                System.Drawing.PointF ef = this.TransformPoint(this._startPoint, this.ViewScale);
                System.Drawing.PointF ef2 = this.TransformPoint(this._endPoint, this.ViewScale);
                System.Drawing.PointF ef3 = System.Drawing.PointF.Empty;
                System.Drawing.PointF ef4 = System.Drawing.PointF.Empty;
                if ((ef.X > ef2.X) && (ef.Y > ef2.Y))
                {
                    ef3 = ef2;
                    ef4 = ef;
                }
                if ((ef.X < ef2.X) && (ef.Y < ef2.Y))
                {
                    ef3 = ef;
                    ef4 = ef2;
                }
                if ((ef.X > ef2.X) && (ef.Y < ef2.Y))
                {
                    ef3 = new System.Drawing.PointF(ef2.X, ef.Y);
                    ef4 = new System.Drawing.PointF(ef.X, ef2.Y);
                }
                if ((ef.X < ef2.X) && (ef.Y > ef2.Y))
                {
                    ef3 = new System.Drawing.PointF(ef.X, ef2.Y);
                    ef4 = new System.Drawing.PointF(ef2.X, ef.Y);
                }
                return new System.Drawing.RectangleF(ef3.X, ef3.Y, ef4.X - ef3.X, ef4.Y - ef3.Y);
            }
        }

        /// <summary>
        /// Setting this stores the blank without subscribing to it, loading a page or resizing;
        /// Attach does all three.
        /// </summary>
        public ICustomBlank CurrentBlank
        {
            get
            {
                return this._Blank;
            }
            set
            {
                this._Blank = value;
            }
        }

        /// <summary>
        /// Raises OnChangePage only when a different page object is assigned; it does not rebuild
        /// the shapes.
        /// </summary>
        public IPageSpecification CurrentPage
        {
            get
            {
                return this._Page;
            }
            set
            {
                if (this._Page != value)
                {
                    this._Page = value;
                    this.RaiseOnChangePage();
                }
            }
        }

        /// <summary>
        /// On a change, focuses the view and raises OnChangeField, which EnvelopeFieldsProperties
        /// uses to follow the selection.
        /// </summary>
        public IFieldSpecification CurrentSpecification
        {
            get
            {
                return this._Field;
            }
            set
            {
                if (this._Field != value)
                {
                    this._Field = value;
                    this.Focus();
                    this.RaiseOnChangeField();
                }
            }
        }

        public System.Drawing.PointF ViewScale
        {
            get
            {
                return this._Scale;
            }
        }

        public Image CurrentImage
        {
            get
            {
                return this._Background;
            }
            set
            {
                this._Background = value;
                this.Invalidate();
            }
        }
    }
    
    /// <summary>
    /// Side panel that edits one field of the attached view's current page. The combo lists the
    /// page's fields; the print checkbox, the two child editors and the clone/delete buttons act on
    /// the chosen field. Fielder must be set before cloning.
    /// </summary>
    public class EnvelopeFieldsProperties : UserControl
    {
        private IFieldSpecification _Specification;
        private IView _View;
        private Button btnClone;
        private Button btnDelete;
        private CheckBox chbPrint;
        private ComboBox cbSelect;
        private Container components;
        private FieldLines fieldLines1;
        private FieldProp fieldProp1;
        private IFielder _Fielder;

        public EnvelopeFieldsProperties()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// The clone gets the next free number in its name and has all its lines moved 1 right and
        /// 1 down from the original. It is added to the combo and to the Fielder, then selected,
        /// which runs cbSelect_SelectedIndexChanged. Nothing happens without a selected field or a
        /// Fielder.
        /// </summary>
        private void btnClone_Click(object sender, EventArgs e)
        {
            IFieldSpecification selectedItem = this.cbSelect.SelectedItem as IFieldSpecification;
            if (selectedItem != null)
            {
                IFieldSpecification specification2 = selectedItem.Clone();
                if ((specification2 != null) && (this._Fielder != null))
                {
                    specification2.Name = this.NewSpecificationName(specification2.Name);
                    this.SetOffset(specification2, 1);
                    this.cbSelect.Items.Add(specification2);
                    this._Fielder.AddField(specification2);
                    this.cbSelect.SelectedItem = specification2;
                }
            }
        }

        /// <summary>
        /// Removes the selected field from the combo and the Fielder, then selects the last
        /// remaining item. With none left, the index becomes -1 and the change handler does
        /// nothing; UpdateControl enables this button only for cloned fields.
        /// </summary>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            IFieldSpecification selectedItem = this.cbSelect.SelectedItem as IFieldSpecification;
            if (selectedItem != null)
            {
                this.cbSelect.Items.Remove(selectedItem);
                this._Fielder.RemoveField(selectedItem);
                this.cbSelect.SelectedIndex = this.cbSelect.Items.Count - 1;
            }
        }

        /// <summary>
        /// Fills the combo with the fields of the view's current page, enables the panel and
        /// follows the view's selection through OnChangeField.
        /// </summary>
        public void Attach(IView blankView)
        {
            this.cbSelect.Items.Clear();
            this.cbSelect.Items.AddRange(new ArrayList(blankView.CurrentPage.Fields).ToArray());
            this.Enabled = true;
            this._View = blankView;
            this._View.OnChangeField += new EventHandler(this._View_OnSelect);
        }

        private void cbSelect_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Returns early when the item is already the shown field, so UpdateControl setting
            // SelectedItem back does not run this again. The first normal line is cast and
            // selected, so each field needs at least one normal line.
            if (this.cbSelect.SelectedItem != null)
            {
                if (this.Specification != this.cbSelect.SelectedItem)
                {
                    this.Specification = this.cbSelect.SelectedItem as IFieldSpecification;
                    (this.Specification.NormalLocation.Lines[0] as TextLineLocation).Select();
                    this.SetPrintText(this.Specification.Name);
                }
            }
            else return;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);


        }

        /// <summary>
        /// Returns the highest number found as the last space-separated token of combo names
        /// starting with name, or 0 if there is none. For example, "Field", "Field 2" and "Field 5"
        /// give 5. The test is a prefix match, so "Fields 7" also counts.
        /// </summary>
        private int GetLastSpecificationNumberByName(string name)
        {
            int result = 0;
            int test;

            foreach (IFieldSpecification specification in this.cbSelect.Items)
            {
                if (specification.Name.StartsWith(name))
                {
                    string[] strArray = specification.Name.Split(new char[] { ' ' });
                    if (int.TryParse(strArray[strArray.Length - 1], out test) == true)
                    {
                        if (test > result)
                            result = test;
                    }
                }
            }
            return result;
        }
        /// <summary>
        /// Lays out the combo at the top, then the print checkbox, fieldProp1 and fieldLines1,
        /// which all start hidden, with the clone and delete buttons below; UpdateControl later
        /// moves these.
        /// </summary>
        private void InitializeComponent()
        {
            this.cbSelect = new ComboBox();
            this.chbPrint = new CheckBox();
            this.btnClone = new Button();
            this.btnDelete = new Button();
            this.fieldProp1 = new FieldProp();
            this.fieldLines1 = new FieldLines();
            base.SuspendLayout();
            this.cbSelect.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.cbSelect.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbSelect.Location = new System.Drawing.Point(4, 0);
            this.cbSelect.MaxDropDownItems = 20;
            this.cbSelect.Name = "cbSelect";
            this.cbSelect.Size = new System.Drawing.Size(0xfe, 0x15);
            this.cbSelect.TabIndex = 0;
            this.cbSelect.SelectedIndexChanged += new EventHandler(this.cbSelect_SelectedIndexChanged);
            this.chbPrint.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.chbPrint.FlatStyle = FlatStyle.System;
            this.chbPrint.Location = new System.Drawing.Point(4, 0x18);
            this.chbPrint.Name = "chbPrint";
            this.chbPrint.Size = new System.Drawing.Size(0xfc, 0x18);
            this.chbPrint.TabIndex = 3;
            this.chbPrint.Text = "Печатать";
            this.chbPrint.Visible = false;
            this.chbPrint.CheckedChanged += new EventHandler(this.CheckedChanged);
            this.btnClone.Location = new System.Drawing.Point(4, 0xea);
            this.btnClone.Name = "btnClone";
            this.btnClone.Size = new System.Drawing.Size(0x7a, 0x17);
            this.btnClone.TabIndex = 4;
            this.btnClone.Text = "Дублировать";
            this.btnClone.UseVisualStyleBackColor = true;
            this.btnClone.Click += new EventHandler(this.btnClone_Click);
            this.btnDelete.Location = new System.Drawing.Point(0x86, 0xea);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(0x7a, 0x17);
            this.btnDelete.TabIndex = 5;
            this.btnDelete.Text = "Удалить дубликат";
            this.btnDelete.UseVisualStyleBackColor = true;
            this.btnDelete.Click += new EventHandler(this.btnDelete_Click);
            this.fieldProp1.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.fieldProp1.Location = new System.Drawing.Point(4, 0x34);
            this.fieldProp1.Name = "fieldProp1";
            this.fieldProp1.Size = new System.Drawing.Size(0xfe, 0xb2);
            this.fieldProp1.TabIndex = 2;
            this.fieldProp1.Visible = false;
            this.fieldLines1.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.fieldLines1.Location = new System.Drawing.Point(4, 0xc0);
            this.fieldLines1.Name = "fieldLines1";
            this.fieldLines1.Size = new System.Drawing.Size(0xfe, 0x24);
            this.fieldLines1.TabIndex = 1;
            this.fieldLines1.Visible = false;
            base.Controls.Add(this.btnDelete);
            base.Controls.Add(this.btnClone);
            base.Controls.Add(this.fieldProp1);
            base.Controls.Add(this.fieldLines1);
            base.Controls.Add(this.cbSelect);
            base.Controls.Add(this.chbPrint);
            base.Name = "EnvelopeFieldsProperties";
            base.Size = new System.Drawing.Size(260, 0x1dc);
            base.Load += new EventHandler(this.EnvelopeFieldsProperties_Load);
            base.ResumeLayout(false);
        }

        /// <summary>
        /// Same rollback on keys 0x11 and 90 as View.OnKeyPress.
        /// </summary>
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if ((CommonUtils.GetKeyState(0x11) < 0) && (CommonUtils.GetKeyState(90) < 0))
            {
                History.Instance.Rollback();
            }
        }

        /// <summary>
        /// Drops a trailing number, then appends one more than the highest in use. For example,
        /// "Field 3" with "Field 5" present becomes "Field 6", and "Field" with no numbered
        /// siblings becomes "Field 1".
        /// </summary>
        private string NewSpecificationName(string currentName)
        {
            int result = 0;
            string[] strArray = currentName.Split(new char[] { ' ' });
            string str = string.Empty;
            if (int.TryParse(strArray[strArray.Length - 1], out result))
            {
                str = string.Join(" ", strArray, 0, strArray.Length - 1);
            }
            else
            {
                str = string.Join(" ", strArray, 0, strArray.Length);
            }
            result = GetLastSpecificationNumberByName(str);            
            return string.Format("{0} {1}", str, ++result);
        }

        /// <summary>
        /// Shifts every normal and extra line of the field by offset on both axes; each line must
        /// be a TextLineLocation.
        /// </summary>
        private void SetOffset(IFieldSpecification specification, int offset)
        {
            foreach (TextLineLocation location in specification.ExtraLocation.Lines)
            {
                location.X += offset;
                location.Y += offset;
            }
            foreach (TextLineLocation location2 in specification.NormalLocation.Lines)
            {
                location2.X += offset;
                location2.Y += offset;
            }
        }

        /// <summary>
        /// The checkbox caption is a fixed prefix followed by the field name.
        /// </summary>
        private void SetPrintText(string text)
        {
            this.chbPrint.Text = string.Format("Печатать {0}", text);
        }

        /// <summary>
        /// With a field, shows the buttons, enables delete only for cloned fields, syncs the combo
        /// and hands the field to both editors. It then stacks the controls with 8-pixel gaps:
        /// fieldLines1 below fieldProp1 if visible, else below the checkbox; the buttons below
        /// fieldLines1, with delete right of clone. Setting chbPrint.Checked can fire
        /// CheckedChanged, which writes the same value back. Without a field, it clears the combo
        /// selection and hides everything else.
        /// </summary>
        public void UpdateControl()
        {
            if (this._Specification != null)
            {
                this.btnClone.Visible = true;
                this.btnDelete.Visible = true;
                this.btnDelete.Enabled = this._Specification.IsCloned;
                this.cbSelect.SelectedItem = this._Specification;
                this.fieldProp1.AttachSpecifiaction(this.Specification);
                this.fieldLines1.AttachSpecifiaction(this.Specification);
                if (this.fieldProp1.Visible)
                {
                    this.fieldLines1.Top = (this.fieldProp1.Top + this.fieldProp1.Height) + 8;
                }
                else
                {
                    this.fieldLines1.Top = (this.chbPrint.Top + this.chbPrint.Height) + 8;
                }
                this.chbPrint.Checked = this._Specification.Enabled;
                this.chbPrint.Visible = true;
                this.SetPrintText(this._Specification.Name);
                this.btnClone.Location = new System.Drawing.Point(this.fieldLines1.Location.X, (this.fieldLines1.Location.Y + this.fieldLines1.Height) + 8);
                this.btnDelete.Location = new System.Drawing.Point((this.btnClone.Location.X + this.btnClone.Margin.Right) + this.btnClone.Width, (this.fieldLines1.Location.Y + this.fieldLines1.Height) + 8);
            }
            else
            {
                this.cbSelect.SelectedItem = this._Specification;
                this.chbPrint.Visible = false;
                this.fieldProp1.Visible = false;
                this.fieldLines1.Visible = false;
                this.btnClone.Visible = false;
                this.btnDelete.Visible = false;

            }
        }

        /// <summary>
        /// Mirrors the view's CurrentSpecification, which is null when a group or nothing is
        /// selected; that hides the editors.
        /// </summary>
        private void _View_OnSelect(object sender, EventArgs e)
        {
            this.Specification = this._View.CurrentSpecification;
        }

        /// <summary>
        /// Opens a History revision before changing Enabled, so the toggle falls into a new
        /// revision.
        /// </summary>
        private void CheckedChanged(object sender, EventArgs e)
        {
            if (_Specification != null)
            {
                History.Instance.BeginRevision();
                _Specification.Enabled = chbPrint.Checked;
            }
        }

        /// <summary>
        /// Outside the designer, the panel stays disabled until Attach gives it a view.
        /// </summary>
        private void EnvelopeFieldsProperties_Load(object sender, EventArgs e)
        {
            if (!this.DesignMode)
            {
                this.Enabled = this._View != null;
            }
        }

        /// <summary>
        /// Receives added clones and removed fields; View implements IFielder.
        /// </summary>
        public IFielder Fielder
        {
            get
            {
                return this._Fielder;
            }
            set
            {
                this._Fielder = value;
            }
        }

        /// <summary>
        /// Every assignment, even of the same value, reruns UpdateControl.
        /// </summary>
        public IFieldSpecification Specification
        {
            get
            {
                return this._Specification;
            }
            set
            {
                this._Specification = value;
                this.UpdateControl();
            }
        }
    }
}
