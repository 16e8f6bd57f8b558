using System;
using Microsoft.Web.WebView2.Core;


namespace qualavik.obledor.WebView2Adapter
{
    /// <summary>
    /// Аргументы события, которое генерируется, когда завершена навигация по Url-адресу или была загружена новая страница.
    /// </summary>
    public class NavigationCompletedEventArgs : EventArgs
    {
        /// <summary>
        /// Была ли загружена страница успешно.
        /// </summary>
        public bool IsSuccess { get; set; }
        /// <summary>
        /// Хранит Http код ошибки, если загрузка не была успешной.
        /// </summary>
        public int HttpStatusCode { get; set; }
        /// <summary>
        /// Идентификатор навигации.
        /// </summary>
        public ulong NavigationId { get; internal set; }
        /// <summary>
        /// Статус последней ошибки навигации WebView2.
        /// </summary>
        public WebView2WebErrorStatus WebErrorStatus { get; internal set; }

        /// <summary>
        /// Конвертер CoreWebView2WebErrorStatus to WebView2WebErrorStatus
        /// Конвертирует значения статусов ошибок видимые на стороне WebView2 в значения статусов ошибок видимые за пределами WebView2.
        /// </summary>
        /// <param name="errorStatus">Статус ошибки WebView2.</param>
        internal void SetWebErrorStatusByWebView2(CoreWebView2WebErrorStatus errorStatus)
        {
            // Conversion goes through the integer value, so it relies on both enums sharing
            // numeric values for the same status.
            int numberStatus = (int) errorStatus;

            // Status codes that have no matching WebView2WebErrorStatus member map to Unknown
            // rather than an undefined enum value, so the public type never carries an unnamed
            // status.
            if (Enum.IsDefined(typeof(WebView2WebErrorStatus), numberStatus))
            {
                WebErrorStatus = (WebView2WebErrorStatus) numberStatus;
            }
            else
            {
                WebErrorStatus = WebView2WebErrorStatus.Unknown;
            }
        }
    }
}
