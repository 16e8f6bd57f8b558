/*
 * Collects results from several searchers into a shared collection and makes each addition on a
 * WPF dispatcher thread. BaseSearch routes found portions into OnFind, which drops those whose
 * revision differs from the current one, skips items already present and stops adding once the
 * collection holds more than fifty.
 */
using OBVEVO.SharpUtils.AsyncSearch;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Threading;

namespace GARTARO.Data.CS.DebtorWorkers.Search
{
    public class BankSearch : BaseSearch
    {
        private ICollection<object> targetCollection;

        private const int MAX_RESULTS = 50;

        /// <summary>
        /// Captured on the constructing thread unless a dispatcher is passed, so the search should be
        /// created on the UI thread that owns the target collection or be given its dispatcher.
        /// </summary>
        private Dispatcher _dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher;
        
        public BankSearch(IEnumerable<ISearcher> searchers, ICollection<object> collection, Dispatcher dispatcher = null) : base(searchers)
        {
            this.targetCollection = collection;
            if (dispatcher != null)
                this._dispatcher = dispatcher;
        }

        protected override void OnFind(int revision, Object result)
        {
            // The limit is checked before a batch is added, so one list result can carry the count
            // past 50; once there are 51 or more items, every later result is ignored.
            if (this.targetCollection.Count > MAX_RESULTS)
                return;
            // Here this.Dispatcher is the base AsynchronousDispatcher, not the WPF _dispatcher
            // used for the additions.
            if (revision == this.Dispatcher.Revision)
            {
                if (result is IEnumerable<object>)
                {
                    _dispatcher.Invoke(() => {
                        foreach (var res in result as IEnumerable<object>)
                            if (!targetCollection.Contains(res))
                                targetCollection.Add(res);

                    });
                }
                else
                    if (!this.targetCollection.Contains(result))
                    _dispatcher.Invoke(() =>
                    {
                        this.targetCollection.Add(result);
                    } );
           
            }
        }
    }
}
