namespace OBVEVO.CaseBook.DataTransferForm.Stages
{
    internal abstract class BaseStage
    {
        #region Fields

        protected int procCount;

        protected string[] baseMessages;

        protected DataTransferStageTimer stageTimer;

        #endregion

        /// <summary>
        /// Функция получения актуального прогресса в процентах.
        /// </summary>
        /// <returns>Текущий прогресс обработки, начиная от нуля, заканчивая ста процентами.</returns>
        protected virtual int GetProgress()
        {
            // A stage with no procedures counts as complete, which also avoids dividing by zero.
            var num = procCount;
            if (num == 0)
                return 100;

            var current = procNum;
            // For example, procNum 3 of procCount 8 gives 37.5%, which the int cast truncates to
            // 37.
            double progressPercentage = (double)current / (double)num;
            double progressPercentageTransformed = progressPercentage * 100;
            // Clamped to 100 because procNum comes from parsed message text and can exceed
            // procCount.
            if (progressPercentageTransformed > 100)
                progressPercentageTransformed = 100;

            return (int)progressPercentageTransformed;
        }

        private readonly object progressLock = new object();

        private readonly object updateTimeLock = new object();

        private readonly object stageTimerLock = new object();

        /// <summary>
        /// Derived stages that count from 0 reset this in their constructors.
        /// </summary>
        protected int procNum = 1;

        protected int _progress = 0;

        protected long remainTime = 0;

        /// <summary>
        /// Обновление таймера для текущего этапа обработки.
        /// </summary>
        protected virtual void UpdateStageTimer()
        {
            lock (stageTimerLock)
            {
                stageTimer.Start();
            }
        }

        /// <summary>
        /// Установка оставшегося времени по среднему времени обработки одной процедуры и количеству оставшихся процедур.
        /// </summary>
        protected virtual void SetBaseProgressToSyncedProgress()
        {
            lock (updateTimeLock)
            {
                // Stopping the timer first adds the finished procedure's duration to the average
                // before it is used.
                stageTimer.Stop();
                // With no procedures there is nothing left to estimate, and the timer sample is
                // still recorded.
                if (procCount == 0)
                {
                    remainTime = 0;
                    return;
                }
                // The "+1" counts the current procedure as remaining. For example, an average of 2
                // with procCount 5 and procNum 3 gives 2 × 3 = 6.
                var estimatedTime = stageTimer.GetAverageTime() * (procCount - procNum + 1);
                remainTime = estimatedTime;
            }
        }

        /// <summary>
        /// Обновление текущего прогресса обработки.
        /// </summary>
        protected virtual void UpdateTime()
        {
            lock (progressLock)
            {
                var progress = GetProgress();
                _progress = progress;
            }
        }
    }
}
