using System;


namespace qualavik.obledor.WebView2Adapter
{
    /// <summary>
    /// Предупреждения.
    /// </summary>
    public class WarningMessageEventArgs : EventArgs
    {
        /// <summary>
        /// Уровень сообщения.
        /// </summary>
        public MessageLevels Level { get; private set; }
        /// <summary>
        /// Текст сообщения
        /// </summary>
        public string Text { get; private set; }
        /// <summary>
        /// URL
        /// </summary>
        public string Url { get; private set; }

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="level">Уровень сообщения.</param>
        /// <param name="text">Текст сообщения.</param>
        /// <param name="url">URL</param>
        public WarningMessageEventArgs(MessageLevels level, string text, string url)
        {
            // Only level, text and URL are carried; unlike console messages, there is no line or
            // column.
            Level = level;
            Text = text;
            Url = url;
        }
    }
}
