/*
 * Draws a page into an in-memory bitmap, in millimetre units, and writes it to a PNG file when
 * disposed. The bitmap is sized from the printable area of the given IPrinterParams, which this
 * code reads as inches, at a fixed 3.8 pixels per millimetre. On Dispose the drawing is placed, at
 * the printable area's offset, onto a grey sheet sized either to the current envelope's paper or
 * to the smallest page in a doubling series starting at 148 by 210 mm. The static helpers convert
 * between hundredths of an inch, inches, millimetres and pixels. Callers have to dispose the
 * object to get the file.
 */
using System;
using System.Drawing.Printing;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Реализация интерфейса IPrinterOutput для вывода в изображение.
	/// 
	/// Специальной функции в принтере для печати изображения на принтере
	/// нет, нужно вычислить минимальный размер листа бумаги для печати содержимого
	/// картинки и заглушки по краям.
	/// </summary>
    public class PrinterOutToImage : GraphicsPrinterOutput, IDisposable
    {
		/// <summary>
		/// Fixed scale used by every pixel conversion here; 1 mm is 3.8 px.
		/// </summary>
		public const double PixelOnMillimetr = 3.8;
        private System.Drawing.Image image;
        private string FileName;
        private IPrinterParams m_PrinterParams;

        [System.Runtime.InteropServices.DllImport("gdi32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto)]
        public static extern IntPtr DeleteObject(IntPtr hObject);

        public static float HundredthsOfAnInchToMillimetr(double hundredths_of_an_inch)
        {
            // A hundredth of an inch is 0.254 mm, so 100 becomes 25.4.
            return (float) (hundredths_of_an_inch * 0.254);
        }

        private static double MillimetrToHundredthsOfAnInch(double millimeters)
        {
            return (millimeters / 0.254);
        }

        public static double InchToMillimetr(double inch)
        {
            return inch * 25.4;
        }
        private int HundredthsOfAnInchToPixel(double hundredths_of_an_inch)
        {
            // Truncates toward zero; 100 hundredths give 25.4 mm times 3.8, which is 96.52 and
            // becomes 96 px.
            return (int)(hundredths_of_an_inch * 0.254 * PixelOnMillimetr);
        }
        private int InchToPixel(double inch)
        {
            return (int)(inch * 25.4 * PixelOnMillimetr);
        }

		/// <summary>
		/// Создает устройство для печати под тот размер конверта,
		/// который указан в принтере.
		/// </summary>
		/// <param name="p">Параметры принтера</param>
		/// <param name="fname">Имя файла для сохранения изображения</param>
        public PrinterOutToImage(IPrinterParams p, string fname )
        {
            this.m_PrinterParams = p;
            this.FileName = fname;

            PaperSize ps = p.PaperSize;
            System.Drawing.RectangleF pageRect = m_PrinterParams.PrintableArea;
            // Width and height are read as inches; 8.0 gives 8 × 25.4 × 3.8 = 772.16, which
            // becomes 772 px.
            int w = InchToPixel(pageRect.Width);
            int h = InchToPixel(pageRect.Height);
            
            using (System.Drawing.Bitmap templateBmp = new Bitmap(w, h))
            {
                // Image.FromHbitmap returns a copy, so the GDI handle is released right away in
                // the finally block.
                IntPtr hbitmap = templateBmp.GetHbitmap();

                try
                {
                    image = Image.FromHbitmap(hbitmap);
                }
                finally
                {
                    DeleteObject(hbitmap);
                }
            }

            graphics = Graphics.FromImage(image);
            // Drawing calls inherited from GraphicsPrinterOutput can then use millimetres on this
            // bitmap.
            graphics.PageUnit = GraphicsUnit.Millimeter;
            graphics.Clear(Color.FromArgb(255,255,255));
        }

        /// <summary>
        /// Находит первый из стандартных бланков ближайший к заданному
        /// </summary>
        /// <param name="ps">Профиль печати бланка стандартным PaperSize</param>
        /// <returns>Профиль печати бланка, соответсвующий стандартному состоянию объекта PaperSize</returns>
        /// 
        public static PaperSize GetNearestStandardPaper(PaperSize ps)
        {
            // Arguments are passed to the sizing helper as height then width, and its pixel result
            // is turned back into millimetres and then hundredths. Example: 413 by 583 hundredths
            // gives 104.9 by 148.1 mm and stops at 148 by 210 mm, which is 562 by 798 px and comes
            // back as 582 by 826 hundredths.
            double pw = HundredthsOfAnInchToMillimetr(ps.Width); //в мм всей области printableArea, которая может быть больше ps
            double ph = HundredthsOfAnInchToMillimetr(ps.Height);

            double withIgnorePaper, heightIgnorePaper;

            GetSizeOfPageForPrintableArea(ph, pw, out withIgnorePaper, out heightIgnorePaper);

            double stdWithPaper = withIgnorePaper / PixelOnMillimetr;
            double stdHeightParper = heightIgnorePaper / PixelOnMillimetr;

            int w = (int)MillimetrToHundredthsOfAnInch(stdWithPaper);
            int h = (int)MillimetrToHundredthsOfAnInch(stdHeightParper);

            return new PaperSize("AX",w,h);
        }
     
        /// <summary>
        /// вычисляет количество пикселей на печатаемой области для A3 ..A6
        /// </summary>
        /// <param name="width">ширина области печати</param>
        /// <param name="height">высота области печати</param>
        public static void GetSizeOfPageForPrintableArea(double width, double height, out double iwidth, out double iheight)
        {
            iwidth = 148;//A6
            iheight = 210;//A6

            // Each step makes the next page in the series (new width = old height, new height =
            // twice old width): 148×210, 210×296, 296×420 and so on. The loop stops once iwidth
            // exceeds height and iheight exceeds width, and after six steps it ends at 1184×1680
            // whatever the input. Example: width 100 and height 150 stop at 210×296, returned as
            // 798 by 1124 px.
            for (int i = 0; i < 6; i++)
            {
                if (iwidth > height && iheight > width)
                {
                    break;
                }

                double tempw = iwidth;
                iwidth = iheight;
                iheight = 2 * tempw;
            }

            iwidth = (int)(iwidth * PixelOnMillimetr);
            iheight = (int)(iheight * PixelOnMillimetr);
        }
		/// <summary>
		/// Сформированную картинку сохраняет в файл.
		/// </summary>
        public void Dispose()
        {
            log.Debug("PrinterOutToImage.Dispose {");
            Settings S = Settings.GetInstance();

            EnvelopeMetrics metrics = Factory.Metrics( S.AEnvelopeSize);
            PaperSize ps = metrics.PaperSize;

            System.Drawing.RectangleF printerArea;

            printerArea = m_PrinterParams.PrintableArea;

            // Printable area values are read as inches and converted to millimetres for placing
            // the drawing on the sheet.
            float left = (float)InchToMillimetr(printerArea.Left);
            float top = (float)InchToMillimetr(printerArea.Top);
            float width = (float)InchToMillimetr(printerArea.Width);
            float height = (float)InchToMillimetr(printerArea.Height);

            double temp_sizew = HundredthsOfAnInchToMillimetr(ps.Width); //ширина листа ps бейджа
            double temp_sizeh = HundredthsOfAnInchToMillimetr(ps.Height);//высота листа ps бейджа

            //если вытянутые печатаемая область в котрой лежит ps то печатаем огньми (иначе печатаем в миллиметрах)
            double w, h;
            // When the printable area is narrower than the paper's height and shorter than its
            // width, the sheet is the paper itself with its sides swapped, in pixels.
            if (width < temp_sizeh && height < temp_sizew)
            {
                w = HundredthsOfAnInchToPixel(ps.Height);
                h = HundredthsOfAnInchToPixel(ps.Width);
            }
            else 
            {
                // The out arguments are swapped, so the helper's width becomes h and its height
                // becomes w.
                GetSizeOfPageForPrintableArea(width, height,
                                              out h, out w);

                using (Pen redPen = new Pen(Brushes.Red, 0.1f))
                {
                    // Outlines the paper in red, 0.1 mm wide, with its sides swapped, on the
                    // drawing before it is placed.
                    graphics.DrawRectangle(redPen, 0, 0, (float)temp_sizeh, (float)temp_sizew);
                }
            }

            // Closed before the bitmap is reused as a source below.
            graphics.Dispose();

            log.Debug("PrinterOutToImage.Dispose 0");
            using (Bitmap templateBmp = new Bitmap( (int)w, (int)h))
            {
                IntPtr hbitmap = templateBmp.GetHbitmap();
                try
                {
                    using (Image b = Image.FromHbitmap(hbitmap))
                    {
                        log.Debug("PrinterOutToImage.Dispose 1");
                        using (Graphics g = Graphics.FromImage(b))
                        {
                            log.Debug("PrinterOutToImage.Dispose 2");

                            g.PageUnit = GraphicsUnit.Millimeter;
                            // Sheet areas the drawing does not cover stay light grey, apart from
                            // the white bitmap itself.
                            Color clearColor = Color.FromArgb(230, 230, 230);
                            g.Clear(clearColor);

                            // Draws the page at the printable area's offset, scaled to its size in
                            // millimetres.
                            g.DrawImage(image, left,
                                        top,
                                        width,
                                        height);
                            image.Dispose();
                            log.Debug("PrinterOutToImage.Dispose 3");
                        }

                        log.Debug("PrinterOutToImage.Dispose 4 \"" + this.FileName + "\""); 
                        b.Save(this.FileName, ImageFormat.Png);
                        log.Debug("PrinterOutToImage.Dispose 5");
                    }
                }
                finally 
                {
                    DeleteObject(hbitmap);
                }
            }
            log.Debug("PrinterOutToImage.Dispose }");

            image.Dispose();
            graphics.Dispose();
        }
    }
}
