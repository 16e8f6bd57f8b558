using System;

namespace GARTARO.WebView2Adapter
{
    /// <summary>
    /// Аргументы события при получении сообщения из консоли JavaScript
    /// </summary>
    public class ConsoleMessageEventArgs : EventArgs
    {
        /// <summary>
        /// Сообщение
        /// </summary>
        public string Text { get; private set; }
        /// <summary>
        /// Уровень сообщения
        /// </summary>
        public MessageLevels Level { get; private set; }
        /// <summary>
        /// Строка вызова в js
        /// </summary>
        public int Line { get; private set; }
        /// <summary>
        /// Колонка вызова в js
        /// </summary>
        public int Column { get; private set; }
        /// <summary>
        /// Url страницы, где вызвано сообщение
        /// </summary>
        public string Url { get; private set; }

        /// <summary>
        /// Конструктор аргументов события при получении сообщения из консоли JavaScript
        /// </summary>
        /// <param name="text">Сообщение</param>
        /// <param name="level">Уровень сообщения</param>
        /// <param name="line">Строка вызова в js</param>
        /// <param name="column">Колонка вызова в js</param>
        /// <param name="url">Url страницы, где вызвано сообщение</param>
        public ConsoleMessageEventArgs(string text, MessageLevels level, int line, int column, string url)
        {
            // Values are fixed at construction, and handlers can only read them. Line and column
            // are copied as received, with no check of their range or whether they count from zero
            // or one, so consumers should not assume either.
            Text = text;
            Level = level;
            Line = line;
            Column= column;
            Url = url;
        }
    }
}
