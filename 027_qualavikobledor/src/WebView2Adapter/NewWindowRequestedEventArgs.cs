using System;


namespace qualavik.obledor.WebView2Adapter
{
    /// <summary>
    /// Аргументы события, которое возникает когда страница открывается в новом окне (в WinForm) или ссылка открывается в новой вкладке (в Web).
    /// </summary>
    public class NewWindowRequestedEventArgs : EventArgs
    {
        /// <summary>
        /// Признак обработки события.
        /// </summary>
        public bool Handled { get; set; }
        /// <summary>
        /// Ссылка на страницу.
        /// </summary>
        public string Url { get; private set; }

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="url">Ссылка на страницу.</param>
        public NewWindowRequestedEventArgs(string url)
        {
            // Handlers set Handled to show the request has been dealt with; the URL itself stays
            // read-only.
            Url = url;
        }
    }
}
