using System;

namespace GARTARO.WebView2Adapter
{
    /// <summary>
    /// Аргументы события при попытке открытия новой вкладки во встроенном браузере
    /// </summary>
    public class NewWindowRequestedEventArgs : EventArgs
    {
        /// <summary>
        /// Признак обработки события
        /// </summary>
        public bool Handled { get; set; }
        /// <summary>
        /// Url страницы, с которой происходит попытка перехода
        /// </summary>
        public string Url { get; private set; }

        /// <summary>
        /// Конструктор аргументов события при попытке открытия новой вкладки во встроенном браузере
        /// </summary>
        /// <param name="url">Url страницы, с которой происходит попытка перехода</param>
        public NewWindowRequestedEventArgs(string url)
        {
            // Handled starts as false. A handler sets it to true to show that it dealt with the
            // new window request.
            Url = url;
        }
    }
}
