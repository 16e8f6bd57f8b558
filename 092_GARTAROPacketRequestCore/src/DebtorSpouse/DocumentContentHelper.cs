/*
 * Assembles Word-compatible HTML. Bodies are joined with a section-breaking page break, then
 * wrapped in this order: headerForWord, styles, the head close and body open, the content, and the
 * closing body and html tags. With no documents the body is empty.
 */
using System.Collections.Generic;

namespace GARTARO.PacketRequest.Core.DebtorSpouse
{
    static class DocumentContentHelper
    {
        private const string PAGE_SPLITTER = "<br clear=all style='mso-special-character:line-break;page-break-before:always;mso-break-type:section-break'>";
        private const string END_HEAD_START_BODY = "</head><body>";
        private const string END_BODY_END_HTML = "</body></html>";

        internal static string GenerateManyAsOne(IEnumerable<string> documentContents, string headerForWord, string styles)
        {
            return GenerateDocument(string.Join(PAGE_SPLITTER, documentContents), headerForWord, styles);
        }

        internal static string GenerateDocument(string document, string headerForWord, string styles)
        {
            string result = headerForWord + styles + END_HEAD_START_BODY;

            result += document;

            result += END_BODY_END_HTML;

            return result;
        }
    }
}
