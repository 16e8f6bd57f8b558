/*
 * A progress task whose values never move. Count always returns 0, LongCount always returns 120000
 * (equal to Interval), and Increment does nothing with its argument. Only the public message
 * constants carry information to other code.
 */
namespace DataTransferSync
{
    /// <summary>
    /// Задача: Сохранение отчета АУ Word-форматом
    /// </summary>
    class WordReportTask : App.CreditorDemands.ProgressTaskBase, App.CreditorDemands.ICounter
    {
        private const long Interval = 120000;
        public const string WordReportStartedMessage = "Создаем задачу на сохранение отчета АУ в Word";
        public const string WordReportFinishedMessage = "Завершили создание задачи на сохранение отчета АУ в Word";

        #region Конструктор

        public WordReportTask()
        {
        }
        #endregion

        #region Реализация интерфейса

        public int Count
        {
            get { return 0; }
        }

        public long LongCount
        {
            // A fixed value that does not depend on any message.
            get { return 120000; }
        }

        /// <summary>
        /// An empty body, so progress stays at 0 whatever is passed in.
        /// </summary>
        public void Increment(string parameter)
        {
        }
        #endregion
    }
}
