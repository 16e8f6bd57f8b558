using Microsoft.Web.WebView2.Core;
using System;

namespace GARTARO.WebView2Adapter
{
    /// <summary>
    /// Аргументы события при попытке перехвата запроса
    /// </summary>
    /// <remarks>Средство разработчика - в наследство от WebView2. Неоднократно заявлено, что может подлежать изменению.</remarks>
    public class WebResourceRequestedEventArgs : EventArgs
    {
        # region Fields
        /// <summary>
        /// Delegates supplied inside the library link these arguments to the underlying request, so
        /// WebView2 types are never exposed to the consumer.
        /// </summary>
        private readonly Action<WebResourceResponse> _respond;
        private readonly Func<IDisposable> _getDeferral;
        #endregion

        #region Properties
        /// <summary>
        /// Адрес запроса
        /// </summary>
        public string Url { get; private set; }
        /// <summary>
        /// Метод запроса
        /// </summary>
        public string Method { get; private set; }
        /// <summary>
        /// Данные Post-запроса
        /// </summary>
        public string PostData { get; private set; }
        #endregion

        #region Constructors
        internal WebResourceRequestedEventArgs(string url, string method, string postData, Action<WebResourceResponse> respond, Func<IDisposable> getDeferral)
        {
            Url = url;
            Method = method;
            PostData = postData;
            _respond = respond;
            _getDeferral = getDeferral;
        }
        #endregion

        #region Methods
        /// <summary>
        /// Получение отсрочки для необработанных запросов
        /// </summary>
        /// <remarks>
        /// Эта функция актуальна, если требуется асинхронно обрабатывать запросы.
        /// Вы можете передать результат этой функции в метод Dispose объекта,
        /// который этого требует, и такой метод может быть вызван после обработки запроса.
        /// </remarks>
        public IDisposable GetDeferral()
        {
            // Each call asks for a new deferral. Disposing it signals that asynchronous handling
            // of the request is finished.
            return _getDeferral();
        }
        /// <summary>
        /// Обработка перехваченного запроса
        /// </summary>
        /// <param name="response">Ответ на запрос</param>
        public void Respond(WebResourceResponse response)
        {
            // Null is rejected here, so the delegate never receives it.
            if (response == null)
            {
                throw new ArgumentNullException("response");
            }
            _respond(response);
        }
        #endregion
    }
}
