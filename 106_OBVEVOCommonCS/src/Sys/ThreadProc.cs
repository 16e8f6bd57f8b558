/*
 * Base for work run on a separate thread with cancel and error reporting. Subclasses assign
 * CurrentThread and optionally CancelThread, then call Start. ProcArgs carries state and progress
 * to listeners. ErrorThread records an exception, marks the run cancelled and interrupts the
 * worker, and Cancel pauses the worker while it asks the user.
 */
using System;
using log4net;
using System.Threading;

namespace OBVEVO.Common.CS.Sys
{
    public class ThreadProc
    {
        public ThreadProcEventArgs ProcArgs;
        protected volatile Exception _ThreadException = null;
        protected Thread CurrentThread;
        protected Thread CancelThread;
        protected bool ThreadCanceled;

        private ILog log;

        public ThreadProc()
        {
            ProcArgs = new ThreadProcEventArgs();
            this.ThreadCanceled = false;

            log = LogManager.GetLogger(typeof(ThreadProc));
        }

        /// <summary>
        /// CurrentThread must be assigned and never started, since a Thread starts only once.
        /// Thread.Start returns without waiting, so the checks below see only what was set by then.
        /// </summary>
        protected void Start()
        {
            _ThreadException = null;
            this.ThreadCanceled = false;
            // Setting State raises ProcArgs.Change before the worker starts.
            ProcArgs.State = State.StartProcess;
            CurrentThread.Start();
            if(ThreadException != null)
                log.Error(ThreadException.Message, ThreadException);
            if (this.ThreadCanceled && this.CancelThread != null)
                CancelThread.Start();
        }

        public virtual void Cancel(System.Windows.Forms.Form form)
        {
            bool running = CurrentThread != null && CurrentThread.IsAlive;
            // The worker is paused while the confirmation dialog is open and resumed afterwards,
            // whatever the answer.
            if (running)
                CurrentThread.Suspend();
            this.ThreadCanceled = AlertCS.YesNo(form, "Вы действительно хотите прервать процесс?");
            if (running)
                CurrentThread.Resume();
            // The Unstarted check keeps a second confirmed Cancel from starting the cancel thread
            // again.
            if (this.ThreadCanceled && this.CancelThread != null
                && (CancelThread.ThreadState & ThreadState.Unstarted) != 0)
                CancelThread.Start();
        }

        protected void ErrorThread(Exception ex)
        {
            this._ThreadException = ex;
            this.ThreadCanceled = true;
            ProcArgs.State = State.ErrorProcess;
            // The worker receives ThreadInterruptedException when it next blocks in a wait, sleep
            // or join, or at once if it is already blocked.
            this.CurrentThread.Interrupt();
        }

        public Exception ThreadException
        {
            get{return this._ThreadException;}
        }
    }
}
