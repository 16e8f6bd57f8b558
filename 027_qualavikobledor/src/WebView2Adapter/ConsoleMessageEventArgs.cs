using System;

namespace qualavik.obledor.WebView2Adapter
{
    /// <summary>
    /// Консольные сообщения, в том числе и ошибки.
    /// </summary>
    public class ConsoleMessageEventArgs : EventArgs
    {
        /// <summary>
        /// Текст сообщения
        /// </summary>
        public string Text { get; private set; }
        /// <summary>
        /// УровеньСообщения
        /// </summary>
        public MessageLevels Level { get; private set; }
        /// <summary>
        /// Номер строки
        /// </summary>
        public int Line { get; private set; }
        /// <summary>
        /// Номер столбца
        /// </summary>
        public int Column { get; private set; }
        /// <summary>
        /// URL
        /// </summary>
        public string Url { get; private set; }

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="text"></param>
        /// <param name="level"></param>
        /// <param name="line"></param>
        /// <param name="column"></param>
        /// <param name="url"></param>
        public ConsoleMessageEventArgs(string text, MessageLevels level, int line, int column, string url)
        {
            // Values are fixed at construction; subscribers can only read them.
            Text = text;
            Level = level;
            Line = line;
            Column = column;
            Url = url;
        }
    }
}
