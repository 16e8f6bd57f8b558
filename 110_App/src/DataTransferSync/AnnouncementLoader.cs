/*
 * Tracks a stage that runs one step at a time, driven by log lines passed to Increment. A line
 * containing one StringTable marker starts timing a step. A line exactly equal to another marker
 * closes that step, refreshes the estimate and percent, and then advances completedCount.
 */
using App.CreditorDemands;
using App.Resources;
using System;
using System.Collections.Concurrent;
using System.Linq;

namespace DataTransferSync
{
    class AnnouncementLoader : ProgressTaskBase, ICounter
    {
        private const string LoadingAnnouncementsMessage = "Загрузка и сохранение объявлений ЕФСРБ по должникам (количество должников";
        private const string AnnouncementsLoadedMessage = "..Загрузка объявлений ЕФРСБ по должникам успешно завершена.";

        private const long _totalMilliseconds = 5000000L;

        public int Count() { return percentDone; }
        protected void SetPercent(int value) { percentDone = value; }
        public long LongCount() { return remainingTicks; }
        protected void SetRemainingTicks(long value) { remainingTicks = value; }

        public AnnouncementLoader(int TotalNumberOfSteps)
        {
            totalCount = TotalNumberOfSteps;       

            // Seeds the meter with one sample, so AverageTicks has a value before any step is
            // timed.
            throughput = new ThroughputMeter(_totalMilliseconds);
            completedCount = 0;

            // With completedCount 0, the first estimate is the seed multiplied by totalCount + 1.
            this.UpdateRemainingEstimate();
            this.UpdatePercent();
        }

        /// <summary>
        /// Получаем строки из лога для расчета прогресса
        /// </summary>
        public void Increment(string step)
        {
            if (step.Contains( StringTable.cvz()))
            {            
                StartMeasuring();
                return;
            }

            if (step == StringTable.DU())
            {
                this.UpdateRemainingEstimate();
                this.UpdatePercent();
                // The count is incremented after the update, so each estimate and percent reflect
                // the count from before the step that just finished.
                completedCount += 1;
            }
        }
    }
}
