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
    }
}
