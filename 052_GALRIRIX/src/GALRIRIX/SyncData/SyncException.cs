using System;

namespace GALRIRIX.SyncData
{
    /// <summary>
    /// Исключение при синхронизации
    /// </summary>
    public class SyncException : Exception
    {
        /// <summary>
        /// Конструктор
        /// </summary>
        /// <remarks>
        /// Исключение без пояснительного сообщения
        /// </remarks>
        public SyncException() : base() { }

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="message">Пояснительное сообщение</param>
        public SyncException(string message) : base(message) { }
    }


    /// <summary>
    /// Изменения в разделах основной базы не синхронизированы, т.к. автономная база и основная база созданы от разных основных баз данных
    /// </summary>
    public class SyncExceptionDiffDatabases : SyncException
    {
        /// <summary>
        /// Thrown when the ID check in Merge fails.
        /// </summary>
        public SyncExceptionDiffDatabases() : base("Автономная база была создана от другой основной базы") { }
    }
}
