/*
 * Times repeated steps and turns those timings into a percentage and a remaining-time estimate for
 * a long-running stage. ThroughputMeter keeps recent step durations in stopwatch ticks, optionally
 * seeded with one value from its constructor, and averages them. ProgressTaskBase holds the shared
 * counters. A subclass sets totalCount, throughput and completedCount, calls StartMeasuring when a
 * step begins, and calls UpdateRemainingEstimate and then UpdatePercent when it ends. The estimate
 * is the average duration multiplied by the steps still left.
 */
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace App.CreditorDemands
{
    public  class ThroughputMeter
    {
        Stopwatch stopWatch = new Stopwatch();
         /// <summary>
         /// Holds recent durations. A constructor seed counts as one sample until thirty newer
         /// samples push it out.
         /// </summary>
         Queue<long> _queue = new Queue<long>();
        public ThroughputMeter() {
        }
        public ThroughputMeter(long time) {
            _queue.Enqueue(time);
        }

        public void Start()
        {
            stopWatch.Start();
        }
        public void Stop()
        {
            // A Stop without a prior Start records nothing but still resets, so an unmatched call
            // leaves the samples unchanged.
            if (stopWatch.IsRunning == true)
            {
                stopWatch.Stop();
                _queue.Enqueue(stopWatch.ElapsedTicks);
                if (_queue.Count > 30)
                {
                    _queue.Dequeue();
                }
            }
            stopWatch.Reset();
          
        }
        public long AverageTicks()
        {
            // Truncates the mean of the stored samples to long. An empty queue, which is possible
            // only with the parameterless constructor, makes Enumerable.Average throw
            // InvalidOperationException.
            return (long)_queue.Average();
        }
    }//ThroughputMeter

    /// <summary>
    /// Общая логика расчета прогресса и оставшегося времени этапа
    /// </summary>
    internal abstract class ProgressTaskBase
    {
        protected int totalCount;
        protected string[] messageKeys;
        protected ThroughputMeter throughput;
        protected int percentDone;
        protected long remainingTicks;
        /// <summary>
        /// Starts at 1 unless a subclass overwrites it, either directly or from a count parsed out
        /// of a log line.
        /// </summary>
        protected int completedCount = 1;

        /// <summary>
        /// Each kind of update has its own lock, so starts, estimates and percent updates exclude
        /// only calls of the same kind.
        /// </summary>
        private readonly object startLock = new object();
        private readonly object estimateLock = new object();
        private readonly object percentLock = new object();

        protected ProgressTaskBase()
        {
        }

        protected virtual int ComputePercent()
        {
            int total = totalCount;
            if (total == 0)
            {
                return 100;
            }
            // Example: 3 of 8 done gives 37.5, which is truncated to 37. A count above the total
            // is clamped to 100.
            double percent = (double)completedCount / (double)total * 100d;
            if (percent > 100d)
            {
                percent = 100d;
            }
            return (int)percent;
        }

        protected virtual void StartMeasuring()
        {
            lock (startLock)
            {
                throughput.Start();
            }
        }

        protected virtual void UpdateRemainingEstimate()
        {
            lock (estimateLock)
            {
                throughput.Stop();
                int total = totalCount;
                if (total == 0)
                {
                    remainingTicks = 0L;
                    return;
                }
                // The +1 counts the current step as still pending. With an average of 200 ticks, a
                // total of 10 and completedCount 4, the estimate is 200 * 7 = 1400 ticks.
                long estimated = throughput.AverageTicks() * (total - completedCount + 1);
                remainingTicks = estimated;
            }
        }

        protected virtual void UpdatePercent()
        {
            lock (percentLock)
            {
                int percent = this.ComputePercent();
                percentDone = percent;
            }
        }
    }//ProgressTaskBase
}
