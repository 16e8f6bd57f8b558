/*
 * PrinterComposition fans out every drawing call to each IPrinterOutput in its outputs list, in
 * list order, while all measuring and paper queries go to one IPrinterParams.
 * GraphicsPrinterOutput draws through a System.Drawing Graphics switched to millimetre page units.
 * GraphicsPrinterParams measures text and heights through a Graphics and keeps the paper data that
 * callers assign to it. Because the composition exposes the output interface itself, outputs such
 * as an image logger can be added to or removed from the list between pages without the drawing
 * code changing. SetParams, or the constructor taking IPrinterParams, must run before any params
 * member is used, since they read the printerParams field directly.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Drawing;
using System.Drawing.Printing;

namespace GALRIRIX.PrintEnvelope
{
    /// <summary>
    /// Реализация IPrinter, IPrinterParams, IPrinterOutput, совмещающая функции 
    /// принтера, его параметров, и устройства вывода для множества принтеров.
    /// 
    /// IPrinterParams должно быть установлено обязательно, все остальное - в произвольном
    /// порядке.
    /// </summary>
    public class PrinterComposition : IPrinter, IPrinterParams, IPrinterOutput 
    {
        protected static log4net.ILog log = log4net.LogManager.GetLogger(typeof(PrinterComposition));

        #region IPrinterParams 
        /// <summary>
        /// Null until SetParams runs; every IPrinterParams member dereferences it.
        /// </summary>
        private IPrinterParams printerParams = null;

        public bool IsRealPrinter
        { get { return printerParams.IsRealPrinter; } }

        public System.Collections.IEnumerable PaperSizes
        { get { return printerParams.PaperSizes; } }

        public System.Drawing.Printing.PaperSize PaperSize
        { get { return printerParams.PaperSize; } }

        public System.Drawing.RectangleF PrintableArea
        { get { return printerParams.PrintableArea; } }

        public SizeF MeasureString(string text, Font font)
        {
            return printerParams.MeasureString(text, font);
        }
        public float GetHeight(Font font)
        {
            return printerParams.GetHeight(font);
        }
        #endregion

        #region IPrinterOutput - 
        /// <summary>
        /// Public and changeable by callers; each broadcast method iterates it, so it must not be
        /// changed by an output during a call.
        /// </summary>
        public ArrayList outputs = new ArrayList();
        public PrinterComposition()
        {
        }
        public PrinterComposition(IPrinterParams pp)
        {
            SetParams(pp);
        }

        public void SetParams(IPrinterParams pp)
        {
            this.printerParams = pp;
        }

        /// <summary>
        /// Write-only, because a single value cannot represent several outputs.
        /// </summary>
        public Point RenderingOrigin
        {
            set
            {
                foreach (IPrinterOutput po in outputs)
                {
                    po.RenderingOrigin = value;
                }
            }
        }
        public void ResetTransform()
        {
            foreach (IPrinterOutput po in outputs)
            {
                po.ResetTransform();
            }
        }

        /// <summary>
        /// Returns one state per output, indexed in the current list order, as an object array.
        /// </summary>
        public object SaveGraphicState()
        {
            object[] states = new object[ outputs.Count ];
            int i = 0;
            
            foreach (IPrinterOutput po in outputs)
            {
                states[i++] = po.SaveGraphicState();
            }

            return states;
        }
        /// <summary>
        /// Expects the array produced by SaveGraphicState with the outputs list unchanged in
        /// between; an added output would index past the array, and a removed or reordered one
        /// would get another output's state.
        /// </summary>
        public void RestoreGraphicState(object ostate)
        {
            object[] states = (object[])ostate;
            int i = 0;
            
            foreach (IPrinterOutput po in outputs)
            {
                po.RestoreGraphicState(states[i++]);
            }
        }
        public void DrawLine(Pen pen, float x1, float y1, float x2, float y2)
        {
            foreach (IPrinterOutput po in outputs)
            {
                po.DrawLine(pen, x1,y1,x2,y2);
            }
        }
        public void DrawLine(Pen pen, PointF pt1, PointF pt2)
        {
            foreach (IPrinterOutput po in outputs)
            {
                po.DrawLine(pen, pt1,pt2);
            }
        }

        public void DrawString(string s, Font font, Brush brush, float x, float y, StringFormat format)
        {
            foreach (IPrinterOutput po in outputs)
            {
                po.DrawString(s,font,brush,x,y, format);
            }
        }
        public void DrawString(string s, Font font, Brush brush, RectangleF layoutRectangle, StringFormat format)
        {
            foreach (IPrinterOutput po in outputs)
            {
                po.DrawString(s,font,brush,layoutRectangle, format);
            }
        }
        public void DrawRectangle(Pen pen, float x, float y, float width, float height)
        {
            foreach (IPrinterOutput po in outputs)
            {
                po.DrawRectangle(pen, x,y,width,height);
            }
        }
        public void FillRectangle(Brush brush, float x, float y, float width, float height)
        {
            foreach (IPrinterOutput po in outputs)
            {
                po.FillRectangle(brush, x,y,width,height);
            }
        }
        public void FillEllipse(Brush brush, float x, float y, float width, float height)
        {
            foreach (IPrinterOutput po in outputs)
            {
                po.FillEllipse(brush, x, y, width, height);
            }
        }
        /// <summary>
        /// When Clarified is set, a gamma of 0.25 is applied once by redrawing the source image
        /// onto itself, so the caller's Image is changed in place.
        /// </summary>
        public void DrawImage(Image image, float x, float y, float width, float height, bool Clarified)
        {
            if (Clarified)
            {
                try
                {
                    float gamma = 0.25f;
                    Graphics g = Graphics.FromImage(image);
                    System.Drawing.Imaging.ImageAttributes attributes = new System.Drawing.Imaging.ImageAttributes();
                    attributes.SetGamma(gamma);

                    g.DrawImage(image, 
                                new Rectangle(Point.Empty, image.Size),
                                0, 0, image.Width, image.Height, 
                                System.Drawing.GraphicsUnit.Pixel,
                                attributes );
                }
                catch (Exception ex)
                {
                    // If the gamma pass fails (for example Graphics.FromImage cannot draw on
                    // indexed-pixel images), the image is drawn on no output at all.
                    log.Error(ex);
                    return;
                }
            }

            foreach (IPrinterOutput po in outputs)
            {
                // Passes false because the gamma was already applied above; each output would
                // otherwise apply it again.
                po.DrawImage(image, x, y, width, height, false);
            }
        }
        public void TranslateTransform(float dx, float dy)
        {
            foreach (IPrinterOutput po in outputs)
            {
                po.TranslateTransform(dx, dy);
            }
        }
        public void ScaleTransform(float sx, float sy)
        {
            foreach (IPrinterOutput po in outputs)
            {
                po.ScaleTransform(sx, sy);
            }
        }
        public void RotateTransform(float angle)
        {
            foreach (IPrinterOutput po in outputs)
            {
                po.RotateTransform(angle);
            }
        }
        public void RotateTransformNotAppend(float angle)
        {
            foreach (IPrinterOutput po in outputs)
            {
                po.RotateTransformNotAppend(angle);
            }
        }
        public void Echo(string txt)
        {
            foreach (IPrinterOutput po in outputs)
            {
                po.Echo(txt);
            }
        }
        public void DrawPolygon(Pen pen, PointF[] points)
        {
            foreach (IPrinterOutput po in outputs)
            {
                po.DrawPolygon(pen, points);
            }
        }
        /// <summary>
        /// Reading returns the clip of the first output that is a GraphicsPrinterOutput or derives
        /// from it, or null when there is none; writing hands the same Region to every output.
        /// </summary>
        public System.Drawing.Region Clip
        {
            get 
            {
                foreach (IPrinterOutput po in outputs)
                {
                    if (po is GraphicsPrinterOutput)
                    {
                        return po.Clip;
                    }
                }

                return null;
            }
            set 
            {
                foreach (IPrinterOutput po in outputs)
                {
                    po.Clip = value;
                }    
            }
        }
        public void ResetClip()
        {
            foreach (IPrinterOutput po in outputs)
            {
                po.ResetClip();
            }
        }
        #endregion
    }

     /// <summary>
    /// Оболочка класса Graphics реализующая IPrinterOutput.
    /// </summary>
    public class GraphicsPrinterOutput :  IPrinterOutput
    {
        protected static log4net.ILog log = log4net.LogManager.GetLogger(typeof(GraphicsPrinterOutput));

        /// <summary>
        /// Must be assigned, through SetGraphics or a subclass, before any drawing member is used.
        /// </summary>
        protected System.Drawing.Graphics graphics;
        public void SetGraphics(Graphics g) 
        {
            this.graphics = g;
            // From here on all coordinates and sizes passed to this output are millimetres.
            g.PageUnit = GraphicsUnit.Millimeter;
        }
        public object SaveGraphicState() 
        {
            return graphics.Save();
        }
        public void RestoreGraphicState(object ostate) 
        {
            graphics.Restore( (System.Drawing.Drawing2D.GraphicsState) ostate);
        }
        public void TranslateTransform(float dx, float dy) 
        {
            graphics.TranslateTransform(dx, dy);
        }
        public void ScaleTransform(float sx, float sy) 
        {
            graphics.ScaleTransform(sx, sy);
        }
        /// <summary>
        /// Graphics.RotateTransform without an order prepends, so the rotation is applied in the
        /// current local coordinates, before the existing transform.
        /// </summary>
        public void RotateTransformNotAppend(float angle) 
        {
            graphics.RotateTransform(angle);
        }
        public void RotateTransform(float angle)
        {
            // Append applies the rotation after the existing transform, so it turns about the page
            // origin rather than about the translated origin.
            graphics.RotateTransform(angle, System.Drawing.Drawing2D.MatrixOrder.Append);
        }
        public void ResetTransform() 
        {
            graphics.ResetTransform();
        }
        public Point RenderingOrigin 
        {  
            set { graphics.RenderingOrigin = value; }
        }
        /// <summary>
        /// Рисует линию по координатам.
        /// </summary>
        public void DrawLine(Pen pen, float x1, float y1, float x2, float y2) 
        {
            graphics.DrawLine(pen, x1, y1, x2, y2);
        }
        public void DrawLine(Pen pen, PointF pt1, PointF pt2) 
        {
            graphics.DrawLine(pen, pt1, pt2);
        }

        public void DrawString(string s, Font font, Brush brush, float x, float y, StringFormat format)
        {
            graphics.DrawString(s, font, brush, x, y, format);
        }
        public void DrawString(string s, Font font, Brush brush, RectangleF layoutRectangle, StringFormat format)
        {
            graphics.DrawString(s, font, brush, layoutRectangle, format);
        }
        public void DrawRectangle(Pen pen, float x, float y, float width, float height)
        {
            graphics.DrawRectangle(pen, x,y, width, height);
        }
        public void FillRectangle(Brush pen, float x, float y, float width, float height)
        {
            graphics.FillRectangle(pen, x,y, width, height);
        }
        public void FillEllipse(Brush pen, float x, float y, float width, float height)
        {
            graphics.FillEllipse(pen, x, y, width, height);
        }

        public void DrawImage(Image image, float x, float y, float width, float height, bool Clarified)
        {
            if (Clarified)
            {
                try
                {
                    float gamma = 0.25f;
                    Graphics g = Graphics.FromImage(image);
                    System.Drawing.Imaging.ImageAttributes attributes = new System.Drawing.Imaging.ImageAttributes();
                    attributes.SetGamma(gamma);

                    g.DrawImage(image, 
                                new Rectangle(Point.Empty, image.Size),
                                0, 0, image.Width, image.Height, 
                                System.Drawing.GraphicsUnit.Pixel,
                                attributes );
                }
                catch (Exception ex)
                {
                    log.Error(ex);
                    return;
                }
            }
            // Draws at the given position scaled to width by height in the current page units.
            graphics.DrawImage(image, x, y, width, height);
        }

        /// <summary>
        /// Echo has no Graphics equivalent, so this output ignores it.
        /// </summary>
        public void Echo(string txt) {}

        public void DrawPolygon(Pen pen, PointF[] points)
        {
            graphics.DrawPolygon(pen, points);
        }
        public System.Drawing.Region Clip
        {
            get { return graphics.Clip; }
            set { graphics.Clip = value; }
        }
        public void ResetClip()
        {
            graphics.ResetClip();
        }
    }

    /// <summary>
    /// IPrinterParams - реализация, в которой параметры измеряются с помощью Graphics,
    /// остальное вызывно как обычно
    /// </summary>
    public class GraphicsPrinterParams : IPrinterParams
    {
        protected System.Drawing.Graphics graphics;
        public void SetGraphics(Graphics g) 
        {
            this.graphics = g;
        }


        /// <summary>
        /// Устанавливает версию для текущего принтера или для печати в
        /// файл: true/false. Эта функция может быть необходима для того, чтобы 
        /// внешний объект мог перенастроить объект IPrinterParams для 
        /// печати на принтере либо в файл, например, с целью настройки предварительного просмотра,
        /// или печати в файл.
        /// </summary>
        public bool IsRealPrinter 
        { 
            get { return _IsRealPrinter; }
            set { _IsRealPrinter = value; }
        }
        private bool _IsRealPrinter = true;



        /// <summary>
        /// Starts empty and is filled only through the setter.
        /// </summary>
        private System.Collections.ArrayList paperSizes = new System.Collections.ArrayList();
        /// <summary>
        /// Возвращает набор неэтких конвертов и бланков (определяет возможности принтера).
        /// </summary>
		public System.Collections.IEnumerable PaperSizes 
		{ 
			get { return paperSizes; }
            // Appends each element to the existing list and keeps earlier contents, so assigning
            // the same collection twice lists every size twice; each element must be a PaperSize
            // or the cast in the loop throws.
            set 
            {
                foreach (PaperSize ps in value)
                {
                    paperSizes.Add(ps);
                }
            }
		}

        private System.Drawing.Printing.PaperSize paperSize;
		/// <summary>
		/// Выбранный формат бумаги.
		/// </summary>
		public System.Drawing.Printing.PaperSize PaperSize
		{
			get { return paperSize; }
            set { this.paperSize = value;}
		}
    
	    /// <summary>
	    /// Размер печатаемой области в миллиметрах ( сотых дюйма ) с 0 ( 0,0 ). 
	    /// </summary>

		public System.Drawing.RectangleF PrintableArea 
		{
			get
			{   
                return PrintingUtils.GetPrintableArea(this.graphics);
			}
		}
        public float GetHeight(Font font)
        {
            // Height of one line in the units of the Graphics's current page unit.
            return font.GetHeight(graphics);
        }
        public SizeF MeasureString(string text, Font font)
        {
            // Result is in the Graphics's page units, so it matches GraphicsPrinterOutput's
            // millimetres only when this Graphics uses millimetres too.
            return graphics.MeasureString(text, font);
        }
    }

}
