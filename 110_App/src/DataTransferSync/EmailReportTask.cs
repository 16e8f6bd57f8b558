/*
 * A progress task that reports nothing changing. Count always returns 0, LongCount always returns
 * 120000 (the value of Interval), and Increment ignores its argument. The public message constants
 * are the only values it gives other code.
 */
namespace DataTransferSync
{
    /// <summary>
    /// Задача: Отправка отчета на эл.почту кредиторов
    /// </summary>
    class EmailReportTask : App.CreditorDemands.ProgressTaskBase, App.CreditorDemands.ICounter
    {
        private const long Interval = 120000;
        public const string EmailReportStartedMessage = "Создаем задачу на отправку отчета на эл.почту кредиторов";
        public const string EmailReportFinishedMessage = "Завершили создание задачи по отправке отчета на эл.почту кредиторов";

        #region Конструктор

        public EmailReportTask()
        {
        }
        #endregion


        #region Реализация интерфейса

        public int Count
        {
            // Always 0, whatever messages are passed to Increment.
            get { return 0; }
        }

        public long LongCount
        {
            get { return 120000; }
        }

        /// <summary>
        /// Has an empty body, so calls have no effect on Count or LongCount.
        /// </summary>
        public void Increment(string parameter)
        {
        }

        #endregion
    }
}
