/*
 * Progress estimate for creating the task that saves the АУ report to Word. It reports zero
 * progress and the fixed EstimatedTime as the remaining time.
 */
namespace App.EstateExport
{
    using ProgressReporting;
    using OBVEVO.DataExchange.DataTransferForm;

    internal class WordReportTaskEstimate : ProgressEstimateBase, IProgressEstimate
    {
        private const long EstimatedTime = 120000L;

        public const string StartMessage = "Создаем задачу на сохранение отчета АУ в Word";

        public const string DoneMessage = "Завершили создание задачи на сохранение отчета АУ в Word";

        public int Progress => 0;

        public long RemainTime => EstimatedTime;

        /// <summary>
        /// Every message is ignored, so neither Progress nor RemainTime ever changes.
        /// </summary>
        public void EstimateProgress(string message)
        {
            return;
        }
    }
}
