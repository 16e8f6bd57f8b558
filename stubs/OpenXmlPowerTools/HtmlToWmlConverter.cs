// Stand-in for OpenXmlPowerTools: an HTML page as a Word document.
// ReadAsXElement reads the page through HtmlAgilityPack as XHTML. ConvertHtmlToWml writes one
// Word paragraph per block (p, div, headings, list items), keeps b/strong, i/em and u as run
// formatting and br as line breaks, turns tables into Word tables and puts the pictures whose
// files (or data: addresses) it finds into the document. The CSS is cleaned and kept in the
// annotated dump beside the page; styles are not applied.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using HtmlAgilityPack;
using W = DocumentFormat.OpenXml.Wordprocessing;
using A = DocumentFormat.OpenXml.Drawing;
using DW = DocumentFormat.OpenXml.Drawing.Wordprocessing;
using PIC = DocumentFormat.OpenXml.Drawing.Pictures;

namespace OpenXmlPowerTools
{
    public class HtmlToWmlConverterSettings
    {
        public string BaseUriForImages;
    }

    /// <summary>A Word document held as the bytes of its package.</summary>
    public class WmlDocument
    {
        public WmlDocument(string fileName, byte[] byteArray)
        {
            FileName = fileName;
            DocumentByteArray = byteArray;
        }

        public string FileName { get; private set; }
        public byte[] DocumentByteArray { get; private set; }

        public void SaveAs(string fileName)
        {
            File.WriteAllBytes(fileName, DocumentByteArray);
            FileName = fileName;
        }
    }

    public static class HtmlToWmlReadAsXElement
    {
        public static XElement ReadAsXElement(FileInfo sourceHtmlFi)
        {
            var html = new HtmlDocument();
            html.Load(sourceHtmlFi.FullName, System.Text.Encoding.UTF8, true);
            var root = html.DocumentNode.Element("html") ?? html.DocumentNode;
            return (XElement)ToXml(root) ?? new XElement(Xhtml.html);
        }

        private static XNode ToXml(HtmlNode node)
        {
            if (node.NodeType == HtmlNodeType.Text)
                return new XText(HtmlEntity.DeEntitize(node.InnerText));
            if (node.NodeType != HtmlNodeType.Element && node.NodeType != HtmlNodeType.Document)
                return null;
            var element = new XElement(Xhtml.xhtml + (node.NodeType == HtmlNodeType.Document ? "html" : node.Name.ToLowerInvariant()));
            foreach (var attribute in node.Attributes.Where(a => Regex.IsMatch(a.Name, "^[A-Za-z_][\\w.-]*$")))
                element.SetAttributeValue(attribute.Name.ToLowerInvariant(), HtmlEntity.DeEntitize(attribute.Value));
            element.Add(node.ChildNodes.Select(ToXml).Where(n => n != null));
            return element;
        }
    }

    public static class HtmlToWmlConverter
    {
        private static readonly string[] Blocks = { "p", "div", "h1", "h2", "h3", "h4", "h5", "h6", "li", "blockquote", "pre", "address", "center" };

        public static HtmlToWmlConverterSettings GetDefaultSettings()
        {
            return new HtmlToWmlConverterSettings { BaseUriForImages = "" };
        }

        /// <summary>The CSS without comments and with runs of white space made one space.</summary>
        public static string CleanUpCss(string css)
        {
            if (string.IsNullOrEmpty(css))
                return "";
            css = Regex.Replace(css, "/\\*.*?\\*/", "", RegexOptions.Singleline);
            css = css.Replace("<!--", "").Replace("-->", "");
            return Regex.Replace(css, "\\s+", " ").Trim();
        }

        public static WmlDocument ConvertHtmlToWml(string defaultCss, string authorCss, string userCss, XElement xhtml,
            HtmlToWmlConverterSettings settings, WmlDocument emptyDocument, string annotatedHtmlDumpFileName)
        {
            if (!string.IsNullOrEmpty(annotatedHtmlDumpFileName))
            {
                string css = string.Join(Environment.NewLine, new[] { defaultCss, authorCss, userCss }.Where(c => !string.IsNullOrEmpty(c)).Select(CleanUpCss));
                File.WriteAllText(annotatedHtmlDumpFileName, "/* " + css.Replace("*/", "* /") + " */" + Environment.NewLine + xhtml);
            }
            using (var stream = new MemoryStream())
            {
                if (emptyDocument != null)
                    stream.Write(emptyDocument.DocumentByteArray, 0, emptyDocument.DocumentByteArray.Length);
                using (var doc = emptyDocument != null ? WordprocessingDocument.Open(stream, true) : WordprocessingDocument.Create(stream, WordprocessingDocumentType.Document))
                {
                    var main = doc.MainDocumentPart ?? doc.AddMainDocumentPart();
                    if (main.Document?.Body == null)
                        main.Document = new W.Document(new W.Body());
                    var body = xhtml.Descendants().FirstOrDefault(e => e.Name.LocalName == "body") ?? xhtml;
                    var writer = new Writer(main, settings ?? GetDefaultSettings());
                    writer.Block(body, main.Document.Body);
                    writer.EndParagraph(main.Document.Body);
                    main.Document.Save();
                }
                return new WmlDocument("ConvertedByHtmlToWml.docx", stream.ToArray());
            }
        }

        private sealed class Writer
        {
            private readonly MainDocumentPart _main;
            private readonly HtmlToWmlConverterSettings _settings;
            private W.Paragraph _paragraph;
            private uint _pictures;

            internal Writer(MainDocumentPart main, HtmlToWmlConverterSettings settings)
            {
                _main = main;
                _settings = settings;
            }

            internal void EndParagraph(OpenXmlElement container)
            {
                if (_paragraph != null)
                    container.Append(_paragraph);
                _paragraph = null;
            }

            internal void Block(XElement element, OpenXmlElement container, bool bold = false, bool italic = false, bool underline = false)
            {
                foreach (var node in element.Nodes())
                {
                    if (node is XText text)
                    {
                        string value = Regex.Replace(text.Value, "\\s+", " ");
                        if (_paragraph == null)
                            value = value.TrimStart();
                        if (value.Length > 0)
                            Paragraph().Append(Run(new W.Text(value) { Space = SpaceProcessingModeValues.Preserve }, bold, italic, underline));
                        continue;
                    }
                    if (!(node is XElement child))
                        continue;
                    string name = child.Name.LocalName;
                    switch (name)
                    {
                        case "head":
                        case "script":
                        case "style":
                        case "title":
                            break;
                        case "br":
                            Paragraph().Append(new W.Run(new W.Break()));
                            break;
                        case "img":
                            var picture = Picture(child);
                            if (picture != null)
                                Paragraph().Append(new W.Run(picture));
                            break;
                        case "table":
                            EndParagraph(container);
                            container.Append(Table(child, bold, italic, underline));
                            break;
                        default:
                            bool block = Blocks.Contains(name);
                            if (block)
                                EndParagraph(container);
                            Block(child, container, bold || name == "b" || name == "strong" || name == "th" || name.StartsWith("h") && name.Length == 2,
                                italic || name == "i" || name == "em", underline || name == "u");
                            if (block)
                            {
                                Paragraph();
                                EndParagraph(container);
                            }
                            break;
                    }
                }
            }

            private W.Paragraph Paragraph()
            {
                return _paragraph ?? (_paragraph = new W.Paragraph());
            }

            private static W.Run Run(OpenXmlElement content, bool bold, bool italic, bool underline)
            {
                var run = new W.Run();
                if (bold || italic || underline)
                {
                    run.RunProperties = new W.RunProperties();
                    if (bold) run.RunProperties.Bold = new W.Bold();
                    if (italic) run.RunProperties.Italic = new W.Italic();
                    if (underline) run.RunProperties.Underline = new W.Underline { Val = W.UnderlineValues.Single };
                }
                run.Append(content);
                return run;
            }

            private W.Table Table(XElement table, bool bold, bool italic, bool underline)
            {
                var result = new W.Table(new W.TableProperties(new W.TableBorders(
                    new W.TopBorder { Val = W.BorderValues.Single, Size = 4U }, new W.LeftBorder { Val = W.BorderValues.Single, Size = 4U },
                    new W.BottomBorder { Val = W.BorderValues.Single, Size = 4U }, new W.RightBorder { Val = W.BorderValues.Single, Size = 4U },
                    new W.InsideHorizontalBorder { Val = W.BorderValues.Single, Size = 4U }, new W.InsideVerticalBorder { Val = W.BorderValues.Single, Size = 4U })));
                foreach (var row in table.Descendants().Where(e => e.Name.LocalName == "tr" && e.Ancestors().First(a => a.Name.LocalName == "table") == table))
                {
                    var tableRow = new W.TableRow();
                    foreach (var cell in row.Elements().Where(e => e.Name.LocalName == "td" || e.Name.LocalName == "th"))
                    {
                        var tableCell = new W.TableCell();
                        int span = int.TryParse((string)cell.Attribute("colspan"), out var n) ? n : 1;
                        if (span > 1)
                            tableCell.Append(new W.TableCellProperties(new W.GridSpan { Val = span }));
                        Block(cell, tableCell, bold || cell.Name.LocalName == "th", italic, underline);
                        Paragraph();
                        EndParagraph(tableCell);
                        tableRow.Append(tableCell);
                    }
                    result.Append(tableRow);
                }
                return result;
            }

            /// <summary>A picture from a data: address or from a file found beside the page (BaseUriForImages); others are left out.</summary>
            private W.Drawing Picture(XElement img)
            {
                string src = (string)img.Attribute("src");
                if (string.IsNullOrEmpty(src))
                    return null;
                byte[] data = null;
                var match = Regex.Match(src, "^data:[^;]*;base64,(.*)$", RegexOptions.Singleline);
                if (match.Success)
                    data = Convert.FromBase64String(match.Groups[1].Value);
                else
                {
                    string path = Path.Combine(_settings.BaseUriForImages ?? "", Uri.UnescapeDataString(src).Replace('/', Path.DirectorySeparatorChar));
                    if (File.Exists(path))
                        data = File.ReadAllBytes(path);
                }
                if (data == null)
                    return null;
                System.Drawing.Size size;
                try
                {
                    using (var bitmap = new System.Drawing.Bitmap(new MemoryStream(data)))
                        size = bitmap.Size;
                }
                catch (ArgumentException)
                {
                    return null;
                }
                var part = _main.AddImagePart(ImagePartType.Png);
                using (var bitmap = new System.Drawing.Bitmap(new MemoryStream(data)))
                using (var png = new MemoryStream())
                {
                    bitmap.Save(png, System.Drawing.Imaging.ImageFormat.Png);
                    png.Position = 0;
                    part.FeedData(png);
                }
                string id = _main.GetIdOfPart(part);
                long cx = size.Width * 9525L, cy = size.Height * 9525L;
                _pictures++;
                return new W.Drawing(new DW.Inline(
                    new DW.Extent { Cx = cx, Cy = cy },
                    new DW.DocProperties { Id = _pictures, Name = "Picture " + _pictures, Description = (string)img.Attribute("alt") },
                    new A.Graphic(new A.GraphicData(new PIC.Picture(
                        new PIC.NonVisualPictureProperties(new PIC.NonVisualDrawingProperties { Id = 0U, Name = "image" + _pictures + ".png" }, new PIC.NonVisualPictureDrawingProperties()),
                        new PIC.BlipFill(new A.Blip { Embed = id }, new A.Stretch(new A.FillRectangle())),
                        new PIC.ShapeProperties(new A.Transform2D(new A.Offset { X = 0L, Y = 0L }, new A.Extents { Cx = cx, Cy = cy }),
                            new A.PresetGeometry(new A.AdjustValueList()) { Preset = A.ShapeTypeValues.Rectangle })))
                    { Uri = "http://schemas.openxmlformats.org/drawingml/2006/picture" })));
            }
        }
    }
}
