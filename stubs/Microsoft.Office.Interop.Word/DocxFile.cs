// Stand-in for Microsoft Word (see Document.cs): reads and writes the in-memory document as a
// .docx package through DocumentFormat.OpenXml, as plain text, or as simple HTML.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace Microsoft.Office.Interop.Word
{
    internal static class DocxFile
    {
        /// <summary>Reads a .docx/.dotx package or an HTML page into the document; a file in another format gives an empty document.</summary>
        internal static void Read(DocumentImpl document, string path)
        {
            var head = new byte[2];
            using (var stream = File.OpenRead(path))
            {
                if (stream.Read(head, 0, 2) < 2 || head[0] != 'P' || head[1] != 'K')
                {
                    head = null;
                }
            }
            if (head == null)
            {
                if (HtmlFile.IsHtml(path))
                {
                    HtmlFile.Read(document, path);
                }
                return;
            }
            using (var package = WordprocessingDocument.Open(path, false))
            {
                var body = package.MainDocumentPart?.Document?.Body;
                if (body != null)
                {
                    new Reader(document).Block(body);
                }
            }
        }

        private sealed class Reader
        {
            private readonly DocumentImpl _document;
            private readonly Dictionary<string, (string Name, int Start)> _bookmarks = new Dictionary<string, (string, int)>();
            private readonly Stack<(StringBuilder Code, int Start, bool InResult)> _fields = new Stack<(StringBuilder, int, bool)>();

            internal Reader(DocumentImpl document)
            {
                _document = document;
            }

            private int Position => _document.Text.Length;

            internal void Block(OpenXmlElement container)
            {
                foreach (var element in container.Elements())
                {
                    if (element is W.Paragraph paragraph)
                    {
                        Inline(paragraph);
                        _document.Text.Append('\r');
                    }
                    else if (element is W.Table table)
                    {
                        var rows = table.Elements<W.TableRow>().ToList();
                        var result = new TableImpl(_document, Position, 0, 0);
                        foreach (var row in rows)
                        {
                            var cells = row.Elements<W.TableCell>().ToList();
                            result.AddRow(result.RowList.Count, cells.Count);
                            for (int c = 0; c < cells.Count; c++)
                            {
                                result.RowList.Last()[c].Text = string.Join("\r", cells[c].Elements<W.Paragraph>().Select(p => p.InnerText));
                            }
                        }
                        _document.TableList.Add(result);
                    }
                    else if (element is W.SdtBlock || element is W.SdtContentBlock)
                    {
                        Block(element);
                    }
                    else
                    {
                        Inline(element);
                    }
                }
            }

            private void Inline(OpenXmlElement container)
            {
                foreach (var element in container.Elements())
                {
                    switch (element)
                    {
                        case W.Text text:
                            if (_fields.Count > 0 && !_fields.Peek().InResult) _fields.Peek().Code.Append(text.Text);
                            else _document.Text.Append(text.Text);
                            break;
                        case W.FieldCode code:
                            if (_fields.Count > 0) _fields.Peek().Code.Append(code.Text);
                            break;
                        case W.TabChar _:
                            _document.Text.Append('\t');
                            break;
                        case W.Break _:
                        case W.CarriageReturn _:
                            _document.Text.Append('\v');
                            break;
                        case W.FieldChar fieldChar:
                            var kind = fieldChar.FieldCharType?.Value;
                            if (kind == W.FieldCharValues.Begin)
                            {
                                _fields.Push((new StringBuilder(), Position, false));
                            }
                            else if (kind == W.FieldCharValues.Separate && _fields.Count > 0)
                            {
                                var open = _fields.Pop();
                                _fields.Push((open.Code, Position, true));
                            }
                            else if (kind == W.FieldCharValues.End && _fields.Count > 0)
                            {
                                var open = _fields.Pop();
                                int start = open.InResult ? open.Start : Position;
                                _document.FieldList.Add(new FieldImpl(_document, open.Code.ToString(), _document.NewRange(start, Position)));
                            }
                            break;
                        case W.SimpleField simple:
                            int begin = Position;
                            Inline(simple);
                            _document.FieldList.Add(new FieldImpl(_document, simple.Instruction?.Value ?? "", _document.NewRange(begin, Position)));
                            break;
                        case W.BookmarkStart start:
                            if (start.Id?.Value != null && start.Name?.Value != null && start.Name.Value != "_GoBack")
                                _bookmarks[start.Id.Value] = (start.Name.Value, Position);
                            break;
                        case W.BookmarkEnd end:
                            if (end.Id?.Value != null && _bookmarks.TryGetValue(end.Id.Value, out var mark))
                                _document.BookmarkList[mark.Name] = _document.NewRange(mark.Start, Position);
                            break;
                        default:
                            Inline(element);
                            break;
                    }
                }
            }
        }

        internal static void Write(DocumentImpl document, string path, WdSaveFormat format)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path) ?? ".");
            if (format == WdSaveFormat.wdFormatText)
            {
                File.WriteAllText(path, PlainText(document).Replace("\r", Environment.NewLine), Encoding.UTF8);
                return;
            }
            if (format == WdSaveFormat.wdFormatPDF)
            {
                PdfFile.Write(document, path);
                return;
            }
            if (format == WdSaveFormat.wdFormatHTML || format == WdSaveFormat.wdFormatFilteredHTML)
            {
                File.WriteAllText(path, Html(document), Encoding.UTF8);
                return;
            }
            using (var package = WordprocessingDocument.Create(path, WordprocessingDocumentType.Document))
            {
                var main = package.AddMainDocumentPart();
                main.Document = new W.Document(Body(document));
                main.Document.Save();
            }
        }

        private static string PlainText(DocumentImpl document)
        {
            var text = new StringBuilder(document.Text.ToString());
            foreach (var table in document.TableList.OrderByDescending(t => t.Anchor))
            {
                text.Insert(Math.Min(table.Anchor, text.Length), string.Concat(table.RowList.Select(r => string.Join("\t", r.Select(c => c.Text)) + "\r")));
            }
            return text.ToString();
        }

        private static string Html(DocumentImpl document)
        {
            var html = new StringBuilder("<html><head><meta charset=\"utf-8\"></head><body>\n");
            int position = 0;
            foreach (var paragraph in Paragraphs(document))
            {
                foreach (var table in document.TableList.Where(t => t.Anchor >= position && t.Anchor < position + paragraph.Length + 1 && t.Anchor == position))
                {
                    html.Append("<table border=\"1\">");
                    foreach (var row in table.RowList)
                        html.Append("<tr>").Append(string.Concat(row.Select(c => "<td>" + WebUtility.HtmlEncode(c.Text).Replace("\r", "<br>") + "</td>"))).Append("</tr>");
                    html.Append("</table>\n");
                }
                html.Append("<p>").Append(WebUtility.HtmlEncode(paragraph).Replace("\v", "<br>")).Append("</p>\n");
                position += paragraph.Length + 1;
            }
            return html.Append("</body></html>\n").ToString();
        }

        private static List<string> Paragraphs(DocumentImpl document)
        {
            var text = document.Text.ToString();
            if (text.EndsWith("\r")) text = text.Substring(0, text.Length - 1);
            return text.Split('\r').ToList();
        }

        /// <summary>One w:p per paragraph; fields as w:fldSimple holding their result, bookmarks as start/end marks, tables before the paragraph they stand at.</summary>
        private static W.Body Body(DocumentImpl document)
        {
            var body = new W.Body();
            string text = document.Text.ToString();
            var bookmarks = document.BookmarkList.Select((b, i) => (Id: i.ToString(), Name: b.Key, Range: b.Value)).ToList();
            var fields = document.FieldList.Select(f => f.ResultRange).ToList();
            int start = 0;
            var tables = document.TableList.OrderBy(t => t.Anchor).ToList();
            while (true)
            {
                int end = text.IndexOf('\r', start);
                if (end < 0) end = text.Length;
                foreach (var table in tables.Where(t => t.Anchor >= start && t.Anchor <= end).ToList())
                {
                    body.Append(Table(table));
                    tables.Remove(table);
                }
                var paragraph = new W.Paragraph();
                OpenXmlElement target = paragraph;
                for (int i = start; i <= end; i++)
                {
                    foreach (var b in bookmarks.Where(b => b.Range.Start == i && (b.Range.End > i || b.Range.End == i)))
                        target.Append(new W.BookmarkStart { Id = b.Id, Name = b.Name });
                    var field = document.FieldList.FirstOrDefault(f => f.ResultRange.Start == i && target == paragraph);
                    if (field != null)
                    {
                        target = new W.SimpleField { Instruction = field.Code.Text };
                        paragraph.Append(target);
                    }
                    foreach (var b in bookmarks.Where(b => b.Range.End == i))
                        target.Append(new W.BookmarkEnd { Id = b.Id });
                    if (target != paragraph && document.FieldList.Any(f => f.ResultRange.End == i && f.Code.Text == ((W.SimpleField)target).Instruction?.Value))
                    {
                        if (!target.HasChildren || !target.Elements<W.Run>().Any()) target.Append(Run(""));
                        target = paragraph;
                    }
                    if (i == end) break;
                    int next = i;
                    while (next + 1 < end && !document.FieldList.Any(f => f.ResultRange.Start == next + 1 || f.ResultRange.End == next + 1) && !bookmarks.Any(b => b.Range.Start == next + 1 || b.Range.End == next + 1)) next++;
                    target.Append(Run(text.Substring(i, next - i + 1)));
                    i = next;
                }
                body.Append(paragraph);
                if (end >= text.Length - 1) break;
                start = end + 1;
            }
            foreach (var table in tables)
            {
                body.Append(Table(table));
                body.Append(new W.Paragraph());
            }
            return body;
        }

        private static W.Run Run(string text)
        {
            var run = new W.Run();
            var parts = text.Split('\v', '\t', '\f');
            int position = 0;
            for (int i = 0; i < parts.Length; i++)
            {
                if (parts[i].Length > 0) run.Append(new W.Text(parts[i]) { Space = SpaceProcessingModeValues.Preserve });
                position += parts[i].Length;
                if (i < parts.Length - 1)
                {
                    char separator = text[position++];
                    run.Append(separator == '\t' ? (OpenXmlElement)new W.TabChar() : separator == '\f' ? new W.Break { Type = W.BreakValues.Page } : new W.Break());
                }
            }
            return run;
        }

        private static W.Table Table(TableImpl table)
        {
            var result = new W.Table(new W.TableProperties(new W.TableBorders(
                new W.TopBorder { Val = W.BorderValues.Single }, new W.LeftBorder { Val = W.BorderValues.Single },
                new W.BottomBorder { Val = W.BorderValues.Single }, new W.RightBorder { Val = W.BorderValues.Single },
                new W.InsideHorizontalBorder { Val = W.BorderValues.Single }, new W.InsideVerticalBorder { Val = W.BorderValues.Single })));
            foreach (var row in table.RowList)
            {
                var tr = new W.TableRow();
                foreach (var cell in row)
                {
                    var tc = new W.TableCell();
                    foreach (var line in cell.Text.TrimEnd('\r', '\a').Split('\r'))
                        tc.Append(new W.Paragraph(Run(line)));
                    tr.Append(tc);
                }
                result.Append(tr);
            }
            return result;
        }
    }
}
