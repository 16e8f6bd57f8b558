using System.Text;
using System.Web;
using OBVEVO.PDF.Utils.Parser;

namespace OBVEVO.PDF.Utils.Converter
{
    /// <summary>
    /// Shows a PDF court document as HTML: its text, one block per page, one paragraph per line.
    /// </summary>
    public static class ConverterPdf
    {
        public static string OpenHtmlFile(string fileName)
        {
            StringBuilder html = new StringBuilder("<html><head><meta charset=\"utf-8\"></head><body>");
            foreach (string page in PdfHelper.ReadPages(fileName))
            {
                html.Append("<div class=\"page\">");
                foreach (string line in page.Split('\n'))
                {
                    if (line.Trim().Length > 0)
                    {
                        html.Append("<p>").Append(HttpUtility.HtmlEncode(line.Trim())).Append("</p>");
                    }
                }
                html.Append("</div>");
            }
            return html.Append("</body></html>").ToString();
        }
    }
}
