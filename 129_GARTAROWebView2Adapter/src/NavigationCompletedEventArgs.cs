using System;

namespace GARTARO.WebView2Adapter
{
    /// <summary>
    /// Аргументы события при завершении загрузки страницы
    /// </summary>
    public class NavigationCompletedEventArgs : EventArgs
    {
        /// <summary>
        /// Признак успешного завершения
        /// </summary>
        public bool IsSuccess { get; set; }
        /// <summary>
        /// Http статус код загрузки страницы
        /// </summary>
        public int HttpStatusCode { get; set; }
        /// <summary>
        /// Уникальный идентификатор страницы
        /// </summary>
        public ulong NavigationId { get; internal set; }
        /// <summary>
        /// Код ошибки загрузки страницы
        /// </summary>
        public WebView2WebErrorStatus WebErrorStatus { get; internal set; }

        internal void SetWebErrorStatusByWebView2(Microsoft.Web.WebView2.Core.CoreWebView2WebErrorStatus errorStatus)
        {
            // The WebView2 status is copied into the library's own enum by its numeric value, so
            // both enums must keep the same numbers for the same statuses.
            int val = (int)errorStatus;
            //Если значение входит в список, то можно преобразовать
            if (Enum.IsDefined(typeof(WebView2WebErrorStatus), val))
            {
                WebErrorStatus = (WebView2WebErrorStatus)val;
            }
            else
            {//В противном случае Unknown(сброс значения к значению по умолчанию)
                // Statuses that the library enum lacks become Unknown, so the property never holds
                // an undefined enum value.
                WebErrorStatus = WebView2WebErrorStatus.Unknown;
            }
        }
    }
}
