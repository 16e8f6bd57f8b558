// Stand-in for Microsoft Word (see Document.cs): writes the document as a PDF (wdFormatPDF), as
// Word's export does, through iTextSharp: one paragraph per Word paragraph and the tables as grids
// of their cell texts, on A4 pages. The font is a TrueType font with Cyrillic letters found on this
// machine (DejaVu Sans, Liberation Sans or Arial), else the PDF base font Helvetica.
using System;
using System.IO;
using System.Linq;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace Microsoft.Office.Interop.Word
{
    internal static class PdfFile
    {
        private static readonly string[] Fonts =
        {
            "/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf",
            "/usr/share/fonts/truetype/liberation/LiberationSans-Regular.ttf",
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "arial.ttf")
        };

        internal static void Write(DocumentImpl document, string path)
        {
            string fontFile = Fonts.FirstOrDefault(File.Exists);
            var baseFont = fontFile != null ? BaseFont.CreateFont(fontFile, BaseFont.IDENTITY_H, BaseFont.EMBEDDED) : BaseFont.CreateFont(BaseFont.HELVETICA, BaseFont.CP1252, BaseFont.NOT_EMBEDDED);
            var font = new iTextSharp.text.Font(baseFont, 11);
            using (var stream = new FileStream(path, FileMode.Create))
            {
                var pdf = new iTextSharp.text.Document(iTextSharp.text.PageSize.A4);
                PdfWriter.GetInstance(pdf, stream);
                pdf.Open();
                pdf.Add(new iTextSharp.text.Paragraph(" ", font));
                string text = document.Text.ToString();
                int position = 0;
                foreach (string paragraph in text.Split('\r'))
                {
                    foreach (var table in document.TableList.Where(t => t.Anchor == position || position + paragraph.Length >= text.Length && t.Anchor > position))
                    {
                        pdf.Add(Table(table, font));
                    }
                    if (position < text.Length)
                    {
                        pdf.Add(new iTextSharp.text.Paragraph(paragraph.Replace('\v', '\n').Replace('\f', '\n'), font));
                    }
                    position += paragraph.Length + 1;
                }
                pdf.Close();
            }
        }

        private static PdfPTable Table(TableImpl table, iTextSharp.text.Font font)
        {
            var grid = new PdfPTable(Math.Max(1, table.ColumnCount)) { WidthPercentage = 100 };
            foreach (var row in table.RowList)
            {
                foreach (var cell in row)
                {
                    grid.AddCell(new iTextSharp.text.Phrase(cell.Text.Replace('\r', '\n'), font));
                }
                grid.CompleteRow();
            }
            return grid;
        }
    }
}
