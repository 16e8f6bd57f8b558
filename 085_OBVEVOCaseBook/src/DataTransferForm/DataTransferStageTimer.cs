/*
 * Keeps a rolling average of timed runs: Start runs a Stopwatch, Stop queues its elapsed ticks and
 * resets it, and GetAverageTime averages whatever the queue holds.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace OBVEVO.CaseBook.DataTransferForm
{
    public class DataTransferStageTimer
    {
        private Stopwatch stopwatch = new Stopwatch();
        private Queue<long> elapsedTimes = new Queue<long>();

        public DataTransferStageTimer()
        {
        }

        /// <summary>
        /// The seed counts as a sample, so an average exists before any run; it leaves the queue on
        /// the 30th recorded run.
        /// </summary>
        public DataTransferStageTimer(long defaultTime)
        {
            elapsedTimes.Enqueue(defaultTime);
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
                elapsedTimes.Enqueue(stopwatch.ElapsedTicks);
                if (elapsedTimes.Count > 30)
                    elapsedTimes.Dequeue();
            }
            stopwatch.Reset();
        }

        public long GetAverageTime()
        {
            return (long)elapsedTimes.Average();
        }
    }
}
