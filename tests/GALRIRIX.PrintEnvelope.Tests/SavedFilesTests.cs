using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using GALRIRIX.PrintEnvelope.CustomBlank;
using Xunit;

namespace GALRIRIX.PrintEnvelope.Tests
{
    /// <summary>
    /// Files the envelope printing saves (printer parameters, custom blanks) read back as written,
    /// and several envelopes on one sheet each get their own place.
    /// </summary>
    public class SavedFilesTests
    {
        [Fact]
        public void PrinterParametersLoadBackAsSaved()
        {
            string file = Path.Combine(Path.GetTempPath(), "pp-" + Guid.NewGuid().ToString("N") + ".txt");
            try
            {
                // The parameters recorded while measuring: no paper size was asked for, and the
                // empty address line was measured with one font, the city with another.
                var sniffer = new PrinterParamsSniffer(new ConstPrinterParams());
                sniffer.MeasureString("", new Font(FontFamily.GenericSansSerif, 10));
                sniffer.MeasureString("Москва", new Font(FontFamily.GenericSansSerif, 12));
                sniffer.SaveToFile(file);
                string saved = File.ReadAllText(file);

                var loaded = new ConstPrinterParams();
                loaded.LoadFromFile(file);
                loaded.SaveToFile(file);

                Assert.Null(loaded.PaperSize);
                Assert.Equal(saved, File.ReadAllText(file));
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void BlankWithAnEmptyBackSideLoadsBack()
        {
            string file = Path.Combine(Path.GetTempPath(), "blank-" + Guid.NewGuid().ToString("N") + ".xml");
            try
            {
                ICustomBlank blank = Templates.BuildEnvelopeBlank(2);
                ((IPageSpecification)blank.Pages[1]).Fields.Clear();
                FileUtils.SaveToXmlFile(file, blank);

                ICustomBlank loaded = FileUtils.LoadFromXmlFile(file);

                Assert.Equal(2, loaded.Pages.Count);
                var front = ((IPageSpecification)blank.Pages[0]).Fields.Cast<IFieldSpecification>();
                var loadedFront = ((IPageSpecification)loaded.Pages[0]).Fields.Cast<IFieldSpecification>();
                Assert.Equal(front.Select(f => f.Name + f.NormalLocation.Lines.Count),
                    loadedFront.Select(f => f.Name + f.NormalLocation.Lines.Count));
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void SeveralEnvelopesOnASheetAreSetSideBySide()
        {
            Settings settings = Settings.GetInstance();
            EnvelopeSize oldSize = settings.AEnvelopeSize;
            RealGraphicPrinter.Debug = true;
            settings.AHighlightPrintableArea = false;
            settings.APrintSomeEnv = true;
            settings.AEnvelopeSize = EnvelopeSize.EnvelopeC6;
            try
            {
                var printer = new RealGraphicPrinter();
                printer.PrinterParams.IsRealPrinter = false;
                printer.PrinterParams.PaperSize = PrintEnvelopeManager.PaperSizeA3;
                var data = new[]
                {
                    new Data { ToName = "Первый", ToAddr = "Москва", ToIndex = "101000" },
                    new Data { ToName = "Второй", ToAddr = "Тверь", ToIndex = "170100" },
                };
                string log;
                using (var bitmap = new Bitmap(1654, 1169))
                using (Graphics graphics = Graphics.FromImage(bitmap))
                {
                    graphics.PageUnit = GraphicsUnit.Millimeter;
                    printer.SetGraphics(graphics);
                    var manager = new PrintEnvelopeManager(printer, data, false, "");
                    manager.Begin_Print();
                    manager.Print_Page();
                    manager.End_Print();
                    var writer = new StringWriter();
                    printer.SaveLog(writer);
                    log = writer.ToString();
                }
                // Each envelope is drawn from a fresh transform moved to its place on the sheet.
                var places = Regex.Matches(log, @"ResetTransform\s+TranslateTransform ([-\d.]+),")
                    .Cast<Match>().Select(m => float.Parse(m.Groups[1].Value, CultureInfo.InvariantCulture)).ToList();
                // C6 is 162 mm long, so the second envelope starts 162 mm to the right of the first.
                Assert.Equal(2, places.Count);
                Assert.Equal(162, places[1] - places[0], 0);
            }
            finally
            {
                settings.APrintSomeEnv = false;
                settings.AEnvelopeSize = oldSize;
            }
        }
    }
}
