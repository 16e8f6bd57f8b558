/*
 * Base for delayed asynchronous searches. Search waits a fixed delay, runs the subclass's
 * StartSearch and reports through OnComplete, keeping the last successful results in
 * CurrentResults. One CancellationTokenSource is shared by Search, Cancel and Dispose, and it is
 * replaced on every Search call.
 */
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace GARTARO.Data.CS.DebtorWorkers.Search
{
    public abstract class BaseSearcher<TSearchParams, TResult, TCompleteResultArgs> : IAsyncSearcher<TSearchParams>
        where TCompleteResultArgs : class, ISearchResult<TResult>, new()
    {
        protected CancellationTokenSource _canceller = new CancellationTokenSource();
        /// <summary>
        /// The delay in milliseconds before a search begins; calling Cancel during it stops the
        /// search from starting.
        /// </summary>
        protected int _rateLimit = 600;

        public delegate void CompleteHandler(object sender, TCompleteResultArgs res);

        public delegate void ClearHandler(object sender);

        public event CompleteHandler OnComplete;
        public event ClearHandler OnClear;

        private IReadOnlyList<object> _currentResults;

        /// <summary>
        /// Never null, because an empty list is created on first read; it is replaced only after a
        /// successful search.
        /// </summary>
        public IReadOnlyList<object> CurrentResults
        {
            get
            {
                if (_currentResults == null)
                {
                    _currentResults = new List<object>();
                }

                return _currentResults;
            }
            private set
            {
                _currentResults = value;
            }
        }

        public abstract Task<IEnumerable<TResult>> StartSearch(TSearchParams searchParams);

        public virtual void Dispose()
        {
            _canceller.Dispose();
        }

        /// <summary>
        /// The sleep itself is not interrupted; the token is read once afterwards. The continuation
        /// runs on a pool thread, so OnComplete handlers must marshal to the UI themselves. On a
        /// fault or cancellation, handlers still receive fresh args from new() with IsDone and
        /// Results unassigned, and CurrentResults keeps its old value. ToList enumerates the
        /// results here, which is when lazy searches actually run.
        /// </summary>
        public void Search(TSearchParams searchParams)
        {
            _canceller = new CancellationTokenSource();
            var cToken = _canceller.Token;
            Task.Run(() =>
             {
                 Thread.Sleep(_rateLimit);
                 if (!cToken.IsCancellationRequested)
                 {
                     StartSearch(searchParams).ContinueWith(t =>
                     {
                         if (t.IsCompleted && OnComplete != null)
                         {
                             TCompleteResultArgs completeRes = new TCompleteResultArgs();
                             if (!t.IsFaulted && !t.IsCanceled)
                             {
                                 var results = t.Result;
                                 completeRes.IsDone = true;
                                 completeRes.Results = results;
                                 CurrentResults = results.Cast<object>().ToList();
                             }

                             OnComplete?.Invoke(this, completeRes);
                         }
                     });
                 }
             }, cToken);
        }

        /// <summary>
        /// Affects only the source created by the latest Search call.
        /// </summary>
        public void Cancel()
        {
            _canceller.Cancel();
        }

        /// <summary>
        /// Only raises OnClear; CurrentResults is left as it is.
        /// </summary>
        public void Clear()
        {
            OnClear?.Invoke(this);
        }
    }
}
