/*
 * Progress estimate for creating the task that emails the report to creditors. It always reports
 * zero progress and the fixed EstimatedTime as the remaining time.
 */
namespace EmailAndPropertyEstimates
{
    using ProgressReporting;
    using OBVEVO.DataExchange.DataTransferForm;

    internal class EmailReportTaskEstimate : ProgressEstimateBase, IProgressEstimate
    {
        private const long EstimatedTime = 120000L;
        public const string StartMessage = "Создаем задачу на отправку отчета на эл.почту кредиторов";
        public const string DoneMessage = "Завершили создание задачи по отправке отчета на эл.почту кредиторов";

        public int Progress => 0;

        public long RemainTime => EstimatedTime;

        /// <summary>
        /// Both values stay unchanged because the message is ignored.
        /// </summary>
        public void EstimateProgress(string message)
        {
            return;
        }
    }
}
