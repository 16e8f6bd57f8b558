// Stand-in for OpenXmlPowerTools: a Word document as an XHTML page.
// Paragraphs become p (headings stay p with the style name as their class), runs keep bold,
// italic and underline as inline styles, line breaks and tabs are kept, tables become tables of
// their cells' paragraphs, and each picture goes to the settings' ImageHandler, whose element
// takes its place. The page gets the title and the additional CSS of the settings.
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;
using A = DocumentFormat.OpenXml.Drawing;
using DW = DocumentFormat.OpenXml.Drawing.Wordprocessing;

namespace OpenXmlPowerTools
{
    public class WmlToHtmlConverterSettings
    {
        public string PageTitle;
        public string CssClassPrefix;
        public bool FabricateCssClasses;
        public string AdditionalCss;
        public bool RestrictToSupportedLanguages;
        public bool RestrictToSupportedNumberingFormats;
        public Func<ImageInfo, XElement> ImageHandler;
    }

    /// <summary>A picture of the document as the image handler gets it.</summary>
    public class ImageInfo
    {
        public Bitmap Bitmap;
        public XAttribute ImgStyleAttribute;
        public string ContentType;
        public XElement DrawingElement;
        public string AltText;
    }

    public static class WmlToHtmlConverter
    {
        public static XElement ConvertToHtml(WordprocessingDocument wordDoc, WmlToHtmlConverterSettings settings)
        {
            var main = wordDoc.MainDocumentPart;
            var body = new XElement(Xhtml.body, Blocks(main, main.Document.Body, settings));
            return new XElement(Xhtml.html,
                new XElement(Xhtml.head,
                    new XElement(Xhtml.meta, new XAttribute(NoNamespace.charset, "UTF-8")),
                    new XElement(Xhtml.title, settings.PageTitle ?? ""),
                    new XElement(Xhtml.style, settings.AdditionalCss ?? "")),
                body);
        }

        private static object[] Blocks(MainDocumentPart main, OpenXmlElement container, WmlToHtmlConverterSettings settings)
        {
            return container.Elements().Select(e =>
            {
                if (e is W.Paragraph paragraph)
                    return Paragraph(main, paragraph, settings);
                if (e is W.Table table)
                    return new XElement(Xhtml.table, new XAttribute("border", "1"),
                        table.Elements<W.TableRow>().Select(r => new XElement(Xhtml.tr,
                            r.Elements<W.TableCell>().Select(c => new XElement(Xhtml.td, Blocks(main, c, settings))))));
                if (e is W.SdtBlock sdt)
                    return (object)Blocks(main, sdt.SdtContentBlock ?? (OpenXmlElement)sdt, settings);
                return null;
            }).Where(o => o != null).ToArray();
        }

        private static XElement Paragraph(MainDocumentPart main, W.Paragraph paragraph, WmlToHtmlConverterSettings settings)
        {
            var p = new XElement(Xhtml.p);
            string style = paragraph.ParagraphProperties?.ParagraphStyleId?.Val?.Value;
            if (settings.FabricateCssClasses && style != null)
                p.Add(new XAttribute(NoNamespace.@class, (settings.CssClassPrefix ?? "") + style));
            var justification = paragraph.ParagraphProperties?.Justification?.Val?.Value;
            if (justification == W.JustificationValues.Center || justification == W.JustificationValues.Right)
                p.Add(new XAttribute(NoNamespace.style, "text-align: " + (justification == W.JustificationValues.Center ? "center" : "right")));
            foreach (var run in paragraph.Descendants<W.Run>())
            {
                var properties = run.RunProperties;
                string css = (properties?.Bold != null ? "font-weight: bold;" : "") + (properties?.Italic != null ? "font-style: italic;" : "")
                    + (properties?.Underline != null ? "text-decoration: underline;" : "");
                foreach (var part in run.Elements())
                {
                    object content = null;
                    if (part is W.Text text)
                        content = text.Text;
                    else if (part is W.TabChar)
                        content = "\t";
                    else if (part is W.Break || part is W.CarriageReturn)
                        content = new XElement(Xhtml.br);
                    else if (part is W.Drawing drawing)
                        content = Picture(main, drawing, settings);
                    if (content == null)
                        continue;
                    p.Add(css.Length > 0 && content is string ? new XElement(Xhtml.span, new XAttribute(NoNamespace.style, css), content) : content);
                }
            }
            if (p.IsEmpty)
                p.Add("\u00A0");
            return p;
        }

        private static XElement Picture(MainDocumentPart main, W.Drawing drawing, WmlToHtmlConverterSettings settings)
        {
            string id = drawing.Descendants<A.Blip>().FirstOrDefault()?.Embed?.Value;
            if (id == null || settings.ImageHandler == null || !(main.GetPartById(id) is ImagePart part))
                return null;
            var extent = drawing.Descendants<DW.Extent>().FirstOrDefault();
            var info = new ImageInfo
            {
                ContentType = part.ContentType,
                DrawingElement = XElement.Parse(drawing.OuterXml),
                AltText = drawing.Descendants<DW.DocProperties>().FirstOrDefault()?.Description?.Value
            };
            if (extent != null)
                info.ImgStyleAttribute = new XAttribute(NoNamespace.style, string.Format(System.Globalization.CultureInfo.InvariantCulture,
                    "width: {0:0.##}in; height: {1:0.##}in", extent.Cx.Value / 914400.0, extent.Cy.Value / 914400.0));
            using (var stream = part.GetStream())
            {
                var memory = new MemoryStream();
                stream.CopyTo(memory);
                try
                {
                    info.Bitmap = new Bitmap(memory);
                }
                catch (ArgumentException)
                {
                    return null;
                }
            }
            return settings.ImageHandler(info);
        }
    }
}
