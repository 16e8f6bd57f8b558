/*
 * Fans each Receive, Subscribe and DisposeAll call out to every worker in the sequence given at
 * construction. The sequence is kept by reference and enumerated again on each call, so a deferred
 * sequence yields whatever workers it holds at that moment.
 */
using System;
using System.Collections.Generic;
using App.Search;
using App.Items;
using App.Quarters;

namespace App.Adapters
{
    public class WorkerCollection : IEntityReceiver, IChangeNotifier
    {
        private IEnumerable<PollingWorker> workers;

        public WorkerCollection(IEnumerable<PollingWorker> workers)
        {
            this.workers = workers;
        }

        public void Receive(IRankedEntity source)
        {
            foreach (var worker in workers)
            {
                worker.Receive(source);
            }
        }

        public void DisposeAll()
        {
            foreach (var worker in workers)
            {
                worker.Dispose();
            }
        }

        public void Subscribe(Action<int, object> handler)
        {
            foreach (var worker in workers)
            {
                worker.Subscribe(handler);
            }
        }
    }
}
