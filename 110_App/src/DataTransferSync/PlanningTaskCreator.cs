/*
 * Tracks a stage that adds planning tasks. Instead of parsing counts from the log, it counts steps
 * itself. An exact StringTable line increments completedCount and starts timing. A line containing
 * either of two markers stops timing and refreshes the estimate and percent.
 */
using App.CreditorDemands;
using App.Resources;
using System;
using System.Collections.Concurrent;
using System.Linq;

namespace DataTransferSync
{
    /// <summary>
    ///Отслеживаем добавление задач в раздел "Планирование" по объявлениям
    /// </summary>
    class PlanningTaskCreator : ProgressTaskBase, ICounter
    {
        private const string AddingTasksMessage = "Добавляем задачи в разделе \"Планирование\" по объявлениям ЕФРСБ";
        private const string NoAnnouncementsMessage = "..нет объявлений ЕФРСБ для создания задач.";
        private const string TasksAddedMessage = "..задачи успешно добавлены в раздел планирование.";

        private const long _totalMilliseconds = 2000000L;

        public PlanningTaskCreator(int TotalNumberOfSteps)
        {
            totalCount = TotalNumberOfSteps;

            messageKeys = new string[] { StringTable.LocalText361(), StringTable.LocalText360() };

            // Starting at 0 makes the initial estimate the seed × (totalCount + 1) and the initial
            // percent 0.
            completedCount = 0;

            throughput = new ThroughputMeter((long)_totalMilliseconds);

            UpdateRemainingEstimate();

            this.UpdatePercent();
        }

        public int Count() { return percentDone; }

        protected void SetPercent(int value) { percentDone = value; }

        public long LongCount() { return remainingTicks; }

        protected void SetRemainingTicks(long value) { remainingTicks = value; }

        public void Increment(string step)
        {
            if (step == StringTable.LocalText357())
            {
                // The count is incremented before timing starts, so when step n ends the estimate
                // covers totalCount - n + 1 steps. For example, n = 3 of 5 gives 3.
                this.completedCount += 1;
                this.StartMeasuring();
                return;

            }

            // Partial matches count, so any line containing either marker closes the step that is
            // being timed.
            if (messageKeys.Any(x => step.Contains(x)))
            {
                this.UpdateRemainingEstimate();
                this.UpdatePercent();

            }
        }
    }//класс
}
