using System;

namespace GARTARO.WebView2Adapter
{
    /// <summary>
    /// Аргументы события при возникновении необработанных исключений в скриптах страницы
    /// </summary>
    public class RuntimeExceptionEventArgs : EventArgs
    {
        /// <summary>
        /// Url страницы
        /// </summary>
        public string Url { get; private set; }
        /// <summary>
        /// Строка, содержащая необработанное исключение в скрипте
        /// </summary>
        public int LineNumber { get; private set; }
        /// <summary>
        /// Колонка (позиция в строке), содержащая необработанное исключение в скрипте
        /// </summary>
        public int ColumnNumber { get; private set; }
        /// <summary>
        /// Текст сообщения об исключении
        /// </summary>
        public string Text { get; private set; }

        /// <summary>
        /// Конструктор аргументов события при возникновении необработанных исключений в скриптах
        /// </summary>
        /// <param name="url">Url страницы</param>
        /// <param name="lineNumber">Строка, содержащая необработанное исключение в скрипте</param>
        /// <param name="columnNumber">Колонка (позиция в строке), содержащая необработанное исключение в скрипте</param>
        /// <param name="text">Текст сообщения об исключении</param>
        public RuntimeExceptionEventArgs(string url, int lineNumber, int columnNumber, string text)
        {
            // All values are fixed at construction. Line and column are stored without range
            // checks. Note that this constructor takes url first and text last, unlike the console
            // message arguments.
            Url = url;
            LineNumber = lineNumber;
            ColumnNumber = columnNumber;
            Text = text;
        }
    }
}
