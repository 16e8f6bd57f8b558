/*
 * Turns four fixed calendar-sync messages into a two-stage progress estimate. Either start message
 * starts a shared timer. The load-finished message sets 50% and the send-finished message sets
 * 100%. Each finish stops the timer and sets the remaining time to the average stage length times
 * the stages left. One timer serves both stages, so loading and sending samples mix in a single
 * average seeded with the default.
 */
using System;
using OBVEVO.DataExchange.DataTransferForm;

namespace ProgressReporting
{
    internal class CalendarSyncEstimate : IProgressEstimate
    {
        private const string LoadingStarted = "Загружаем события из Google календаря..";

        private const string LoadingOver = "..закончили загрузку событий из Google календаря";

        private const string SendingStarted = "Отправляем события в Google календарь..";

        private const string SendingOver = "..закончили отправку событий в Google календарь";

        private readonly DataTransferStageTimer fullDataTransferTimer;

        /// <summary>
        /// Прогресс процесса
        /// </summary>
        public int Progress { get; private set; }

        /// <summary>
        /// Оставшееся время
        /// </summary>
        public long RemainTime { get; private set; }

        /// <summary>
        /// Время этапа по умолчанию
        /// </summary>
        private long RemainTimeValue = 410000000L;

        /// <summary>
        /// Объект блокировки запуска таймера
        /// </summary>
        private readonly object fullDataTransferLocker = new object();

        /// <summary>
        /// Объект блокировки расчёта оставшегося времени
        /// </summary>
        private readonly object dataTransferLocker = new object();

        /// <summary>
        /// Объект блокировки изменения прогресса
        /// </summary>
        private readonly object transferProgressLocker = new object();

        /// <summary>
        /// Конструктор
        /// </summary>
        public CalendarSyncEstimate()
        {
            fullDataTransferTimer = new DataTransferStageTimer(RemainTimeValue);
            // The timer is not running yet, so no sample is added and the estimate is the seeded
            // default times 2.
            StartDataTransferState(2);

            SetTransferProgressValue(0);
        }

        /// <summary>
        /// Оценка прогресса
        /// </summary>
        public void EstimateProgress(string message)
        {
            // Messages must equal the constants exactly; any other text changes nothing.
            if (message == LoadingStarted ||
                message == SendingStarted)
                StartFullDataTransferEstimation();
            else if (message == LoadingOver)
            {
                SetTransferProgressValue(50);
                StartDataTransferState(1);
            }
            else if (message == SendingOver)
            {
                SetTransferProgressValue(100);
                StartDataTransferState(0);
            }
        }

        private void StartFullDataTransferEstimation()
        {
            // Each of the three locks covers only its own method body.
            lock (fullDataTransferLocker)
                fullDataTransferTimer.Start();
        }

        private void StartDataTransferState(int stagesLeft)
        {
            lock (dataTransferLocker)
            {
                fullDataTransferTimer.Stop();

                // Example: after a loading stage of T ticks the queue holds the default and T, so
                // after LoadingOver the estimate is (default + T) / 2 times 1, truncated to whole
                // ticks.
                var remainTime = fullDataTransferTimer.GetAverageTime() * stagesLeft;

                RemainTime = remainTime;
            }
        }

        private void SetTransferProgressValue(int dataTransferProgress)
        {
            lock (transferProgressLocker)
                Progress = dataTransferProgress;
        }
    }
}
