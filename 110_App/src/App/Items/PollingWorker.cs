/*
 * Runs one background thread per worker that watches a source value and streams items derived from
 * it to a subscriber. The first Receive starts the thread, whose loop checks the source at most
 * every 500 ms. On a new version it copies the value in and has the event sink enumerate it, then
 * passes one item per later pass, with the worker's version, to the subscriber. Dispose stops the
 * loop and disposes the sink.
 */
using App.Commit;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;
using App.Search;
using App.Adapters;
using App.Quarters;

namespace App.Items
{
    public class PollingWorker : VersionedValue, IEntityReceiver, IChangeNotifier, IOfficeEventSource, ValueSpec, IRankedEntity, IValueStore, IDisposable, IOwnedItem
    {
        private bool stopped;

        private Thread thread;

        private IRowEnumerator eventSink;

        private Action<int, object> subscriber;

        public event EventHandler Finished;

        private IRankedEntity source;

        private const int ThrottleInterval = 500;

        private DateTime? lastCheck;

        private WorkerStatus status;

        public IRowEnumerator GetEventSink()
        {
            return eventSink;
        }

        public void SetEventSink(IRowEnumerator sink)
        {
            eventSink = sink;
        }

        /// <summary>
        /// Hides the inherited Value(), so the stored value is reached only through a
        /// VersionedValue cast, as Run does.
        /// </summary>
        public new Action<int, object> Value()
        {
            return subscriber;
        }

        public void Subscribe(Action<int, object> handler)
        {
            subscriber = handler;
        }

        public void Receive(IRankedEntity entity)
        {
            source = entity;
            // Only the first call starts a thread; later calls just swap the source, which the
            // next check picks up.
            if (thread == null)
            {
                thread = new Thread(Run);
                thread.Priority = ThreadPriority.BelowNormal;
                thread.Start();
            }
        }

        public PollingWorker()
        {
            Status(WorkerStatus.Idle);
        }

        public PollingWorker(IRowEnumerator sink)
        {
            SetEventSink(sink);
            Status(WorkerStatus.Idle);
        }

        private bool CheckForChange()
        {
            // The first call stamps the clock and so always reports Throttled. For example, checks
            // at 0 ms and 300 ms are throttled, and one at 600 ms compares versions and restamps.
            if (!lastCheck.HasValue)
            {
                lastCheck = DateTime.Now;
            }

            DateTime now = DateTime.Now;
            if ((now - lastCheck.Value).TotalMilliseconds < 500.0)
            {
                Status(WorkerStatus.Throttled);
                return false;
            }

            lastCheck = now;

            // Precedes copies the source's value and version in when they differ, so each version
            // is reported once.
            if (source.Precedes(this))
            {
                Status(WorkerStatus.Changed);
                return true;
            }
            return false;
        }

        private void Run()
        {
            using (EnumeratorHolder holder = new EnumeratorHolder())
            {
                while (!stopped)
                {
                    if (CheckForChange())
                    {
                        // A change drops any unfinished enumeration, so reading restarts on the
                        // new value.
                        holder.Dispose();
                        IEnumerable enumerable = GetEventSink().Enumerate(((VersionedValue)this).Value());
                        Status(WorkerStatus.Loaded);
                        holder.Load(enumerable);
                        continue;
                    }

                    if (holder.IsExhausted())
                    {
                        continue;
                    }

                    Status(WorkerStatus.Reading);
                    object obj = holder.Next();
                    // Null means the holder ran out and cleared itself, so later passes see
                    // IsExhausted until the next change. A null item in the sequence ends reading
                    // the same way.
                    if (obj == null)
                    {
                        Status(WorkerStatus.Completed);
                        if (Finished != null)
                        {
                            Finished(this, null);
                        }

                        continue;
                    }
                    Status(WorkerStatus.Processing);
                    if (Value() != null)
                    {
                        Value()(this.GetRank(), obj);
                        if (Finished != null)
                        {
                            Finished(this, null);
                        }
                    }
                }
            }
        }

        public void Dispose()
        {
            // The loop reads the flag only at its next test, so the thread ends after its current
            // pass.
            stopped = true;
            GetEventSink().Dispose();
        }

        public WorkerStatus Status()
        {
            return status;
        }

        public void Status(WorkerStatus value)
        {
            status = value;
        }
    }
}
