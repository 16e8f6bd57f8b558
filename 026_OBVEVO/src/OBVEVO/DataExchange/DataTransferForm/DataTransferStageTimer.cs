/*
 * Times repeated stages with one Stopwatch and keeps the elapsed ticks of the latest 30 in a
 * queue, optionally seeded with a default, so callers bracket each stage with Start and Stop and
 * read the mean.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace OBVEVO.DataExchange.DataTransferForm
{
    /// <summary>
    /// Замер длительности этапов передачи данных
    /// </summary>
    public class DataTransferStageTimer
    {
        private const int MaxSamples = 30;

        private Stopwatch stopwatch = new Stopwatch();

        private Queue<long> stageTimes = new Queue<long>();

        public DataTransferStageTimer()
        {
        }

        public DataTransferStageTimer(long defaultTime)
        {
            stageTimes.Enqueue(defaultTime);
        }

        public void Start()
        {
            stopwatch.Start();
        }

        public void Stop()
        {
            if (stopwatch.IsRunning)
            {
                stopwatch.Stop();
                // A sample is recorded only if the stopwatch was running.
                stageTimes.Enqueue(stopwatch.ElapsedTicks);
                if (stageTimes.Count > MaxSamples)
                    stageTimes.Dequeue();
            }
            stopwatch.Reset();
        }

        /// <summary>
        /// Среднее время этапа
        /// </summary>
        public long GetAverageTime()
        {
            // Needs at least one sample, since Average throws on an empty queue.
            return (long)stageTimes.Average();
        }
    }
}
