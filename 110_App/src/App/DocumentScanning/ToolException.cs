using System;

namespace App.DocumentScanning
{
    /// <summary>
    /// Ошибка при подготовке к восстановлению
    /// </summary>
    public class ToolException : Exception
    {
        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="message">Сообшение</param>
        public ToolException(string message) : base(message) { }
        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="message">Сообшение</param>
        /// <param name="innerException">Внутреннее сообщение</param>
        public ToolException(string message, Exception innerException) : base(message, innerException) { }
    }
}
