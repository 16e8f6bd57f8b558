/*
 * Tracks a stage from log lines, one timed step at a time. A line containing a StringTable start
 * marker carries the number of steps done as a leading number and starts timing. A line containing
 * any of three end markers stops timing and refreshes the estimate and percent.
 */
using App.CreditorDemands;
using App.Resources;
using System;
using System.Collections.Concurrent;
using System.Linq;

namespace DataTransferSync
{
    class ShowcaseSender : ProgressTaskBase, ICounter
    {
        private const string SendingProcedureMessage = "Передаём данные по процедуре";
        private const string SendSucceededMessage = "..Отправка прошла успешно.";
        private const string SendObjectsErrorMessage = "..Ошибка при отправке объектов на витрину данных с целью подготовки к торгам.";

        private const string DatabaseErrorMessage = "..Ошибка при работе с базой данных.";

        private const long _totalMilliseconds = 10000000L;
        public int Count() { return percentDone; }
        protected void SetPercent(int value) { percentDone = value; }
        public long LongCount() { return remainingTicks; }
        protected void SetRemainingTicks(long value) { remainingTicks = value; }

        public ShowcaseSender(int TotalNumberOfSteps)
        {
            messageKeys = new string[] { StringTable.LocalText461(), StringTable.cWA(), StringTable.cWa() };
            throughput = new ThroughputMeter((long)_totalMilliseconds);
            // No initial update runs, so Count and LongCount report 0 until the first end marker.
            // Until then, completedCount keeps the base default of 1.
            totalCount = TotalNumberOfSteps;
        }

        public void Increment(string step)
        {
            if (step.Contains(StringTable.cWB()))
            {
                //извлекаем количество обработанных шагов
                int.TryParse((step.Substring(0, step.IndexOf(StringTable.aB()))), out completedCount);
                StartMeasuring();
                return;
            }

            if (messageKeys.Any(x => step.Contains(x)))
            {             
                UpdateRemainingEstimate();
                this.UpdatePercent();
            }
        }
    }//класс
}
