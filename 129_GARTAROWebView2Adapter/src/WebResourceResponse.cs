using System.Collections.Generic;

namespace GARTARO.WebView2Adapter
{
    /// <summary>
    /// Ответ на перехваченный запрос
    /// </summary>
    /// <remarks>Средство разработчика - в наследство от WebView2. Неоднократно заявлено, что оно может подлежать удалению или изменению.</remarks>
    public class WebResourceResponse
    {
        /// <summary>
        /// Http код ответа веб-сервера
        /// </summary>
        public int StatusCode { get; set; }
        /// <summary>
        /// Текстовое описание Http кода
        /// </summary>
        public string StatusText { get; set; }
        /// <summary>
        /// Тип получаемых данных
        /// </summary>
        public string ContentType { get; set; }
        /// <summary>
        /// Контент в виде текста
        /// </summary>
        public string Content { get; set; }
        /// <summary>
        /// Контент в виде bytes
        /// </summary>
        public byte[] ContentBytes { get; set; }
        /// <summary>
        /// Параметры разделения контента на части
        /// </summary>
        public string ContentDisposition { get; set; }
        /// <summary>
        /// Коллекция пользовательских настраиваемых срок заголовка ответа
        /// </summary>
        public IDictionary<string, string> Headers { get; private set; }

        /// <summary>
        /// Конструктор ответа на перехваченный запрос
        /// </summary>
        public WebResourceResponse()
        {
            // The defaults describe an empty successful JSON response: 200 OK, application/json
            // and empty text content. ContentBytes stays null, so a caller only sets what differs.
            StatusCode = 200;
            StatusText = "OK";
            ContentType = "application/json";
            Content = string.Empty;
            // Headers has a private setter, so callers add entries to this dictionary instead of
            // replacing it.
            Headers = new Dictionary<string, string>();
        }
    }
}
