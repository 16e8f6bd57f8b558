/*
 * Connects a PrintDocument's begin, page and end events to the base manager's Begin_Print,
 * Print_Page and End_Print. At the start of a job the data array is reversed in place when
 * reversed printing is on, and at the end it is reversed back. Each page gets the event's
 * Graphics, a preview-or-printer flag and the paper settings before it is drawn. Optionally the
 * page is also rendered to a PNG plus a text log. BindPrinterDoc must be called before printing,
 * and a page-count callback must be set before the job ends, since it is invoked without a null
 * check.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Drawing.Printing;
using System.Windows.Forms;
using System.Reflection;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Diagnostics;
using GALRIRIX.PrintEnvelope.CustomBlank;

namespace GALRIRIX.PrintEnvelope
{
    class RealPrinter_PrintEnvelopeManager:PrintEnvelopeManager
    {
        public RealPrinter_PrintEnvelopeManager(IPrinter printer, Data[] dataarr, bool textGALRIRIX, string versionPEP)
            : base(printer, dataarr, textGALRIRIX, versionPEP)
        {
        }
        //========================================================================       
        #region Реализация метода печати для рабочего принтера
        
        ////////////////// PrinterDoc ////////////////////
        protected System.Drawing.Printing.PrintDocument m_PrintDoc = null;
        /// <summary>
        /// When set, this paper size overrides the document's default for every page.
        /// </summary>
        public System.Drawing.Printing.PaperSize m_DefaultPaperSize = null;
        public delegate void SetPageCount(int count);
        private SetPageCount delegateSetPageCount = null;
        /// <summary>
        /// Subscribes each handler once per call, so binding the same document twice runs every
        /// handler twice.
        /// </summary>
        public void BindPrinterDoc(PrintDocument printDoc)
        {
            m_PrintDoc = printDoc;
            printDoc.BeginPrint += new PrintEventHandler(PrintDocument1_BeginPrint);
            printDoc.PrintPage += new PrintPageEventHandler(PrintDocument1_PrintPage);
            printDoc.EndPrint += new PrintEventHandler(PrintDocument1_EndPrint);
        }
        public void SetDelegateSetPageCount(SetPageCount d)
        {
            delegateSetPageCount = d;
        }

        private void PrintDocument1_BeginPrint(object sender, System.Drawing.Printing.PrintEventArgs e)
        {
            Settings s = Settings.GetInstance();
            if (s.APrintReversed)
            {
                m_PrintReversed = true;
                // Reverses the caller's array in place; EndPrint reverses it back when
                // m_PrintReversed is set.
                System.Array.Reverse(m_DataArr);
            }

            //если включены две настройки - обратная печать и печать некотрых конвертов 
            //тогда формируем два массива m_DataArr и indexArrayForPrintReversedAdnEnv 
            if (s.APrintReversed && s.APrintSomeEnv)
            {
                PrepareForReversedAndPrintSomeEnv();
            }
            // Runs after any reversal, so the base class sees the final order.
            Begin_Print();
        }
        private void PrintDocument1_PrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs ev)
        {
            log.Debug("PrintDocument1_PrintPage {");

            // m_Printer must be a RealGraphicPrinter here, or the cast throws.
            RealGraphicPrinter pr = (RealGraphicPrinter)m_Printer;
            System.Drawing.Graphics graph = ev.Graphics;
            pr.SetGraphics(graph);

            PrintController pc = m_PrintDoc.PrintController;
            // IsPreview is looked up by reflection, and is read from the document's current
            // controller when found.
            System.Reflection.PropertyInfo pi = pc.GetType().GetProperty("IsPreview");
            if (pi == null)
            {
                // Fallback guess: a physical printer clips to hard margins, so page bounds wider
                // than the visible clip count as a real printer.
                pr.PrinterParams.IsRealPrinter = ev.PageBounds.Width > graph.VisibleClipBounds.Width;
            }
            else
            {
                pr.PrinterParams.IsRealPrinter = !(bool)pi.GetValue(pc, null);
            }

            Settings settings = Settings.GetInstance();
            EnvelopeSize size = settings.AEnvelopeSize;

            FixPaperSize(pr);

            m_allPage = settings.APageEven && settings.APageOdd;

            if (RealGraphicPrinter.PrintLogIsEnabled)
            {
                Uri dllURI = new System.Uri(Assembly.GetExecutingAssembly().CodeBase);
                string filename = System.IO.Path.Combine(Settings.DirectoryLogs, System.IO.Path.GetFileName(dllURI.LocalPath));
                // For this page every drawing also goes to an image output; it is removed in
                // finally and then disposed, which writes the PNG. The file is named after the
                // executing assembly in the logs folder, so each page overwrites the last one.
                using (PrinterOutToImage img = new PrinterOutToImage(pr.PrinterParams, filename + ".pe.png"))
                {
                    pr.outputs.Add(img);
                    try
                    {
                        Print_Page();
                    }
                    finally
                    {
                        log.Debug("before pr.outputs.Remove(img);");
                        pr.outputs.Remove(img);
                        log.Debug("after pr.outputs.Remove(img);");
                    }
                }

                log.Debug("PrintDocument1_PrintPage 1");
                PrintLogAfterPrintPage(filename, settings, pr);

                log.Debug("PrintDocument1_PrintPage }");
            }
            else
            {
                Print_Page();
            }


            // Decided after Print_Page, against m_PageNo as Print_Page leaves it.
            ev.HasMorePages = NeedMorePages();
        }

        private bool NeedMorePages()
        {
            EnvelopeSize size = Settings.GetInstance().AEnvelopeSize;

            //вычисляем (по четности страниц) - нужно ли лишнюю страницу печатать
            int mod2 = m_DataArr.Length % this.m_CountEnvOnPage == 0 ? 0 : 1;

            //если печать по всем страницам, то количество (страниц*2), else (страниц)
            bool allPage = m_allPage;
            // Only the Form119 variants and CustomBlank keep the all-pages doubling; every other
            // size prints one page per sheet of records.
            switch (size)
            {
                case EnvelopeSize.Form119:
                case EnvelopeSize.Form119_new:
                case EnvelopeSize.Form119_ua:
                case EnvelopeSize.Form119_Kamch:
                case EnvelopeSize.Form119_Irkutsk:
                    break;
                case EnvelopeSize.CustomBlank:
                    if (Manager.Instance.CurrentIndex >= 0 && Manager.Instance.CurrentBlank.Pages.Count > 2)
                    { }
                    break;
                default:
                    allPage = false;
                    break;
            }

            if (allPage)
            {
                // With both even and odd pages selected the count doubles; in the example above
                // that gives 6, so pages keep coming while 6 is greater than m_PageNo.
                return ((m_DataArr.Length / this.m_CountEnvOnPage + mod2) * 2) > m_PageNo;
            }
            else
            {
                return m_DataArr.Length / this.m_CountEnvOnPage + mod2 > m_PageNo;
            }
        }

        private void FixPaperSize(RealGraphicPrinter pr)
        {
            if (m_DefaultPaperSize != null)
            {
                log.Debug(string.Format("pr.PrinterParams.PaperSize= m_DefaultPaperSize= {0};", this.m_DefaultPaperSize.PaperName));
                pr.PrinterParams.PaperSize = m_DefaultPaperSize;
                string nv = pr.PaperSize.PaperName;
                log.Debug(string.Format("new value of pr.PrinterParams.PaperSize is {0};", nv));
            }
            else
            {
                log.Debug(string.Format("pr.PrinterParams.PaperSize= m_PrintDoc.DefaultPageSettings.PaperSize= {0};", m_PrintDoc.DefaultPageSettings.PaperSize == null ? "null" : m_PrintDoc.DefaultPageSettings.PaperSize.PaperName));
                pr.PrinterParams.PaperSize = m_PrintDoc.DefaultPageSettings.PaperSize;
            }

            // Assigned on every page.
            pr.PrinterParams.PaperSizes = m_PrintDoc.PrinterSettings.PaperSizes;
        }

        private void PrintLogAfterPrintPage(string filename, Settings settings, RealGraphicPrinter pr)
        {
            // Overwritten on each page, in the system's default ANSI encoding.
            using (StreamWriter sw = new StreamWriter(filename + ".pe.log.txt", false, Encoding.Default))
            {
                sw.WriteLine("Принтер : " + m_PrintDoc.DefaultPageSettings.PrinterSettings.PrinterName);
                if (m_Data != null)
                {
                    sw.WriteLine("------------- Данные для конверта:");
                    m_Data.WriteToText(sw);
                }

                sw.WriteLine("------------- Настройки печати:");
                settings.SaveToWriter(sw);

                pr.SaveLog(sw);
            }
        }

        private void PrintDocument1_EndPrint(object sender, System.Drawing.Printing.PrintEventArgs e)
        {
            Settings s = Settings.GetInstance();
            if (s.APrintReversed && s.APrintSomeEnv)
            {
                PrepareForReversedAndPrintSomeEnv();
                // Resets the index so the next job starts from the beginning.
                indexArrayForPrintReversedAdnEnv = 0;
            }

            if (m_PrintReversed)
            {
                m_PrintReversed = false;
                System.Array.Reverse(m_DataArr);
            }
            End_Print();

            // With two pages per envelope the page number is halved using integer division, so 6
            // becomes 3 and 5 becomes 2.
            int countPageGeneratedByPrint = (Print2PagesPerEnvelope(s.AEnvelopeSize)) ? (m_PageNo / 2) : (m_PageNo);
            
            delegateSetPageCount(countPageGeneratedByPrint);
        }

        #endregion
    }
}
