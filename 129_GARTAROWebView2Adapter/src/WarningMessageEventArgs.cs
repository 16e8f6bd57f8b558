using System;

namespace GARTARO.WebView2Adapter
{
    /// <summary>
    /// Аргументы события при получении предупреждений и сообщений
    /// </summary>
    public class WarningMessageEventArgs : EventArgs
    {
        /// <summary>
        /// Уровень предупреждения
        /// </summary>
        public MessageLevels Level { get; private set; }
        /// <summary>
        /// Текст предупреждения
        /// </summary>
        public string Text { get; private set; }
        /// <summary>
        /// Url страницы, где появилось предупреждение
        /// </summary>
        public string Url { get; private set; }

        /// <summary>
        /// Конструктор аргументов события при получении предупреждений и сообщений
        /// </summary>
        /// <param name="level">Уровень предупреждения</param>
        /// <param name="text">Текст предупреждения</param>
        /// <param name="url">Url страницы, где появилось предупреждение</param>
        public WarningMessageEventArgs(MessageLevels level, string text, string url)
        {
            // Values are set once here and the private setters keep them read-only for handlers,
            // so each property holds exactly what the caller passed. Null text or url are stored
            // as given, without checks.
            Level = level;
            Text = text;
            Url = url;
        }
    }
}
