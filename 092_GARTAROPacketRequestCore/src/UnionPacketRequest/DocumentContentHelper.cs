using System.Collections.Generic;

namespace GARTARO.PacketRequest.Core.UnionPacketRequest
{
    /// <summary>
    /// Содержит методы связанные с генерацией строк, которые по сути выступают html-файлами для формирования документов
    /// </summary>
    internal static class DocumentContentHelper
    {
        /// <summary>
        /// Разрыв страницы для Word документа
        /// </summary>
        private const string PAGE_SPLITTER = "<br clear=all style='mso-special-character:line-break;page-break-before:always;mso-break-type:section-break'>";

        /// <summary>
        /// Кусок html страницы
        /// </summary>
        private const string END_HEAD_START_BODY = "</head><body>";

        /// <summary>
        /// Кусок html страницы
        /// </summary>
        private const string END_BODY_END_HTML = "</body></html>";


        /// <summary>
        /// Метод генерации документа, который формируется как единый документ с его последующей разбиковкой на страницы
        /// </summary>
        /// <param name="documentContents">Массив элементов.</param>
        /// <param name="headerForWord">Заголовок документа.</param>
        /// <param name="styles">Массив стилей для документа.</param>
        /// <returns>Единая строка документа с его последующей разбиковкой</returns>
        internal static string GenerateManyAsOne(IEnumerable<string> documentContents,
            string headerForWord, string styles)
        {
            // Joining with a page break puts one Word section break between entries and none after
            // the last. An empty sequence gives an empty body.
            return GenerateDocument(string.Join(PAGE_SPLITTER, documentContents), headerForWord, styles);
        }

        /// <summary>
        /// Возвращает итоговый документ в html-формате.
        /// </summary>
        /// <param name="document">html-страницы</param>
        /// <param name="headerForWord">Заголовок документа.</param>
        /// <param name="styles">Массив стилей для документа.</param>
        /// <returns>html-документ в виде строки</returns>
        internal static string GenerateDocument(string document, string headerForWord, string styles)
        {
            // headerForWord must open the html and head elements itself and leave head open,
            // because only the closing tags are added here. Styles are inserted inside head.
            string content = headerForWord;
            content += styles;
            content += END_HEAD_START_BODY;
            content += document;
            content += END_BODY_END_HTML;
            return content;
        }
    }
}
