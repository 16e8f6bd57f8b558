using System.Drawing;
using System.IO;
using System.Linq;
using Docum.Extensions;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using OBVEVO.Reports.CS.ReportLib;
using Xunit;

namespace Docum.Tests
{
    public class FillTests
    {
        private static Paragraph FieldParagraph(string label, string name)
        {
            return new Paragraph(
                new Run(new Text(label) { Space = SpaceProcessingModeValues.Preserve }),
                new Run(new FieldChar { FieldCharType = FieldCharValues.Begin }),
                new Run(new FieldCode(" MERGEFIELD LORDATEC." + name + " \\* MERGEFORMAT ")),
                new Run(new FieldChar { FieldCharType = FieldCharValues.Separate }),
                new Run(new RunProperties(new Italic()), new Text("«" + name + "»")),
                new Run(new FieldChar { FieldCharType = FieldCharValues.End }));
        }

        /// <summary>A user's DOCX template: its parameters are found and filled with text, text with bold parts and line breaks, and a table.</summary>
        [Fact]
        public void TemplateParametersAreFilledWithTextAndTable()
        {
            var stream = new MemoryStream();
            using (var doc = WordprocessingDocument.Create(stream, WordprocessingDocumentType.Document))
            {
                doc.AddMainDocumentPart().Document = new DocumentFormat.OpenXml.Wordprocessing.Document(new Body(
                    FieldParagraph("Должник: ", "Должник.Наименование"),
                    FieldParagraph("Адрес: ", "Должник.Адрес"),
                    new Paragraph(new SimpleField(new Run(new Text("«Кредиторы.Реестр»"))) { Instruction = " MERGEFIELD LORDATEC.Кредиторы.Реестр " })));
            }
            using (var doc = WordprocessingDocument.Open(stream, true))
            {
                var fields = doc.GetDocumentParam().ToList();
                Assert.Equal(new[] { "LORDATEC.Должник.Наименование", "LORDATEC.Должник.Адрес", "Кредиторы.Реестр" }, fields.Select(f => f.FullParamName));
                Assert.Equal("Наименование", fields[0].ParamAttributeChain.Child.Name);

                fields[0].Field.FillValueInElement("ООО beginboldРомашкаendbold");
                fields[1].Field.FillValueInElement("г. Москва\nул. Ленина, 1");
                var table = new OBVEVO.Reports.CS.ReportLib.DataTable { Columns = 2 };
                var font = new System.Drawing.Font("Arial", 10);
                table.Rows.Add(new[] { "Кредитор", "Сумма" }.Select(t => new CellRow(t, font, 1, 0, ContentAlignment.MiddleCenter, true, false, 0, 100f)).ToList());
                table.Rows.Add(new[] { "ПАО Банк", "1 000,00" }.Select(t => new CellRow(t, font, 0, 0, ContentAlignment.MiddleLeft, true, false, 0, 100f)).ToList());
                fields[2].Field.FillValueInElement(doc, table);
            }
            using (var doc = WordprocessingDocument.Open(stream, false))
            {
                var body = doc.MainDocumentPart.Document.Body;
                var paragraphs = body.Elements<Paragraph>().Select(p => p.InnerText).ToList();
                Assert.Equal(new[] { "Должник: ООО Ромашка", "Адрес: г. Москва", "ул. Ленина, 1" }, paragraphs);
                var bold = body.Descendants<Run>().Where(r => r.RunProperties?.Bold != null).Select(r => r.InnerText).ToList();
                Assert.Contains("Ромашка", bold);
                var rows = body.Elements<Table>().Single().Elements<TableRow>().Select(r => r.Elements<TableCell>().Select(c => c.InnerText).ToArray()).ToList();
                Assert.Equal(new[] { new[] { "Кредитор", "Сумма" }, new[] { "ПАО Банк", "1 000,00" } }, rows);
            }
        }
    }
}
