/*
 * Fixed, printer-independent IPrinterParams for debugging: measurements come from simple formulas
 * rather than a device.
 */
using System.Collections.Generic;
using System.Drawing.Printing;
using System.Drawing;

namespace GALRIRIX.PrintEnvelope
{
    /// <summary>
    /// Для отладки: фиксированные параметры принтера
    /// </summary>
    public class HardCodePrinterParams : IPrinterParams
    {
        /// <summary>
        /// Stays null until SetPaperSize is called.
        /// </summary>
        protected PaperSize paperSize = null;
        public HardCodePrinterParams()
        {
        }
        protected bool _IsRealPrinter = true;

        public void SetRealPrinter(bool rp) { _IsRealPrinter = rp; }
        public void SetPaperSize(PaperSize ps) { this.paperSize = ps; }
        public bool IsRealPrinter { get { return _IsRealPrinter; } }
        
        /// <summary>
        /// Each read builds a new PrintDocument and returns the paper sizes of the printer that
        /// PrintDocument uses.
        /// </summary>
        public System.Collections.IEnumerable PaperSizes
        { get { return (new PrintDocument()).PrinterSettings.PaperSizes; } }

        public System.Drawing.Printing.PaperSize PaperSize
        { get { return paperSize; } }

        public System.Drawing.RectangleF PrintableArea
        { get { return new RectangleF(0, 0, 10f, 10f); } }

        public SizeF MeasureString(string text, Font font)
        {
            // Width is two units per character and height is always 10; for example "abcd"
            // measures 8 by 10.
            return new SizeF(text.Length * 2, 10); 
        }
        public float GetHeight(Font font)
        {
            return font.GetHeight();
        }
    }
}
