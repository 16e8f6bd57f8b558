/*
 * Estimates progress of an update stage from log lines. A line containing one StringTable marker
 * carries a leading number that becomes completedCount, and that line also starts timing. A line
 * containing either of two other markers stops timing and refreshes the estimate and percent. The
 * count therefore comes from the log text rather than from counting lines.
 */
using App.CreditorDemands;
using App.Resources;
using System;
using System.Collections.Concurrent;
using System.Linq;

namespace DataTransferSync
{
    class CourtActsUpdater : ProgressTaskBase, ICounter
    {
        private const string UpdatingActsMessage = "Обновляем судебные акты для";
        private const string ActsLoadErrorMessage = "Возникла проблема при загрузке перечня судебных актов";

        private const string ActsUpdatedMessage = "Закончили обновление судебных актов для";

        private const long _totalMilliseconds = 150000000L;

        public int Count() { return percentDone; }
        protected void SetPercent(int value) { percentDone = value; }
        public long LongCount() { return remainingTicks; }
        protected void SetRemainingTicks(long value) { remainingTicks = value; }

        public CourtActsUpdater(int TotalNumberOfSteps)
        {
            totalCount = TotalNumberOfSteps;

            // This class does not set completedCount before the constructor's update, so it keeps
            // the base value of 1. The first estimate is then the seed × totalCount, and the first
            // percent is 100 / totalCount.
            throughput = new ThroughputMeter(_totalMilliseconds);

            messageKeys = new string[] { StringTable.cvY(), StringTable.cvy() };

            this.UpdateRemainingEstimate();
            this.UpdatePercent();
        }

        /// <summary>
        /// Получаем строки из лога для расчета прогресса
        /// </summary>
        public void Increment(string step)
        {
           
            if (step.Contains(StringTable.cvZ()))
            {
                //извлекаем количество судебных актов
                int.TryParse((step.Substring(0,step.IndexOf(StringTable.aB()))),out completedCount);
                StartMeasuring();
                return;
            }

            if (messageKeys.Any(x => step.Contains(x)))
            {
                UpdateRemainingEstimate();
                this.UpdatePercent();
            }
        }
    }
}
