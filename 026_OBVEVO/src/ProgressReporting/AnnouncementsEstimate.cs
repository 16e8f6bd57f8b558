using System;
using System.Linq;
using OBVEVO.DataExchange.DataTransferForm;

namespace ProgressReporting
{
    /// <summary>
    /// Estimate for announcement loading, counted in sub-stages. Only the start text and one exact
    /// end message are recognised.
    /// </summary>
    internal class AnnouncementsEstimate : ProgressEstimateBase, IProgressEstimate
    {
        /// <summary>
        /// Наименование задачи
        /// </summary>
        private const string AdsLoadingIdentifier = "Загрузка и сохранение объявлений ЕФСРБ по должникам (количество должников";

        private const string AdsLoadingEndedStrt = "..Загрузка объявлений ЕФРСБ по должникам успешно завершена.";

        private const long RemainTimeReference = 5000000L;

        /// <summary>
        /// Свойство типа int Прогресс по процедуре
        /// </summary>
        public int Progress
        {
            get => ProgressValue;
            protected set => ProgressValue = value;
        }

        /// <summary>
        /// Свойство типа long Оценка остатка по времени
        /// </summary>
        public long RemainTime
        {
            get => RemainTicks;
            protected set => RemainTicks = value;
        }

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="subStagesNum">Количество этапов загрузки</param>
        public AnnouncementsEstimate(int subStagesNum)
        {
            ProcedureCount = subStagesNum;
            StageTimer = new DataTransferStageTimer(RemainTimeReference);

            CompletedCount = 0;
            StopTimer();
            UpdateProgress();
        }

        /// <summary>
        /// Оценка прогресса по сообщению о загрузке объявлений
        /// </summary>
        public void EstimateProgress(string message)
        {
            if (message.Contains(AdsLoadingIdentifier))
            {
                // Only the timer is started here. The count changes when a stage ends.
                StartTimer();
                return;

            }
            else if (message == AdsLoadingEndedStrt)
            {
                StopTimer();
                ++CompletedCount;
                UpdateProgress();
            }
        }
    }
}
