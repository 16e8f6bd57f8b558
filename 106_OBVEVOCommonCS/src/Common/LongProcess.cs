/*
 * Base for a long-running job whose Do implementation reports progress through ProgressEvent and
 * learns from the answer whether a listener asked it to stop. Each Process* method fills one
 * reused argument object per event kind, clamps the current item to the count and raises the
 * event. The _DoStop variants then count a step, force a garbage collection every
 * m_CollectGarbageOnEachStepNumber steps with a warning before and after it, and honour the m_Stop
 * and m_Pause flags that a handler set on the arguments. Because the argument objects are fields,
 * a handler that keeps one will see it overwritten by the next report of that kind.
 */
using System;
using System.Collections.Generic;
using System.Threading;

namespace OBVEVO.Common.CS.Common
{
    public abstract class LongProcess : ILongProcess
    {
        /// <summary>
        /// Steps between forced collections. With 1000 the 1000th, 2000th and later counted steps
        /// each trigger one. Zero makes the modulo in ProcessProgressEvent_DoStop throw
        /// DivideByZeroException.
        /// </summary>
        public long m_CollectGarbageOnEachStepNumber = 1000;
        private InfoProgressEventArgs m_prog = new InfoProgressEventArgs();
        private FinishProgressEventArgs m_fin = new FinishProgressEventArgs();
        private ErrorProgressEventArgs m_error = new ErrorProgressEventArgs();
        private WarningProgressEventArgs m_warning = new WarningProgressEventArgs();
        private StartProgressEventArgs m_start = new StartProgressEventArgs();
        private StartStopGC m_StartStopGC = new StartStopGC();
        /// <summary>
        /// Separate arguments for the collection notices, so the arguments of the step being
        /// reported are left untouched.
        /// </summary>
        private WarningProgressEventArgs m_WarningArgsForGC = new WarningProgressEventArgs();
        /// <summary>
        /// Raised once a second while paused. A handler sets m_Pause again to keep waiting, or
        /// m_Stop to end the job.
        /// </summary>
        private ProgressStopPauseEventArgs m_ProgressS = new ProgressStopPauseEventArgs();
        /// <summary>
        /// Counts the calls of ProcessProgressEvent_DoStop, so progress and warning steps share one
        /// sequence for the collection schedule.
        /// </summary>
        public long m_CurrentStepNumber = 0;

        /// <summary>
        /// Message builder whose text reports whether a collection is starting or has ended,
        /// depending on m_Start.
        /// </summary>
        public class StartStopGC : IMessageBuilder
        {
            public bool m_Start = false;

            public StartStopGC()
            {
            }

            public string MessageText
            {
                get
                {
                    if (m_Start)
                        return " @ Сборка мусора ...";
                    else
                        return " @ Сборка мусора завершена.";
                }
            }
        }

        protected LongProcess()
        {
        }

        private ProgressHandler m_eventhandler;
        public event ProgressHandler ProgressEvent
        {
            add
            {
                // Lock-free add: combine with a snapshot and publish only if the field still holds
                // that snapshot. If another thread changed it meanwhile, CompareExchange returns
                // the newer value and the loop retries with it.
                ProgressHandler mp_eventhandler = m_eventhandler;
                ProgressHandler mp_oldeventhandler;
                do
                {
                    mp_oldeventhandler = mp_eventhandler;
                    ProgressHandler mp_neweventhandler = (ProgressHandler)Delegate.Combine(mp_oldeventhandler, value);
                    mp_eventhandler = Interlocked.CompareExchange(ref m_eventhandler, mp_neweventhandler, mp_oldeventhandler);
                }
                while (mp_eventhandler != mp_oldeventhandler);
            }
            remove
            {
                // Same compare-and-swap loop as add, with Delegate.Remove in place of Combine.
                ProgressHandler mp_eventhandler = m_eventhandler;
                ProgressHandler mp_oldeventhandler;
                do
                {
                    mp_oldeventhandler = mp_eventhandler;
                    ProgressHandler mp_neweventhandler = (ProgressHandler)Delegate.Remove(mp_oldeventhandler, value);
                    mp_eventhandler = Interlocked.CompareExchange(ref m_eventhandler, mp_neweventhandler, mp_oldeventhandler);
                }
                while (mp_eventhandler != mp_oldeventhandler);
            }
        }

        public void OnProgress(ProgressStopPauseEventArgs e)
        {
            // Handlers run synchronously on the calling thread. With no subscriber nothing
            // happens.
            if (m_eventhandler != null)
                m_eventhandler(e);
        }

        public bool ProcessProgress_DoStop(long count,long current,IMessageBuilder msgb)
        {
            m_prog.m_CountItems = count;
            // A current item beyond the count is reported as the count, e.g. 120 of 100 becomes
            // 100, so Percent stays at most 100.
            m_prog.m_CurrentItem = (current>count)?count:current;
            m_prog.m_MessageBuilder = msgb;
            OnProgress(m_prog);
            // A true result tells the job to stop.
            return ProcessProgressEvent_DoStop(m_prog);
        }

        public void ProcessProgress_Finish (long count,long current,IMessageBuilder msgb)
        {
            m_fin.m_CountItems = count;
            m_fin.m_CurrentItem = (current > count) ? count : current;
            m_fin.m_MessageBuilder = msgb;
            OnProgress(m_fin);
        }

        public void ProcessProgress_Error(long count, long current, IMessageBuilder msgb)
        {
            m_error.m_CountItems = count;
            m_error.m_CurrentItem = (current > count) ? count : current;
            m_error.m_MessageBuilder = msgb;
            OnProgress(m_error);
        }

        public bool ProcessWarning_DoStop(long count,long current, IMessageBuilder msgb)
        {
            m_warning.m_CountItems = count;
            m_warning.m_CurrentItem = (current > count) ? count : current;
            m_warning.m_MessageBuilder = msgb;
            OnProgress(m_warning);
            return ProcessProgressEvent_DoStop(m_warning);
        }

        public void ProcessProgress_Start(long count, IMessageBuilder msgb)
        {
            m_start.m_CountItems = count;
            // A start report always names item 0.
            m_start.m_CurrentItem = 0;
            m_start.m_MessageBuilder = msgb;
            OnProgress(m_start);
        }

        private void ProcessProgressEvent_Garbage(ProgressEventArgs current)
        {
            m_WarningArgsForGC.m_CountItems = current.m_CountItems;
            m_WarningArgsForGC.m_CurrentItem = current.m_CurrentItem;
            m_WarningArgsForGC.m_MessageBuilder = m_StartStopGC;
            // The same argument object is raised twice, first with the start text and then, after
            // the collection, with the end text.
            m_StartStopGC.m_Start = true;
            OnProgress(m_WarningArgsForGC);
            System.GC.Collect(); 
            m_StartStopGC.m_Start = false;
            OnProgress(m_WarningArgsForGC);
        }

        private bool ProcessProgressEvent_DoStop(ProgressStopPauseEventArgs e)
        {
            // Only ProgressEventArgs advance the step counter and can trigger a collection.
            ProgressEventArgs ep = e as ProgressEventArgs;
            if (ep != null)
            {
                m_CurrentStepNumber++;
                if (m_CurrentStepNumber % m_CollectGarbageOnEachStepNumber == 0)
                {
                    ProcessProgressEvent_Garbage(ep);
                }
            }
            // Stop is checked after any collection for this step.
            if (e.m_Stop)
                return true;
            if (e.m_Pause == true)
            {
                // Each pass sleeps a second, clears m_Pause on m_ProgressS and raises it again;
                // the loop continues only if a handler set m_Pause back to true. m_Stop on
                // m_ProgressS is tested before the raise and is never cleared here, so once set,
                // every later pause ends with true after its first second.
                do
                {
                    System.Threading.Thread.Sleep(1000);
                    m_ProgressS.m_Pause = false;
                    if (m_ProgressS.m_Stop)
                        return true;
                    OnProgress(m_ProgressS);
                }
                while (m_ProgressS.m_Pause == true);
            }
            return false;
        }

        /// <summary>
        /// The job itself; it uses the Process* methods above to report and to check for stop and
        /// pause.
        /// </summary>
        public abstract void Do();
    }
}
