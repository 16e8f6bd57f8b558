using System;
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml.Packaging;
using OBVEVO.Reports.CS.ReportLib;
using OBVEVO.Reports.CS.ReportLib.PDFGenerator;
using W = DocumentFormat.OpenXml.Wordprocessing;
using Xunit;

namespace OBVEVO.Reports.CS.ReportLib.Tests
{
    /// <summary>An element as the program's report module hands them in: the debtor's name from the context.</summary>
    public class EDebtor : Element
    {
        [ElementAttribute("Наименование", "________")]
        internal Attribute name;

        public EDebtor() : base("ДОЛЖНИК", ElementKind.AUTO, "Должник")
        {
        }

        protected override void _Eval(object context)
        {
            name.Value = (string)context;
        }
    }

    public class GenerationTests
    {
        private static string NewFolder()
        {
            string dir = Path.Combine(Path.GetTempPath(), "reportlib-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        /// <summary>A Word template whose merge field names an element's attribute, as users make them with the add-in.</summary>
        private static void WriteTemplate(string path)
        {
            using (var package = WordprocessingDocument.Create(path, DocumentFormat.OpenXml.WordprocessingDocumentType.Document))
            {
                package.AddMainDocumentPart().Document = new W.Document(new W.Body(new W.Paragraph(
                    new W.Run(new W.Text("Должник: ") { Space = DocumentFormat.OpenXml.SpaceProcessingModeValues.Preserve }),
                    new W.Run(new W.FieldChar { FieldCharType = W.FieldCharValues.Begin }),
                    new W.Run(new W.FieldCode(" MERGEFIELD LORDATEC.ДОЛЖНИК.Наименование \\* MERGEFORMAT ")),
                    new W.Run(new W.FieldChar { FieldCharType = W.FieldCharValues.Separate }),
                    new W.Run(new W.Text("«Наименование»")),
                    new W.Run(new W.FieldChar { FieldCharType = W.FieldCharValues.End }))));
            }
        }

        [Fact]
        public void DocumentFromMetaInfFillsTheWordTemplateThroughWord()
        {
            string dir = NewFolder();
            File.WriteAllText(Path.Combine(dir, "meta-inf.xml"),
                "<documents><document id=\"test::letter\" name=\"Письмо\"><form>letter.docx</form><blank>letter.docx</blank><engine>WORD_DOC</engine></document></documents>");
            File.WriteAllText(Path.Combine(dir, "letter.xml"), "<elements><element id=\"ДОЛЖНИК\"/></elements>");
            WriteTemplate(Path.Combine(dir, "letter.docx"));
            Config.TheInstance.TplDir = dir;
            Config.TheInstance.TmpDir = dir;
            Config.TheInstance.AppPrefix = "LORDATEC";
            Config.TheInstance.SilenceMode = true;
            ElementFactory.TheInstance.Register("должник", typeof(EDebtor));
            DocumentFactory.TheInstance.Reset();
            DocumentFactory.TheInstance.LoadDocumentMetainfo();

            IDocument doc = DocumentFactory.TheInstance.Produce("test::letter", "ООО «Ромашка»");
            string result = Path.Combine(dir, "Письмо.docx");
            bool interrupted = new GenerationController(doc, false, result, false).Generate();

            Assert.False(interrupted);
            using (var package = WordprocessingDocument.Open(result, false))
            {
                Assert.Equal("Должник: ООО «Ромашка»", package.MainDocumentPart.Document.Body.InnerText);
            }
        }

        [Fact]
        public void HtmlFormReportsAreSavedToTheirDestinationInSilenceMode()
        {
            string dir = NewFolder();
            File.WriteAllText(Path.Combine(dir, "meta-inf.xml"), "<documents>"
                + "<document id=\"test::note\" name=\"Справка\"><form>note.xsl</form><engine>WORD_XSLT</engine></document>"
                + "<document id=\"test::sheet\" name=\"Ведомость\"><form>note.xsl</form><engine>EXCEL_XSLT</engine></document></documents>");
            File.WriteAllText(Path.Combine(dir, "note.xml"), "<elements><element id=\"ДОЛЖНИК\"/></elements>");
            File.WriteAllText(Path.Combine(dir, "sheet.xml"), "<elements><element id=\"ДОЛЖНИК\"/></elements>");
            File.WriteAllText(Path.Combine(dir, "note.xsl"), "<xsl:stylesheet version=\"1.0\" xmlns:xsl=\"http://www.w3.org/1999/XSL/Transform\"><xsl:template match=\"/\">"
                + "<html><body><table><tr><td>Справка о должнике</td></tr></table></body></html></xsl:template></xsl:stylesheet>");
            Config.TheInstance.TplDir = dir;
            Config.TheInstance.TmpDir = dir;
            Config.TheInstance.AppPrefix = "LORDATEC";
            Config.TheInstance.SilenceMode = true;
            ElementFactory.TheInstance.Register("должник", typeof(EDebtor));
            DocumentFactory.TheInstance.Reset();
            DocumentFactory.TheInstance.LoadDocumentMetainfo();

            foreach (var (id, file) in new[] { ("test::note", "Справка.doc"), ("test::sheet", "Ведомость.xls") })
            {
                string result = Path.Combine(dir, file);
                Assert.False(new GenerationController(DocumentFactory.TheInstance.Produce(id, "ООО «Ромашка»"), false, result, false).Generate());
                Assert.True(File.Exists(result), file);
            }
        }

        [Fact]
        public void TrialPdfIsWatermarkedAndProtected()
        {
            string dir = NewFolder();
            Environment.SetEnvironmentVariable("Public", dir);
            string source = Path.Combine(dir, "Отчёт_t.html.doc");
            File.WriteAllText(source, "<html><body><p>Отчёт арбитражного управляющего</p></body></html>");

            string pdf = new PDFTrialGenerator(source).GenerateReport(false);

            Assert.Equal(Path.Combine(dir, "Documents", "LORDATEC", "Отчёт.pdf"), pdf);
            Assert.False(File.Exists(source));
            var reader = new iTextSharp.text.pdf.PdfReader(pdf);
            Assert.True(reader.IsEncrypted());
            var resources = reader.GetPageN(1).GetAsDict(iTextSharp.text.pdf.PdfName.Resources);
            var images = resources.GetAsDict(iTextSharp.text.pdf.PdfName.Xobject);
            Assert.NotNull(images);
            Assert.Contains(images.Keys.Cast<iTextSharp.text.pdf.PdfName>(), key => iTextSharp.text.pdf.PdfName.Image.Equals(((iTextSharp.text.pdf.PdfDictionary)iTextSharp.text.pdf.PdfReader.GetPdfObject(images.Get(key))).Get(iTextSharp.text.pdf.PdfName.Subtype)));
        }
    }
}
