/*
 * Coordinates a work thread and an optional secondary thread around a shared ProgressState. Fail
 * records an exception, sets Style to Level1, requests the secondary thread and interrupts the
 * work thread. ReadLastSequence clears that state and starts the threads, and PrepareForm asks the
 * user whether to run the secondary thread. WorkThread must be set before ReadLastSequence or Fail
 * runs, since both use it without a null check.
 */
using System;
using System.Windows.Forms;
using Xceed.Grid;
using App.Grid;
using App.Resources;

namespace App.Core2
{
    public class ReportWorker
    {
        public ProgressState Progress;
        /// <summary>
        /// Volatile, so a write made by Fail on one thread is seen by readers on another.
        /// </summary>
        protected volatile Exception Failure;
        protected System.Threading.Thread WorkThread;
        protected System.Threading.Thread SecondaryThread;
        protected bool UseSecondary;

        private log4net.ILog log;

        public ReportWorker()
        {
            this.Progress = new ProgressState();
            this.UseSecondary = false;
            log = log4net.LogManager.GetLogger(typeof(ReportWorker));
        }

        protected void ReadLastSequence()
        {
            this.Failure = null;
            this.UseSecondary = false;
            // Thread.Start throws ThreadStateException on a thread that was already started, so
            // this can run only once per thread object.
            this.WorkThread.Start();
            if (this.GetProcessedCount() != null) {
                this.log.Error(this.GetProcessedCount().Message, this.GetProcessedCount());
            }
            if (this.UseSecondary && this.SecondaryThread != null) {
                this.SecondaryThread.Start();
            }
            this.Progress.Style = Priority.Level0;
        }

        public virtual void PrepareForm(Form form)
        {
            // The worker is suspended while the modal question is open and resumed afterwards, but
            // only if it was alive.
            bool running = this.WorkThread != null && this.WorkThread.IsAlive;
            if (running) {
                this.WorkThread.Suspend();
            }
            this.UseSecondary = MessageDialogs.AskYesNo(form, StringTable.MW());
            if (running) {
                this.WorkThread.Resume();
            }
            // The Unstarted check keeps the secondary thread from being started twice, which would
            // throw.
            if (this.UseSecondary && this.SecondaryThread != null
                && (this.SecondaryThread.ThreadState & System.Threading.ThreadState.Unstarted) != 0) {
                this.SecondaryThread.Start();
            }
        }

        protected void Fail(Exception error)
        {
            this.Failure = error;
            this.UseSecondary = true;
            this.Progress.Style = Priority.Level1;
            this.WorkThread.Interrupt();
        }

        public Exception GetProcessedCount()
        {
            return this.Failure;
        }
    }
}
