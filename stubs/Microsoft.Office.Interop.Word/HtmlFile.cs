// Stand-in for Microsoft Word (see Document.cs): opens an HTML page as Word does, keeping its
// text in paragraphs (p, div, headings, list items; br as a line break) and its tables (cell
// texts), read through HtmlAgilityPack. Styles and pictures are not kept.
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using HtmlAgilityPack;

namespace Microsoft.Office.Interop.Word
{
    internal static class HtmlFile
    {
        private static readonly string[] Blocks = { "p", "div", "h1", "h2", "h3", "h4", "h5", "h6", "li", "blockquote", "pre" };

        internal static bool IsHtml(string path)
        {
            var head = new char[1024];
            int read;
            using (var reader = new StreamReader(path, Encoding.UTF8, true))
            {
                read = reader.Read(head, 0, head.Length);
            }
            return Regex.IsMatch(new string(head, 0, read), "<(html|body|table|p|div)[\\s>]", RegexOptions.IgnoreCase);
        }

        internal static void Read(DocumentImpl document, string path)
        {
            var html = new HtmlDocument();
            html.Load(path, Encoding.UTF8, true);
            Block(document, html.DocumentNode.SelectSingleNode("//body") ?? html.DocumentNode);
            EndParagraph(document);
        }

        private static void Block(DocumentImpl document, HtmlNode node)
        {
            foreach (var child in node.ChildNodes)
            {
                if (child.NodeType == HtmlNodeType.Text)
                {
                    string text = Regex.Replace(HtmlEntity.DeEntitize(child.InnerText), "\\s+", " ");
                    if (document.Text.Length == 0 || document.Text[document.Text.Length - 1] == '\r')
                        text = text.TrimStart();
                    document.Text.Append(text);
                    continue;
                }
                if (child.NodeType != HtmlNodeType.Element)
                    continue;
                switch (child.Name)
                {
                    case "head":
                    case "script":
                    case "style":
                    case "title":
                        break;
                    case "br":
                        document.Text.Append('\v');
                        break;
                    case "table":
                        EndParagraph(document);
                        var table = new TableImpl(document, document.Text.Length, 0, 0);
                        foreach (var row in child.Descendants("tr").Where(r => r.Ancestors("table").First() == child))
                        {
                            var cells = row.Elements("td").Concat(row.Elements("th")).ToList();
                            table.AddRow(table.RowList.Count, cells.Count);
                            for (int c = 0; c < cells.Count; c++)
                                table.RowList.Last()[c].Text = Regex.Replace(HtmlEntity.DeEntitize(cells[c].InnerText), "\\s+", " ").Trim();
                        }
                        document.TableList.Add(table);
                        break;
                    default:
                        bool block = Blocks.Contains(child.Name);
                        if (block) EndParagraph(document);
                        Block(document, child);
                        if (block) EndParagraph(document);
                        break;
                }
            }
        }

        private static void EndParagraph(DocumentImpl document)
        {
            var text = document.Text;
            if (text.Length > 0 && text[text.Length - 1] != '\r')
                text.Append('\r');
        }
    }
}
