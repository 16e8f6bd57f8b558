namespace OBVEVO.CaseBook.DataTransferForm.Stages
{
	/// <summary>
	/// Этап обработки данных, состоящий в синхронизации с гугл календарём.
	/// </summary>
	internal class GoogleCalendarSyncStage : IProgressEstimate
    {
        #region Fields

        /// <summary>
        /// Both the start messages and the end messages are compared exactly with ==.
        /// </summary>
        private const string loadingGoogleCalendarCEvents = "Загружаем события из Google календаря..";
        private const string loadingGoogleCalendarEventsDone = "..закончили загрузку событий из Google календаря";
        private const string savingToGoogleCalendar = "Отправляем события в Google календарь..";
        private const string savingToGoogleCalendarDone = "..закончили отправку событий в Google календарь";

        private int _progress;

        private long remainTime;

        /// <summary>
        /// Initial sample for the timer average, before either sub-step has been measured.
        /// </summary>
        private long defaultTime = 410000000;

        private readonly object progressLock = new object();

        private readonly object updateTimeLock = new object();

        private readonly object stageTimerLock = new object();

        private readonly DataTransferStageTimer stageTimer;

        #endregion

        #region Properties

        public int Progress
        {
            get => _progress;
            private set => _progress = value;
        }

        /// <summary>
        /// Свойство, отображающее оставшееся время на выполнение текущего этапа.
        /// </summary>
        public long RemainTime
        {
            get => remainTime;
            private set => remainTime = value;
        }

        #endregion

        /// <summary>
        /// Базовый конструктор.
        /// </summary>
        public GoogleCalendarSyncStage()
        {
            stageTimer = new DataTransferStageTimer(defaultTime);
            // The stage has two fixed sub-steps, loading and then saving, so the initial estimate
            // is two averages.
            SetBaseProgressToSyncedProgress(2);
            UpdateTime(0);
        }

        /// <summary>
        /// Обработчик сообщений о ходе выполнения этапа обработки.
        /// </summary>
        /// <param name="message">
        /// Сообщение, описывающее процесс, переданные в containerCallback-функцию.
        /// </param>
        public void EstimateProgress(string message)
        {
            if (message == loadingGoogleCalendarCEvents ||
                message == savingToGoogleCalendar)
            {
                UpdateStageTimer();
            }
            else if (message == loadingGoogleCalendarEventsDone)
            {
                // Finishing the load is the halfway point: progress becomes 50% and one
                // average-length step remains.
                UpdateTime(50);
                SetBaseProgressToSyncedProgress(1);
            }
            else if (message == savingToGoogleCalendarDone)
            {
                // Finishing the save completes the stage. Stop still records the save duration,
                // and multiplying by zero leaves no time remaining.
                UpdateTime(100);
                SetBaseProgressToSyncedProgress(0);
            }
        }

        /// <summary>
        /// Обновление таймера для текущего этапа обработки.
        /// </summary>
        private void UpdateStageTimer()
        {
            lock (stageTimerLock)
            {
                stageTimer.Start();
            }
        }

        /// <summary>
        /// Установка оставшегося времени по среднему времени выполнения и количеству оставшихся процедур.
        /// </summary>
        /// <param name="proceduresLeft">Количество оставшихся процедур.</param>
        private void SetBaseProgressToSyncedProgress(int proceduresLeft)
        {
            lock (updateTimeLock)
            {
                stageTimer.Stop();
                var estimatedTime = stageTimer.GetAverageTime() * proceduresLeft;
                RemainTime = estimatedTime;
            }
        }

        /// <summary>
        /// Обновление текущего прогресса обработки.
        /// </summary>
        /// <param name="progress">Новое значение прогресса обработки.</param>
        private void UpdateTime(int progress)
        {
            lock (progressLock)
            {
                Progress = progress;
            }
        }
    }
}
