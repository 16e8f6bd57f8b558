/*
 * Spreads a changing search condition to searchers and reports results as portions tagged with the
 * condition's revision. Request stores the condition and bumps a revision on each change; a
 * listener calls TryToCopyToIfNewer to pull the condition when revisions differ.
 * SynchronousSearcherDispatcher searches on the setting thread, while AsynchronousDispatcher hands
 * itself to SearchThreads, which makes each SearchThread listen to it. Each SearchThread runs a
 * background loop that polls the dispatcher at most every 500 ms, restarts its search on a new
 * revision and passes portions one by one to OnFindPortion.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;
using OBVEVO.SharpUtils.Actions;

namespace OBVEVO.SharpUtils.AsyncSearch
{
    public class Request : IRevisionedRequest
    {
        public int m_Revision = 0;
        public int Revision
        {
            get
            {
                lock (this)
                {
                    return m_Revision;
                }
            }
        }

        public object m_Conditions;
        public virtual object Conditions
        {
            get
            {
                lock (this)
                {
                    return m_Conditions;
                }
            }
            set
            {
                lock (this)
                {
                    m_Conditions = value;
                    m_Revision++;
                }
            }
        }

        /// <summary>
        /// Copies revision and condition into arequest when its revision differs from this one, in
        /// either direction, and reports whether it copied. arequest must be a Request or the cast
        /// throws; the lock on this is taken before the lock on the target.
        /// </summary>
        public bool TryToCopyToIfNewer(IRevisionedRequest arequest)
        {
            var request = (Request) arequest;
            lock (this)
            {
                if (m_Revision == request.Revision)
                {
                    return false;
                }
                else
                {
                    lock (request)
                    {
                        request.m_Revision = this.m_Revision;
                        request.m_Conditions = this.m_Conditions;
                    } 
                    return true;
                }
            }
        }
    }

    public class SynchronousSearcherDispatcher : Request, ISearcherDispatcher
    {
        Action<int, object> _action;
        ISearcher _searcher;

        public Action<int, object>
            OnFindPortion
        {
            get { return _action; }
            set { _action = value; }
        }

        public ISearcher Searcher
        {
            get { return _searcher; }
            set { _searcher = value; }
        }

        /// <summary>
        /// Setting the condition runs the search at once on the calling thread and delivers every
        /// portion before the setter returns; Searcher and OnFindPortion must be set first.
        /// </summary>
        public override object Conditions
        {
            set
            {
                base.Conditions = value;

                foreach (var portion in Searcher.Find(value))
                {
                    OnFindPortion(Revision, portion);
                }
            }
        }
    }

    public class AsynchronousDispatcher : Request, IRevisionedRequestDispatcher, IDisposable
    {
        /// <summary>
        /// Leaves _threads unset; Init must run before OnFindPortion or Dispose, since both use it.
        /// </summary>
        public AsynchronousDispatcher()
        {
            
        }

        public AsynchronousDispatcher(params SearchThread[] threads)
        {
            Init(threads);
        }
        protected void Init(params SearchThread[] threads)
        {
            Init(new SearchThreads(threads));
        }

        /// <summary>
        /// Registering this dispatcher starts every thread's loop; nothing is searched until
        /// Conditions is set, because both sides start at revision 0.
        /// </summary>
        protected void Init(SearchThreads threads)
        {
            _threads = threads;
            _threads.RequestToListenTo = this;
        }
        SearchThreads _threads;

        public Action<int, object>
            OnFindPortion
        {
            set {_threads.OnFindPortion = value; }
        }

        public void Dispose()
        {
            _threads.Dispose();
        }
    }

    public class SearchThread : Request, IRevisionedDispatcher, ISearcherDispatcher, IState, IDisposable
    {
        /// <summary>
        /// Set by Dispose; the loop checks it once per iteration.
        /// </summary>
        bool To_Exit;
        Thread _thread;

        ISearcher _searcher;
        public ISearcher
            Searcher
        {
            get { return _searcher; }
            set { _searcher = value; }
        }

        Action<int, object> _action;
        public Action<int, object>
            OnFindPortion
        {
            get { return _action; }
            set { _action = value; }
        }

        EventHandler _end;
        public event EventHandler EndSearchEvent
        {
            add { _end += value; }
            remove { _end -= value; }
        }

        IRevisionedRequest _request;
        public IRevisionedRequest
            RequestToListenTo
        {
            set
            {
                _request = value;
                // Only the first assignment creates and starts the thread; later ones only replace
                // the request it polls.
                if (_thread == null)
                {
                    _thread = new Thread(_DoWork);
                    _thread.Priority = ThreadPriority.BelowNormal;
                    _thread.Start();
                }
            }
        }
        public SearchThread()
        {
            State = State.Start;
        }

        public SearchThread(ISearcher searcher)
        {
            Searcher = searcher;
            State = State.Start;
        }

        private const int MinimalDelayBetweenRequestCheckingInMilliseconds = 500;
        DateTime? _whenPreviousRequestCheckingC;

        /// <summary>
        /// Throttles polling: the first call only stamps the time, and a check is made only once
        /// 500 ms have passed since the last stamp. Example: calls at 0, 300 and 520 ms return
        /// false, false, then the copy result at 520 ms. On a new revision the condition is copied
        /// into this thread.
        /// </summary>
        bool _IsNewRequestArrived()
        {
            if (!_whenPreviousRequestCheckingC.HasValue)
            {
                _whenPreviousRequestCheckingC = DateTime.Now;
            }
            var now = DateTime.Now;
            var delay = (now - _whenPreviousRequestCheckingC.Value).TotalMilliseconds;
            if (delay < MinimalDelayBetweenRequestCheckingInMilliseconds)
            {
                State = State.Wait;
                return false;
            }
            else
            {
                _whenPreviousRequestCheckingC = now;
                var result = _request.TryToCopyToIfNewer(this);
                if (result)
                {
                    State = State.Started;
                }
                return result;
            }
        }
        void _DoWork()
        {
            // The portion holder is disposed when the loop exits after Dispose sets To_Exit.
            using (var searcher = new PortionsEnumerator())
            {
                while (!To_Exit)
                {
                    if (_IsNewRequestArrived())
                    {
                        // A new revision drops the unread portions of the old search before the
                        // new one starts.
                        searcher.Dispose();
                        var enumerable = Searcher.Find(Conditions);
                        State = State.GotResult;
                        searcher.Set(enumerable);
                        continue;
                    }
                    // With no sequence left, the loop only polls for a new request.
                    if (searcher.IsEnded()) continue;
                    State = State.NextPortion;
                    var portion = searcher.TryToGetNextPortion();
                    // Null ends the search: State becomes Done and EndSearchEvent is raised.
                    if (portion == null)
                    {
                        State = State.Done;

                        if(_end != null)
                        {
                            _end(this, null);
                        }
                        continue;
                    }
                    else
                    {
                        State = State.OnPortion;
                    }
                    if (OnFindPortion != null)
                    {
                        // Portions carry this thread's revision, so the receiver can tell which
                        // condition they belong to; EndSearchEvent is also raised after each
                        // delivered portion.
                        OnFindPortion(this.Revision, portion);
                        if (_end != null)
                        {
                            _end(this, null);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// The thread is not joined; it stops at its next loop check.
        /// </summary>
        public void Dispose()
        {
            To_Exit = true;
            Searcher.Dispose();
        }

        public State
            State { get; set; }
    }

    /// <summary>
    /// Forwards the request, the portion callback and Dispose to every thread in the sequence given
    /// at construction.
    /// </summary>
    public class SearchThreads :  IRevisionedDispatcher
    {
        IEnumerable<SearchThread> _threads;
        public SearchThreads(IEnumerable<SearchThread> threads)
        {
            this._threads = threads;
        }
        public IRevisionedRequest RequestToListenTo
        {
            set
            {
                foreach (var thread in _threads)
                {
                    thread.RequestToListenTo = value;
                }
            }
        }
        public void Dispose()
        {
            foreach (var thread in _threads)
            {
                thread.Dispose();
            }
        }
        public Action<int, object> OnFindPortion
        {
            set
            {
                foreach (var thread in _threads)
                {
                    thread.OnFindPortion = value;
                }
            }
        }
    }
}
