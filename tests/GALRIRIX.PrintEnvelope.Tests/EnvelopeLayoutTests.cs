using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using System.IO;
using Xunit;

// Started side by side, these classes crash Mono's test host now and then (a native fault as their first
// methods start); the program prints envelopes on one thread: one test at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GALRIRIX.PrintEnvelope.Tests
{
    /// <summary>
    /// An envelope page drawn the way the preview draws it, with the printer's drawing log (the
    /// code's own debug output) recording every call.
    /// </summary>
    public class EnvelopeLayoutTests
    {
        [Fact]
        public void EnvelopePageCarriesRecipientSenderAndIndex()
        {
            RealGraphicPrinter.Debug = true;
            // The printable area is read from the printer driver (GDI), which this machine lacks.
            Settings.GetInstance().AHighlightPrintableArea = false;
            var printer = new RealGraphicPrinter();
            printer.PrinterParams.IsRealPrinter = false;
            printer.PrinterParams.PaperSize = PrintEnvelopeManager.PaperSizeA4;
            var data = new Data
            {
                ToName = "ООО Ромашка", ToAddr = "Москва, ул. Лесная, д. 1", ToIndex = "101000",
                FromName = "Иванов И. И.", FromAddr = "Тверь, ул. Советская, д. 5", FromIndex = "170100",
            };
            string log;
            using (var bitmap = new Bitmap(1169, 827))
            using (Graphics graphics = Graphics.FromImage(bitmap))
            {
                graphics.PageUnit = GraphicsUnit.Millimeter;
                printer.SetGraphics(graphics);
                var manager = new PrintEnvelopeManager(printer, new[] { data }, false, "");
                manager.Begin_Print();
                manager.Print_Page();
                manager.End_Print();
                var writer = new StringWriter();
                printer.SaveLog(writer);
                log = writer.ToString();
            }
            // Each drawn string is logged with its position in millimetres from the page corner.
            var lines = Regex.Matches(log, @"Строка\s+Координаты:\s+([\d.]+),\s+([\d.]+)\s+Текст: ([^\r\n]*)")
                .Cast<Match>().Select(m => new { X = Parse(m.Groups[1].Value), Y = Parse(m.Groups[2].Value), Text = m.Groups[3].Value }).ToList();
            var sender = lines.Single(l => l.Text == "Иванов И. И.");
            var recipient = lines.Single(l => l.Text == "Ромашка");
            // The sender goes in the upper left, the recipient in the lower right of the envelope.
            Assert.True(sender.X < 100 && sender.Y < 40, "sender at " + sender.X + ";" + sender.Y);
            Assert.True(recipient.X >= 100 && recipient.Y >= 50, "recipient at " + recipient.X + ";" + recipient.Y);
            Assert.Contains(lines, l => l.Text == "101000");
            Assert.Contains(lines, l => l.Text == "170100");
        }

        private static float Parse(string s) => float.Parse(s, CultureInfo.InvariantCulture);
    }
}
