/*
 * Holds shared state for procedure-count estimates. Subclasses set the procedure total, the stage
 * timer and their stage messages, then move CompletedCount as messages arrive. They call StopTimer
 * to refresh the remaining ticks and UpdateProgress to refresh the percent.
 */
using OBVEVO.DataExchange.DataTransferForm;

namespace ProgressReporting
{
    /// <summary>
    /// Базовая оценка прогресса по количеству обработанных процедур
    /// </summary>
    internal abstract class ProgressEstimateBase
    {
        protected int ProcedureCount;

        protected string[] StageMessages;

        protected DataTransferStageTimer StageTimer;

        /// <summary>
        /// Процент выполнения
        /// </summary>
        protected virtual int ComputePercent()
        {
            var count = ProcedureCount;
            if (count == 0)
                return 100;

            // Example: 2 of 3 gives 66.67, cast down to 66; counts above the total are capped at
            // 100, and a zero total reports 100.
            var percent = (double)CompletedCount / (double)count * 100d;
            if (percent > 100d)
                percent = 100d;
            return (int)percent;
        }

        protected virtual void StartTimer()
        {
            lock (startLocker)
            {
                StageTimer.Start();
            }
        }

        protected virtual void StopTimer()
        {
            lock (stopLocker)
            {
                StageTimer.Stop();
                var count = ProcedureCount;
                if (count == 0)
                    RemainTicks = 0L;
                else
                    RemainTicks = StageTimer.GetAverageTime() * (count - CompletedCount + 1);
            }
        }

        protected virtual void UpdateProgress()
        {
            lock (progressLocker)
            {
                ProgressValue = ComputePercent();
            }
        }

        private readonly object startLocker = new object();

        private readonly object stopLocker = new object();

        private readonly object progressLocker = new object();

        /// <summary>
        /// Starts at 1 unless a subclass sets it otherwise.
        /// </summary>
        protected int CompletedCount = 1;

        protected int ProgressValue = 0;

        protected long RemainTicks = 0L;

        protected ProgressEstimateBase()
        {
        }
    }
}
