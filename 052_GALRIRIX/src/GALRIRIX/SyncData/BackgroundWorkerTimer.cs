/*
 * Wraps BackgroundWorker with a one-second timer that, while work runs, refreshes elapsed time and
 * an estimated remaining time from the last reported percentage, then raises EventTimerTick. The
 * constructor subscribes to DoWork before any caller can, so that handler runs first: it records
 * the start time and starts the timer. RunWorkerCompleted and Dispose stop the timer.
 */
using System;
using System.ComponentModel;
using System.Threading;
using System.Timers;

namespace GALRIRIX.SyncData
{
    public class BackgroundWorkerTimer : BackgroundWorker
    {
        public DateTime StartTime { get; protected set; }

        public TimeSpan TimePassed { get; protected set; }

        public TimeSpan TimeLeft { get; protected set; }

        public int Progress { get; protected set; }

        public bool Suspend { get; set; }

        public event DelegateTimerTick EventTimerTick;

        private System.Timers.Timer _Timer;

        public delegate void DelegateTimerTick();

        public BackgroundWorkerTimer()
            : base()
        {
            this.DoWork += new DoWorkEventHandler(this.BackgroundWorkerTimerBase_DoWork);
            this.RunWorkerCompleted += new RunWorkerCompletedEventHandler(this.BackgroundWorkerTimerBase_RunWorkerCompleted);
            this.ProgressChanged += new ProgressChangedEventHandler(this.BackgroundWorkerSync_ProgressChanged);
        }

        /// <summary>
        /// Blocks the calling thread, polling every 200 ms, while Suspend is true, then returns
        /// CancellationPending; work loops read it both to pause and to stop.
        /// </summary>
        public bool SuspendCancellationPending
        {
            get
            {
                while (this.Suspend)
                    Thread.Sleep(200);
                return this.CancellationPending;
            }
        }

        private void BackgroundWorkerTimerBase_DoWork(object sender, DoWorkEventArgs e)
        {
            this.StartTime = DateTime.Now;
            this._Stop(this._Timer);
			
            this._Timer = new System.Timers.Timer(1000);
            this._Timer.Elapsed += this._Timer_Elapsed;
            this._Timer.Start();
        }

        private void BackgroundWorkerTimerBase_RunWorkerCompleted(Object sender, RunWorkerCompletedEventArgs e)
        {
            this._Stop(this._Timer);
			
        }

        private void BackgroundWorkerSync_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Progress changes only here, so TimeLeft always reflects the last percentage reported
            // through ReportProgress.
            this.Progress = e.ProgressPercentage;
        }

        private void _Timer_Elapsed(object sender, ElapsedEventArgs e)
        {
            this.TimePassed = DateTime.Now - this.StartTime;

            // Remaining time scales elapsed time by the unfinished share. For example, 30 s
            // elapsed at 25% gives 30 × (100/25 − 1) = 90 s. With no progress yet, the estimate is
            // 0.
            double secLeft = (this.Progress > 0) ? (this.TimePassed.TotalSeconds * (100.0 / this.Progress - 1.0)) : 0.0;
            this.TimeLeft = new TimeSpan(0, 0, (int)secLeft);

            this._TimerTick();
        }

        void _TimerTick()
        {
            if (this.EventTimerTick != null && !this.CancellationPending)
                this.EventTimerTick();
        }

        /// <summary>
        /// Maps current out of count onto the min–max band of the overall percentage. For example,
        /// count 10, current 4, min 20 and max 60 give 40% of the 40-point band, so 20 + 16 = 36 is
        /// reported. count must be nonzero, and the base call throws unless WorkerReportsProgress
        /// is true.
        /// </summary>
        public void ReportProgress(int count, int current, int min, int max)
        {
            double progress = (double)current / count * 100;

            int diff = max - min;
            progress = min + progress * diff / 100;

            base.ReportProgress((int)progress, null);
        }

        protected override void Dispose(bool disposing)
        {
            this._Stop(this._Timer);
            base.Dispose(disposing);
        }

        void _Stop(System.Timers.Timer timer)
        {
            this.TimeLeft = new TimeSpan();
            if (timer != null)
            {
                timer.Stop();
                timer.Dispose();
                timer = null;
            }
        }
    }
}
