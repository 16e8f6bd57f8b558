using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using Docum.Extensions;
using A = DocumentFormat.OpenXml.Drawing;
using DW = DocumentFormat.OpenXml.Drawing.Wordprocessing;
using PIC = DocumentFormat.OpenXml.Drawing.Pictures;

namespace Docum.Controllers
{
    /// <summary>
    /// Builds the document parts that replace a parameter's field: text split into paragraphs at
    /// its line breaks, text with bold parts (marked beginbold ... endbold, as the report elements
    /// write them), a picture scaled to the page and a table over the page width.
    /// </summary>
    public static class DocumentParamController
    {
        public const string BeginBold = "beginbold";
        public const string EndBold = "endbold";

        private static readonly string[] LineBreaks = { "\r\n", "\n", "\r" };

        /// <summary>A value with neither line breaks nor bold marks is written as it is.</summary>
        public static bool SimpleText(string text)
        {
            return !TextWithTransfer(text) && !TextWithBold(text);
        }

        public static bool TextWithTransfer(string text)
        {
            return text != null && LineBreaks.Any(text.Contains);
        }

        public static bool TextWithBold(string text)
        {
            return text != null && text.Contains(BeginBold);
        }

        /// <summary>
        /// One paragraph per line of the text, each with the paragraph's properties; the field's
        /// paragraph keeps its text before the placeholder on the first line.
        /// </summary>
        public static IEnumerable<OpenXmlElement> GetTextElements(string text, Paragraph paragraph)
        {
            var lines = text.Split(LineBreaks, StringSplitOptions.None);
            var result = new List<OpenXmlElement>();
            var template = paragraph.Elements<Run>().LastOrDefault(r => r.GetFirstChild<Text>() != null);
            for (int i = 0; i < lines.Length; i++)
            {
                Paragraph line;
                if (i == 0)
                {
                    line = (Paragraph)paragraph.CloneNode(true);
                    line.Elements<Run>().LastOrDefault(r => r.GetFirstChild<Text>() != null)?.Remove();
                }
                else
                {
                    line = new Paragraph();
                    if (paragraph.ParagraphProperties != null)
                        line.ParagraphProperties = (ParagraphProperties)paragraph.ParagraphProperties.CloneNode(true);
                }
                var run = template == null ? new Run() : (Run)template.CloneNode(false);
                if (template?.RunProperties != null)
                    run.RunProperties = (RunProperties)template.RunProperties.CloneNode(true);
                if (TextWithBold(lines[i]))
                    line.Append(CreateNewTextElementsWithCheckStyle(lines[i], run));
                else
                    line.Append(AddText(run, lines[i]));
                result.Add(line);
            }
            return result;
        }

        /// <summary>Runs like the given one for each part of the text; the parts between beginbold and endbold are bold.</summary>
        public static IEnumerable<OpenXmlElement> CreateNewTextElementsWithCheckStyle(string text, Run run)
        {
            var result = new List<OpenXmlElement>();
            bool bold = false;
            int position = 0;
            while (position < text.Length)
            {
                string mark = bold ? EndBold : BeginBold;
                int next = text.IndexOf(mark, position, StringComparison.Ordinal);
                string part = next < 0 ? text.Substring(position) : text.Substring(position, next - position);
                if (part.Length > 0)
                {
                    var copy = new Run();
                    copy.RunProperties = run.RunProperties == null ? new RunProperties() : (RunProperties)run.RunProperties.CloneNode(true);
                    if (bold && copy.RunProperties.Bold == null)
                        copy.RunProperties.Bold = new Bold();
                    result.Add(AddText(copy, part));
                }
                if (next < 0)
                    break;
                position = next + mark.Length;
                bold = !bold;
            }
            return result;
        }

        private static Run AddText(Run run, string text)
        {
            foreach (var old in run.Elements<Text>().ToList())
                old.Remove();
            run.Append(new Text(text) { Space = SpaceProcessingModeValues.Preserve });
            return run;
        }

        /// <summary>The width between the margins of the document's last section, in twentieths of a point (A4 with 3 cm and 1.5 cm margins when the document says nothing).</summary>
        public static long GetPageWidth(WordprocessingDocument doc)
        {
            var section = doc.MainDocumentPart.Document.Body.Elements<SectionProperties>().LastOrDefault();
            long width = section?.GetFirstChild<PageSize>()?.Width?.Value ?? 11906;
            var margin = section?.GetFirstChild<PageMargin>();
            long left = margin?.Left?.Value ?? 1701;
            long right = margin?.Right?.Value ?? 850;
            return width - left - right;
        }

        /// <summary>The picture at its size (96 dpi), made smaller to fit the page width.</summary>
        public static Drawing CreateNewPictureElement(Bitmap bitmap, string relationshipId, long pageWidth)
        {
            const long emuPerPixel = 9525, emuPerTwip = 635;
            long cx = bitmap.Width * emuPerPixel, cy = bitmap.Height * emuPerPixel;
            long max = pageWidth * emuPerTwip;
            if (cx > max)
            {
                cy = cy * max / cx;
                cx = max;
            }
            return new Drawing(new DW.Inline(
                new DW.Extent { Cx = cx, Cy = cy },
                new DW.DocProperties { Id = 1U, Name = "Picture " + relationshipId },
                new DW.NonVisualGraphicFrameDrawingProperties(new A.GraphicFrameLocks { NoChangeAspect = true }),
                new A.Graphic(new A.GraphicData(new PIC.Picture(
                    new PIC.NonVisualPictureProperties(new PIC.NonVisualDrawingProperties { Id = 0U, Name = relationshipId + ".png" }, new PIC.NonVisualPictureDrawingProperties()),
                    new PIC.BlipFill(new A.Blip { Embed = relationshipId }, new A.Stretch(new A.FillRectangle())),
                    new PIC.ShapeProperties(new A.Transform2D(new A.Offset { X = 0L, Y = 0L }, new A.Extents { Cx = cx, Cy = cy }),
                        new A.PresetGeometry(new A.AdjustValueList()) { Preset = A.ShapeTypeValues.Rectangle })))
                { Uri = "http://schemas.openxmlformats.org/drawingml/2006/picture" }))
            { DistanceFromTop = 0U, DistanceFromBottom = 0U, DistanceFromLeft = 0U, DistanceFromRight = 0U });
        }

        /// <summary>A table over the page width: the first row's cell widths (points) where given, else equal columns.</summary>
        public static Table CreateNewTableElement(OBVEVO.Reports.CS.ReportLib.DataTable dataTable, long pageWidth)
        {
            int columns = Math.Max(1, dataTable.Columns);
            var first = dataTable.Rows.FirstOrDefault();
            var grid = new TableGrid();
            for (int i = 0; i < columns; i++)
            {
                float points = first != null && i < first.Count ? first[i].ColumnWidth : 0;
                long width = points > 0 ? (long)(points * 20) : pageWidth / columns;
                grid.Append(new GridColumn { Width = width.ToString() });
            }
            var table = new Table(new TableProperties(new TableWidth { Width = pageWidth.ToString(), Type = TableWidthUnitValues.Dxa }), grid);
            table.FillValueInTable(dataTable);
            return table;
        }
    }
}
