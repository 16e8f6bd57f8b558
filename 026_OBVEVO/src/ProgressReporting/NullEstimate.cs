using System;
using OBVEVO.DataExchange.DataTransferForm;

namespace ProgressReporting
{
    /// <summary>
    /// Placeholder estimate for jobs that are not tracked by messages. Progress always stays at 0
    /// and remaining time is a fixed constant, whatever messages arrive.
    /// </summary>
    internal class NullEstimate : IProgressEstimate
    {
        private const long RemainTimeValue = 600000000L;

        /// <summary>
        /// Прогресс процесса
        /// </summary>
        public int Progress => 0;

        /// <summary>
        /// Оставшееся время
        /// </summary>
        public long RemainTime => NullEstimate.RemainTimeValue;

        /// <summary>
        /// Конструктор
        /// </summary>
        public NullEstimate()
        {
        }

        /// <summary>
        /// Оценка прогресса
        /// </summary>
        public void EstimateProgress(string message)
        {
        }
    }
}
