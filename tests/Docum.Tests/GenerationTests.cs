using System.IO;
using System.Linq;
using System.Text;
using Docum.Extensions;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using OBVEVO.Reports.CS.ReportLib;
using Xunit;

namespace Docum.Tests
{
    public class GenerationTests
    {
        [Fact]
        public void ConvertingAnHtmPageKeepsThePageAndWritesTheDocumentBesideIt()
        {
            string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
            try
            {
                string page = Path.Combine(dir, "page.htm");
                string html = "<html><body><p>Текст</p></body></html>";
                File.WriteAllText(page, html, new UTF8Encoding(false));

                Docum.Controllers.GenerationController.ConvertHTMLToDOCX(page);

                Assert.Equal(html, File.ReadAllText(page));
                Assert.True(File.Exists(Path.Combine(dir, "page-3-ConvertedByHtmlToWml.docx")));
            }
            finally { Directory.Delete(dir, true); }
        }

        [Fact]
        public void TableParameterInsideATableCellIsFilled()
        {
            var stream = new MemoryStream();
            using (var doc = WordprocessingDocument.Create(stream, DocumentFormat.OpenXml.WordprocessingDocumentType.Document))
            {
                doc.AddMainDocumentPart().Document = new DocumentFormat.OpenXml.Wordprocessing.Document(new Body(new Table(new TableRow(new TableCell(
                    new Paragraph(new SimpleField(new Run(new Text("«Кредиторы.Реестр»"))) { Instruction = " MERGEFIELD LORDATEC.Кредиторы.Реестр " }))))));
            }
            using (var doc = WordprocessingDocument.Open(stream, true))
            {
                var field = doc.GetDocumentParam().Single();
                var table = new OBVEVO.Reports.CS.ReportLib.DataTable { Columns = 1 };
                table.Rows.Add(new[] { new CellRow("ПАО Банк", new System.Drawing.Font("Arial", 10), 0, 0, System.Drawing.ContentAlignment.MiddleLeft, true, false, 0, 100f) }.ToList());
                field.Field.FillValueInElement(doc, table);
            }
            using (var doc = WordprocessingDocument.Open(stream, false))
            {
                var cell = doc.MainDocumentPart.Document.Body.Descendants<TableCell>().First();
                Assert.Equal("ПАО Банк", cell.Elements<Table>().Single().InnerText);
                Assert.IsType<Paragraph>(cell.LastChild);
            }
        }
    }
}
