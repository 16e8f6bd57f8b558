/*
 * Counts task-creation rounds. Each exact match of the creating message increments CompletedCount
 * and starts the stage timer. Either a no-announcements or a tasks-added message stops the timer
 * and updates the remaining time and percent.
 */
using System;
using System.Linq;
using OBVEVO.DataExchange.DataTransferForm;

namespace ProgressReporting
{
    internal class TaskCreationEstimate : ProgressEstimateBase, IProgressEstimate
    {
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

        private const string CreatingTasks = "Добавляем задачи в разделе \"Планирование\" по объявлениям ЕФРСБ";

        private const string TasksNotCreatedMsg = "..нет объявлений ЕФРСБ для создания задач.";

        private const string TasksSuccessfullyAdded = "..задачи успешно добавлены в раздел планирование.";

        private const long priceEfrsb_ = 2000000L;

        public TaskCreationEstimate(int proceduresNum)
        {
            ProcedureCount = proceduresNum;
            StageMessages = new string[] {
                    TasksNotCreatedMsg,
                    TasksSuccessfullyAdded
                };

            // Starting at 0 gives an initial remaining time of the default ticks times N + 1, and
            // 0% progress.
            CompletedCount = 0;
            StageTimer = new DataTransferStageTimer(priceEfrsb_);
            StopTimer();
            UpdateProgress();
        }

        /// <summary>
        /// Оценка прогресса по сообщению о ходе создания задач
        /// </summary>
        /// <param name="message">Сообщение о ходе создания задач</param>
        public void EstimateProgress(string message)
        {
            // Here the count comes from counting messages rather than parsing them, so a repeated
            // message counts twice.
            if (message == CreatingTasks)
            {
                ++CompletedCount;
                StartTimer();
            }
            else if (StageMessages.Any(x => message.Contains(x)))
            {
                // Example with 3 procedures: after the first round ends, 3 - 1 + 1 = 3 averages
                // remain and progress is 33%.
                StopTimer();
                UpdateProgress();
            }
        }
    }
}
