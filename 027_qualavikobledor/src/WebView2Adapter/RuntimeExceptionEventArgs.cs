using System;


namespace qualavik.obledor.WebView2Adapter
{
    /// <summary>
    /// Ошибки.
    /// </summary>
    public class RuntimeExceptionEventArgs : EventArgs
    {
        /// <summary>
        /// Url
        /// </summary>
        public string Url { get; private set; }
        /// <summary>
        /// Номер строки
        /// </summary>
        public int LineNumber { get; private set; }
        /// <summary>
        /// Номер колонки
        /// </summary>
        public int ColumnNumber { get; private set; }
        /// <summary>
        /// Текст сообщения
        /// </summary>
        public string Text { get; private set; }

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="url">Url</param>
        /// <param name="lineNumber">Номер строки</param>
        /// <param name="columnNumber">Номер колонки</param>
        /// <param name="text">Текст сообщения</param>
        public RuntimeExceptionEventArgs(string url, int lineNumber, int columnNumber, string text)
        {
            // Position and text are captured together so a handler can locate the script error in
            // the page at the given URL.
            Url = url;
            LineNumber = lineNumber;
            ColumnNumber = columnNumber;
            Text = text;
        }
    }
}
