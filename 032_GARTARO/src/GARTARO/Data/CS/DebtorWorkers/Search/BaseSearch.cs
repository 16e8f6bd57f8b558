/*
 * Wraps each searcher in a SearchThread, runs them all through one AsynchronousDispatcher and
 * forwards every found portion to the subclass's OnFind. Setting Condition passes the value to the
 * dispatcher, and Dispose marks the search disposed before disposing the dispatcher.
 */
using OBVEVO.SharpUtils.AsyncSearch;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.DebtorWorkers.Search
{ 
    /// <summary>
    /// Абстрактный класс поиска
    /// наследники описывают условия поиска и переопределяют метод
    /// OnFind, в котором обрабатывается результат поиска
    /// 
    /// </summary>
    public abstract class BaseSearch : IDisposable
    {
        public dynamic Condition
        {
            set
            {
                this.Dispatcher.Conditions = value;
            }
        }

        public bool IsDisposed
        {
            get; private set;
        }

        protected AsynchronousDispatcher Dispatcher
        {
            get; set;
        }

        public BaseSearch(IEnumerable<ISearcher> searchers)
        {
            var threads = searchers.Select(t => new SearchThread(t)).ToArray();

            this.Dispatcher = new AsynchronousDispatcher(threads);
            // The delegate binds to the subclass override here, before the subclass constructor
            // has run its body.
            this.Dispatcher.OnFindPortion = OnFind;
        }

        protected abstract void OnFind(int revision, dynamic result);

        public void Dispose()
        {
            IsDisposed = true;
            this.Dispatcher.Dispose();
        }     
    }
}
