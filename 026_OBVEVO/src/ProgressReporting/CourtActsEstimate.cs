/*
 * Tracks court-act updates across procedures. An update message carries the current position
 * before its first ')', which becomes the completed count and starts the stage timer. A completion
 * or loading-error message ends the stage, refreshing the remaining time and percent through the
 * base class.
 */
using System;
using System.Linq;
using OBVEVO.DataExchange.DataTransferForm;

namespace ProgressReporting
{
    internal class CourtActsEstimate : ProgressEstimateBase, IProgressEstimate
    {
        private const string ActsUpdating = "Обновляем судебные акты для";

        private const string ActsUpdatingErrorMsg = "Возникла проблема при загрузке перечня судебных актов";

        private const string CompleteMsg = "Закончили обновление судебных актов для";

        private const long DefaultStageTicks = 150000000L;

        /// <summary>
        /// Прогресс по процедурам
        /// </summary>
        public int Progress
        {
            get => ProgressValue;
            protected set => ProgressValue = value;
        }

        /// <summary>
        /// Оценка остатка по времени
        /// </summary>
        public long RemainTime
        {
            get => RemainTicks;
            protected set => RemainTicks = value;
        }

        /// <summary>
        /// CompletedCount keeps the base value of 1 here, so with 4 procedures the initial estimate
        /// is the default ticks times 4 and progress is 25%.
        /// </summary>
        public CourtActsEstimate(int procedureNum)
        {
            ProcedureCount = procedureNum;
            StageTimer = new DataTransferStageTimer(DefaultStageTicks);
            StageMessages = new string[] {
                    CompleteMsg,
                    ActsUpdatingErrorMsg
                };

            StopTimer();
            UpdateProgress();
        }

        /// <summary>
        /// Оценка прогресса по сообщению об обновлении судебных актов
        /// </summary>
        /// <param name="message">Сообщение об обновлении судебных актов</param>
        public void EstimateProgress(string message)
        {
            if (message.Contains(ActsUpdating))
            {
                var processedProcedureNumberStr = message.Substring(0, message.IndexOf(")"));
                // If the prefix is not a number, TryParse sets the count to 0.
                int.TryParse(processedProcedureNumberStr, out CompletedCount);
                StartTimer();

                return;
            }
            else if (StageMessages.Any(x => message.Contains(x)))
            {
                StopTimer();
                UpdateProgress();
            }
        }
    }
}
