/*
 * Fills a Word template with values computed by the report library, and converts between HTML and
 * DOCX. GenerateDocumentFromDocx copies the template into memory and reads its parameter
 * placeholders. It takes visible and invisible elements from the report library's generation
 * controller and evaluates each against the user document's context. FillParam then resolves every
 * placeholder through FindAttrForParam, which walks the parameter's attribute chain down the
 * element tree. The optional manager-sign clearing must run between evaluation and filling. The
 * other static methods open a file, ask for a save path, and convert HTML to DOCX or DOCX to HTML.
 */
extern alias Reports;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using Docum.Extensions;
using OBVEVO.Reports.CS.ReportLib.Model;
using log4net;
using OpenXmlPowerTools;
using Reports::OBVEVO.Reports;
using OBVEVO.Reports.CS.ReportLib;

namespace Docum.Controllers
{
    /// <summary>
    /// Контроллер по работе с актуализацией документа
    /// </summary>
    public class GenerationController
    {
        /// <summary>
        /// Интерфейс лога
        /// </summary>
        private static readonly ILog Logger = LogManager.GetLogger(typeof(GenerationController));

        /// <summary>
        /// Resolves and writes each parameter in the order the sequence gives. A parameter whose
        /// attribute cannot be found is left untouched, because the single-parameter overload
        /// returns on a null attribute.
        /// </summary>
        private static void FillParam(WordprocessingDocument outputDoc, IEnumerable<DocumentParam> param, IEnumerable<Element> visibleElements)
        {
            foreach (var doc in param)
            {
                // Every search starts from the full element list and the parameter's whole chain,
                // not from where the previous parameter was found.
                var attr = FindAttrForParam(doc, visibleElements, doc.ParamAttributeChain);
                FillParam(outputDoc, doc, attr);
            }
        }

        /// <summary>
        /// Заполнение параметра
        /// </summary>
        private static void FillParam(WordprocessingDocument outputDoc, DocumentParam paramAttr, IAttribute attr)
        {
            // No matching attribute: the placeholder keeps the template's own text.
            if (attr == null)
            {
                return;
            }

            // The case is chosen by the runtime type of the value. A type pattern never matches
            // null, so a null value reaches the null case and never gets to ToString in default.
            switch (attr.Value)
            {
                case string value:
                    {
                        if (paramAttr == null)
                        {
                            return;
                        }

                        var element = paramAttr.Field;
                        if (element == null)
                        {
                            return;
                        }

                        element.FillValueInElement(value);
                        break;
                    }
                case Bitmap value:
                    {
                        if (paramAttr == null)
                        {
                            return;
                        }

                        var element = paramAttr.Field;
                        if (element == null)
                        {
                            return;
                        }

                        // Images and tables are written through an overload that also takes the
                        // output document, unlike text.
                        element.FillValueInElement(outputDoc, value);
                        break;
                    }
                case DataTable value:
                    {
                        if (paramAttr == null)
                        {
                            return;
                        }

                        var element = paramAttr.Field;
                        if (element == null)
                        {
                            return;
                        }

                        element.FillValueInElement(outputDoc, value);
                        break;
                    }
                case null:
                    {
                        if (paramAttr == null)
                        {
                            return;
                        }

                        var element = paramAttr.Field;
                        if (element == null)
                        {
                            return;
                        }

                        // A null value, for example one cleared by ClearManagerSignParam, empties
                        // the field instead of leaving the template text.
                        element.FillValueInElement(string.Empty);
                        break;
                    }
                default:
                    {
                        if (paramAttr == null)
                        {
                            return;
                        }

                        var element = paramAttr.Field;
                        if (element == null)
                        {
                            return;
                        }

                        // Any other type, such as a number, is written as its ToString text, which
                        // follows the current culture for culture-formatted types.
                        element.FillValueInElement(attr.Value.ToString());
                        break;
                    }
            }
        }

        /// <summary>
        /// Поиск атрибута по цепочке
        /// </summary>
        private static IAttribute FindAttrForParam(DocumentParam doc, IEnumerable<Element> elems, AttributeChain chain)
        {
            // The first two links joined with a dot, e.g. chain A→B gives "A.B"; a chain without a
            // child matches on its own name.
            var childAttrName = chain.Child == null ? string.Empty : string.Format("{0}.{1}", chain.Name, chain.Child.Name);
            // An element may be named by the first link alone or by the first two links joined.
            // The first element in list order that fits wins, so visible elements, which
            // GenerateDocumentFromDocx adds first, take precedence.
            var elem = elems.FirstOrDefault(x => x.Name == chain.Name || x.Name == childAttrName);
            IAttribute attr = null;

            if (elem != null)
            {
                // A dotted element name consumes two links, so the chain steps once here and once
                // more below.
                if (elem.Name == childAttrName)
                {
                    chain = chain.Child;
                }

                // Steps past the link the element matched, but stays put at the last link so that
                // link is also the attribute name. Trace: chain A→B→C with element "A" leaves B→C;
                // with element "A.B" it leaves C; chain A alone stays A.
                chain = chain?.Child ?? chain;

                // Child elements are searched first with the shortened chain. Only if none of them
                // yields an attribute is the lookup done on this element.
                if (elem.Children.Any())
                {
                    //Если не смогли найти, то хоть что-то на следующем уровне, то оставляем прошлый
                    attr = FindAttrForParam(doc, elem.Children, chain);
                    if (attr != null)
                    {
                        return attr;
                    }
                }
                // The remaining chain becomes one dotted attribute name on this element, e.g. B→C
                // looks up "B.C".
                return FindAttrInElem(elem, GetAttrName(chain));


            }
            // Null when no element at this level matched the first link.
            return attr;
        }

        /// <summary>
        /// Поиск атрибута в элементе по названию
        /// </summary>
        private static IAttribute FindAttrInElem(Element elem, string attrName)
        {
            // Exact, case-sensitive comparison; the first attribute with that name wins.
            return elem._attrsXML.FirstOrDefault(x => x.Name == attrName);

        }

        /// <summary>
        /// Наименование атрибута документа
        /// </summary>
        private static string GetAttrName(AttributeChain chain)
        {
            // Joins all chain names with dots by recursing through every child: A→B→C gives
            // "A.B.C".
            return string.Format("{0}{1}", chain.Name, chain.Child == null ? string.Empty : "." + GetAttrName(chain.Child));
        }
        /// <summary>
        /// Генерация актуализированного документа 
        /// </summary>
        public static string GenerateDocumentFromDocx(OBVEVO.Data.DocumentDS.DocumentRow documentRow, BaseGenerator gen, bool isShowManagerSign = true)
        {
            try
            {
                // A null row yields an empty path instead of an exception.
                if (documentRow == null)
                {
                    return string.Empty;
                }

                var pathTempFile = DocumentHelper.GetTemplateDocumentFilePath(documentRow.template);
                var pathNewFile = DocumentHelper.GetTempFilePath(documentRow.name, true);

                // The template is read into memory, so filling never writes to the template file
                // itself.
                var sourceDocument = File.ReadAllBytes(pathTempFile);
                using (var memStream = new MemoryStream())
                {
                    // A MemoryStream created empty can grow, which editing the package needs; one
                    // built over the byte array would be fixed-size.
                    memStream.Write(sourceDocument, 0, sourceDocument.Length);
                    using (var outputDoc = WordprocessingDocument.Open(memStream, true))
                    {
                        // All placeholders are collected before any value is written.
                        var documentParams = outputDoc.GetDocumentParam();

                        var controller = new OBVEVO.Reports.CS.ReportLib.GenerationController((IDocument)gen.UserDocument, false, pathNewFile, false);

                        var visibleElements = new List<Element>();
                        // Each element is evaluated against the user document's context, so its
                        // attributes hold values before any lookup.
                        foreach (var elem in controller._visibleElements.ToArray().Cast<Element>())
                        {
                            elem.EvalXML(((OBVEVO.Reports.CS.ReportLib.Document)gen.UserDocument).Context);
                            visibleElements.Add(elem);
                        }

                        // Invisible elements are evaluated and added to the same list after the
                        // visible ones. Parameters bound to hidden elements still resolve, but a
                        // visible element with the same name is found first.
                        foreach (var elem in controller._invisibleElements.ToArray().Cast<Element>())
                        {
                            elem.EvalXML(((OBVEVO.Reports.CS.ReportLib.Document)gen.UserDocument).Context);
                            visibleElements.Add(elem);
                        }

                        // Must come after evaluation and before filling. The nulled attribute
                        // value then reaches the null case of FillParam, and the signature field
                        // is emptied.
                        if (!isShowManagerSign)
                        {
                            ClearManagerSignParam(documentParams, visibleElements);
                        }

                        FillParam(outputDoc, documentParams, visibleElements);
                    }

                    // Written only after the using block ends, because disposing the
                    // WordprocessingDocument is what saves the edits into memStream.
                    File.WriteAllBytes(pathNewFile, memStream.ToArray());
                }

                return pathNewFile;
            }
            catch (Exception e)
            {
                // Every failure, including a missing template file, is logged and rethrown wrapped
                // with the same message, with the original as the inner exception.
                Logger.Error("Произошла ошибка при работе с документом", e);
                throw new Exception("Произошла ошибка при работе с документом", e);
            }
        }

        private static void ClearManagerSignParam(IEnumerable<DocumentParam> documentParams, IEnumerable<Element> visibleElements)
        {
            // Only the first parameter whose lower-cased full name contains the fixed marker is
            // affected. The marker is lower case, so the match ignores the name's case.
            var item = documentParams.FirstOrDefault(c => c.FullParamName.ToLower().Contains("факсимиле_подписи_ау"));
            if (item == null)
            {
                return;
            }
            var attr = FindAttrForParam(item, visibleElements, item.ParamAttributeChain);
            if (attr == null)
            {
                return;
            }

            // Only the attribute value changes here; the placeholder itself is emptied later, when
            // FillParam sees null.
            attr.Value = null;
        }

        public static void OpenDocument(string filePath)
        {
            // An empty path or a missing file is ignored silently.
            if (string.IsNullOrEmpty(filePath)||!File.Exists(filePath))
            {
                return;
            }
            System.Diagnostics.Process.Start(filePath);
        }

        public static string GetNewFilePath(string defFileName, string defFileExt, string defDir = null)
        {
            using (var sfd = new SaveFileDialog())
            {
                sfd.CheckPathExists = true;

                // The extension is expected without a dot: "docx" gives the filter pattern
                // "*.docx".
                if (!string.IsNullOrEmpty(defFileExt))
                {
                    sfd.DefaultExt = defFileExt;
                    sfd.Filter = $"Файл {defFileExt} |*.{defFileExt}";
                }

                // A directory that does not exist is ignored, and the dialog keeps its own start
                // folder.
                if (!string.IsNullOrEmpty(defDir)
                    && Directory.Exists(defDir))
                {
                    sfd.InitialDirectory = defDir;
                }

                if (!string.IsNullOrEmpty(defFileName))
                {
                    sfd.FileName = defFileName;
                }

                //проверка на ввод
                if (sfd.ShowDialog() != DialogResult.OK)
                {
                    // Cancelling yields null. Otherwise a name without an extension gets
                    // defFileExt appended after trimming, e.g. "report " with "docx" becomes
                    // "report.docx". With no defFileExt such a name yields null, and a name that
                    // has an extension is returned unchanged.
                    return null;
                }

                //проверка расширения сохраняемого файла
                return string.IsNullOrEmpty(Path.GetExtension(sfd.FileName))
                    ?
                    //проверка на наличие расширения у defFileExt
                    (string.IsNullOrEmpty(defFileExt) ? null : $"{sfd.FileName.Trim()}.{defFileExt}")
                    :
                    sfd.FileName;


            }
        }

        public static void ConvertHTMLToDOCX(string htmlPath)
        {
            try
            {
                var htmlFileInfo = new FileInfo(htmlPath);
                var directoryInfo = new DirectoryInfo(htmlFileInfo.DirectoryName);
                // Side files are named by replacing the extension of the source name, e.g. "a.html"
                // gives "a-2.css", "a-3-ConvertedByHtmlToWml.docx" and "a-4-Annotated.txt" in the
                // same folder.
                var baseName = Path.GetFileNameWithoutExtension(htmlFileInfo.Name);
                var cssFileInfo = new FileInfo(Path.Combine(directoryInfo.FullName,
                    baseName + "-2.css"));
                var outDocFileInfo = new FileInfo(Path.Combine(directoryInfo.FullName,
                    baseName + "-3-ConvertedByHtmlToWml.docx"));
                var annotatedInfo = new FileInfo(Path.Combine(directoryInfo.FullName,
                    baseName + "-4-Annotated.txt"));

                // The HTML is parsed as XML, so markup that is not well formed raises
                // XmlException; both catch blocks log and wrap it the same way.
                var htmlElement = HtmlToWmlReadAsXElement.ReadAsXElement(htmlFileInfo);
                // Only the first element whose local name is "style", in any letter case, supplies
                // CSS. That CSS is saved beside the HTML and passed as the author stylesheet, with
                // the default and user stylesheets empty.
                var css = HtmlToWmlConverter.CleanUpCss((string)htmlElement.Descendants().FirstOrDefault(x => x.Name.LocalName.ToLower() == "style"));
                File.WriteAllText(cssFileInfo.FullName, css);

                var settings = HtmlToWmlConverter.GetDefaultSettings();
                // Relative image paths in the HTML are resolved against the HTML file's folder.
                settings.BaseUriForImages = htmlFileInfo.DirectoryName;
                // No template document is given, and the converter writes its annotated dump to
                // the -4-Annotated.txt path.
                var document = HtmlToWmlConverter.ConvertHtmlToWml(string.Empty, css, string.Empty, htmlElement, settings,
                    null, annotatedInfo.FullName);
                // Nothing is returned; the result exists only as the -3 file beside the HTML.
                document.SaveAs(outDocFileInfo.FullName);
            }
            catch (System.Xml.XmlException e)
            {
                Logger.Error("Произошла ошибка при работе с документом", e);
                throw new Exception("Произошла ошибка при работе с документом", e);
            }
            catch (Exception e)
            {
                Logger.Error("Произошла ошибка при работе с документом", e);
                throw new Exception("Произошла ошибка при работе с документом", e);
            }
        }

        public static void ConvertHTMLToDOCX2(string htmlText)
        {
            try
            {
                // This relationship id ties the AltChunk element in the body to the HTML import
                // part, so both must use the same value.
                const string altChunkId = "AltChunkId1";
                using (MemoryStream outMs = new MemoryStream())
                {
                    using (WordprocessingDocument outputDoc = WordprocessingDocument.Create(outMs, WordprocessingDocumentType.Document))
                    {
                        MainDocumentPart mainDocumentPart = outputDoc.MainDocumentPart;
                        // A newly created package has no main part, so one with an empty body is
                        // added before the HTML can be attached.
                        if (mainDocumentPart == null)
                        {
                            mainDocumentPart = outputDoc.AddMainDocumentPart();
                            Body body = new Body();
                            DocumentFormat.OpenXml.Wordprocessing.Document document = new DocumentFormat.OpenXml.Wordprocessing.Document(body);
                            document.Save(mainDocumentPart);
                        }

                        AltChunk altChunk = new AltChunk();
                        AlternativeFormatImportPart chunk = mainDocumentPart.AddAlternativeFormatImportPart(AlternativeFormatImportPartType.Html, altChunkId);
                        // The writer is disposed before the document is saved, so all HTML text is
                        // flushed into the part.
                        using (Stream chunkStream = chunk.GetStream(FileMode.Create, FileAccess.Write))
                        using (StreamWriter stringWriter = new StreamWriter(chunkStream))
                        {
                            stringWriter.Write(htmlText);
                        }
                        altChunk = new AltChunk();
                        altChunk.Id = altChunkId;

                        // Placed first in the body. Word converts the embedded HTML into native
                        // content when it opens the file, so the package holds the raw HTML, not
                        // converted paragraphs.
                        mainDocumentPart.Document.Body.InsertAt(altChunk, 0);
                        mainDocumentPart.Document.Save();
                    }

                    // Written only after outputDoc is disposed, which commits the package into
                    // outMs.
                    File.WriteAllBytes(DocumentHelper.GetTempFileName("HtmlToDoc", true), outMs.ToArray());
                }
            }
            catch (System.Xml.XmlException e)
            {
                Logger.Error("Произошла ошибка при работе с документом", e);
                throw new Exception("Произошла ошибка при работе с документом", e);
            }
            catch (Exception e)
            {
                Logger.Error("Произошла ошибка при работе с документом", e);
                throw new Exception("Произошла ошибка при работе с документом", e);
            }
        }

        public static string ParseDOCX(string filePath)
        {
            var fileInfo = new FileInfo(filePath);
            return ParseDOCX(fileInfo);
        }

        public static string ParseDOCX(FileInfo fileInfo)
        {
            try
            {
                // Works on an in-memory copy opened for editing, so anything done to the package
                // during conversion never reaches the file on disk.
                var byteArray = File.ReadAllBytes(fileInfo.FullName);
                using (MemoryStream mem = new MemoryStream())
                {
                    mem.Write(byteArray, 0, byteArray.Length);
                    using (WordprocessingDocument wDoc = WordprocessingDocument.Open(mem, true))
                    {
                        int imageCounter = 0;
                        var pageTitle = fileInfo.FullName;
                        var part = wDoc.CoreFilePropertiesPart;
                        if (part != null)
                        {
                            // The dc:title from the core properties becomes the page title;
                            // without a title or without a core part, the full file path is used.
                            pageTitle = (string)part.GetXDocument()
                                            .Descendants(DC.title)
                                            .FirstOrDefault() ?? fileInfo.FullName;
                        }

                        // Generated CSS classes get the "pt-" prefix, and the language and
                        // numbering-format restrictions are turned off.
                        var settings = new WmlToHtmlConverterSettings
                        {
                            AdditionalCss = "body { margin: 1cm auto; max-width: 20cm; padding: 0; }",
                            PageTitle = pageTitle,
                            FabricateCssClasses = true,
                            CssClassPrefix = "pt-",
                            RestrictToSupportedLanguages = false,
                            RestrictToSupportedNumberingFormats = false,
                            ImageHandler = imageInfo =>
                            {
                                ++imageCounter;
                                // Takes the subtype of the content type: "image/png" gives "png",
                                // and "image/x-wmf" gives "x-wmf".
                                var extension = imageInfo.ContentType.Split('/')[1].ToLower();
                                ImageFormat imageFormat = null;
                                if (extension == "png")
                                {
                                    imageFormat = System.Drawing.Imaging.ImageFormat.Png;
                                }
                                else if (extension == "gif")
                                {
                                    imageFormat = System.Drawing.Imaging.ImageFormat.Gif;
                                }
                                else if (extension == "bmp")
                                {
                                    imageFormat = System.Drawing.Imaging.ImageFormat.Bmp;
                                }
                                else if (extension == "jpeg")
                                {
                                    imageFormat = System.Drawing.Imaging.ImageFormat.Jpeg;
                                }
                                else if (extension == "tiff")
                                {
                                    // Convert tiff to gif.
                                    extension = "gif";
                                    imageFormat = System.Drawing.Imaging.ImageFormat.Gif;
                                }
                                else if (extension == "x-wmf")
                                {
                                    // WMF keeps its format under the shorter extension name.
                                    extension = "wmf";
                                    imageFormat = System.Drawing.Imaging.ImageFormat.Wmf;
                                }

                                // If the image format isn't one that we expect, ignore it,
                                // and don't return markup for the link.
                                if (imageFormat == null)
                                {
                                    return null;
                                }

                                string base64 = null;
                                try
                                {
                                    using (MemoryStream ms = new MemoryStream())
                                    {
                                        // Re-encodes the bitmap in the chosen format. A GDI+
                                        // failure raises ExternalException, and the image is then
                                        // dropped like an unknown format.
                                        imageInfo.Bitmap.Save(ms, imageFormat);
                                        var ba = ms.ToArray();
                                        base64 = System.Convert.ToBase64String(ba);
                                    }
                                }
                                catch (ExternalException)
                                {
                                    return null;
                                }

                                var format = imageInfo.Bitmap.RawFormat;
                                // The MIME type of the data URI comes from the installed decoder
                                // whose format GUID equals the bitmap's RawFormat. First throws if
                                // none matches, and the outer catch then wraps the error.
                                var codec = ImageCodecInfo.GetImageDecoders().First(c => c.FormatID == format.Guid);
                                var mt = codec.MimeType;

                                var imageSource = string.Format("data:{0};base64,{1}", mt, base64);

                                // alt is added only when there is alt text, because XElement skips
                                // a null content item.
                                var img = new XElement(Xhtml.img,
                                    new XAttribute(NoNamespace.src, imageSource),
                                    imageInfo.ImgStyleAttribute,
                                    imageInfo.AltText != null ?
                                        new XAttribute(NoNamespace.alt, imageInfo.AltText) :
                                        null);
                                return img;
                            },
                        };
                        var htmlElement = WmlToHtmlConverter.ConvertToHtml(wDoc, settings);
                        // Adds an HTML doctype and serializes without indentation, so no
                        // whitespace is inserted into the text.
                        var html = new XDocument(
                            new XDocumentType("html", null, null, null),
                            htmlElement);
                        var htmlString = html.ToString(SaveOptions.DisableFormatting);

                        return htmlString;
                    }
                }
            }
            catch (Exception e)
            {
                // Any failure, from reading the file to converting it, is logged and rethrown
                // wrapped with this message.
                Logger.Error("The file is either open, please close it or contains corrupt data", e);
                throw new Exception("The file is either open, please close it or contains corrupt data", e);
            }

        }
    }
}
