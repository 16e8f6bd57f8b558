using System.Collections.Generic;
using UglyToad.PdfPig;
using UglyToad.PdfPig.Content;
using UglyToad.PdfPig.DocumentLayoutAnalysis.TextExtractor;

namespace OBVEVO.PDF.Utils.Parser
{
    /// <summary>
    /// Reads the text of a PDF file, page by page, in reading order.
    /// </summary>
    public static class PdfHelper
    {
        /// <summary>
        /// The whole text of the document; the pages are separated by a line break.
        /// </summary>
        public static string OpenPDF(string fileName)
        {
            return string.Join("\n", ReadPages(fileName));
        }

        internal static List<string> ReadPages(string fileName)
        {
            List<string> pages = new List<string>();
            using (PdfDocument document = PdfDocument.Open(fileName))
            {
                foreach (Page page in document.GetPages())
                {
                    pages.Add(ContentOrderTextExtractor.GetText(page));
                }
            }
            return pages;
        }
    }
}
