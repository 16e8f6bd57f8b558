using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;

namespace qualavik.obledor.Documents
{
    /// <summary>
    /// Saves the HTML of a page (the personal data consent) as a DOCX document: the HTML goes in
    /// as an alternative-format chunk that Word renders when the file is opened.
    /// </summary>
    internal static class DocumentConverter
    {
        internal static void HtmlToDocx(string html, string docxPath)
        {
            using (var doc = WordprocessingDocument.Create(docxPath, DocumentFormat.OpenXml.WordprocessingDocumentType.Document))
            {
                var main = doc.AddMainDocumentPart();
                main.Document = new Document(new Body());
                var chunk = main.AddAlternativeFormatImportPart(AlternativeFormatImportPartType.Html, "html");
                using (var writer = new System.IO.StreamWriter(chunk.GetStream(System.IO.FileMode.Create)))
                    writer.Write(html);
                main.Document.Body.AppendChild(new AltChunk { Id = "html" });
                main.Document.Save();
            }
        }
    }
}
