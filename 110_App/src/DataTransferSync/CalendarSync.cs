/*
 * Reports progress for a two-phase operation as fixed milestones instead of per-item counts.
 * Increment compares whole log lines with StringTable values. Two of these values start the
 * stopwatch. A third sets 50 percent with one average duration left, and a fourth sets 100 percent
 * with nothing left. The remaining time is the meter's average ticks multiplied by the number of
 * phases still outstanding.
 */
using App.CreditorDemands;
using App.Resources;

namespace DataTransferSync
{
    class CalendarSync : ICounter
    {
        private const string LoadingEventsMessage = "Загружаем события из Google календаря..";
        private const string EventsLoadedMessage = "..закончили загрузку событий из Google календаря";
        private const string SendingEventsMessage = "Отправляем события в Google календарь..";
        private const string EventsSentMessage = "..закончили отправку событий в Google календарь";

        private int _progress = 0;
        private long _finalMilliseconds = 0L;
        /// <summary>
        /// This value is enqueued into the meter as its first sample, so early estimates are
        /// multiples of it.
        /// </summary>
        private long _totalMilliseconds = 410000000L;
        private object _objUpdateProgress = new object();
        private object _objEstimate = new object();
        private object _objProgress = new object();
        private ThroughputMeter StopWatch = null;

        public int Count() { return _progress; }
        private void SetProgress(int value) { _progress = value; }
        public long LongCount() { return _finalMilliseconds; }
        private void SetFinalMilliseconds(long value) { _finalMilliseconds = value; }

        public CalendarSync()
        {
            StopWatch = new ThroughputMeter(_totalMilliseconds);
            // The meter has not been started yet, so Stop records nothing here. The initial
            // estimate is therefore 2 × 410000000 = 820000000 ticks, for two phases left.
            SetEstimatedMilliseconds(2);
            SetProgressDirectly(0);
        }

        public void Increment(string str)
        {
            // Either phase-start line restarts timing, so each phase is measured separately.
            if (str == StringTable.LocalText379() || str == StringTable.LocalText381())
            {
                //Устанавливаем новое время начала работы расчетного таймера
                StartWatch();
                return;
            }

            if (str == StringTable.LocalText380())
            {
                //Считаем, что процесс на 50 процентов выполнен
                // и до готовности осталось одно среднее время операции.
                SetProgressDirectly(50);
                // This stops the stopwatch started by the phase-start line, adding that phase's
                // duration to the average before it is multiplied by the one remaining phase.
                SetEstimatedMilliseconds(1);
                return;
            }
            if (str == StringTable.LocalText382())
            {
                //Процесс завершился, выставляем прогресс на 100 процентов
                SetProgressDirectly(100);
                // Multiplying by 0 makes the estimate zero, although the final phase's duration is
                // still added to the samples.
                SetEstimatedMilliseconds(0);
                return;
            }
        }

        private void StartWatch()
        {
            lock (_objUpdateProgress)
            {
                StopWatch.Start();
            }
        }
        /// <summary>
        /// The parameter counts the phases still left, not a percentage. This class passes only 2,
        /// 1 or 0.
        /// </summary>
        private void SetEstimatedMilliseconds(int percentage)
        {
            lock (_objEstimate)
            {
                //Расчитываем среднее время выполнения операции
                StopWatch.Stop();
                // Вычисляем оставшееся время выполнения:
                // Среднее_время * кол_оставшихся_операций
                long estimated = StopWatch.AverageTicks() * percentage;
                this.SetFinalMilliseconds(estimated);
            }
        }
        private void SetProgressDirectly(int progress)
        {
            lock (_objProgress)
            {
                SetProgress(progress);
            }
        }
    } //end of class
} //end of namespace
