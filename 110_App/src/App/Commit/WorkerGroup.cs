/*
 * Groups polling workers behind one versioned value. Attaching a collection passes this group to
 * every worker as its source, which starts each worker's thread, and each later Value(object)
 * bumps the version the workers pick up on their next poll. Subscribe and Dispose need Initialize
 * or AttachCollection to have run, since the parameterless constructor leaves the collection null.
 */
using System;
using App.Adapters;
using App.Items;
using App.Quarters;
using App.Search;

namespace App.Commit
{
    public class WorkerGroup : VersionedValue, ValueSpec, IRankedEntity, IValueStore, IChangeNotifier, IDisposable
    {
        private WorkerCollection workers;

        public WorkerGroup()
        {
        }

        public WorkerGroup(params PollingWorker[] threads)
        {
            Initialize(threads);
        }

        protected void Initialize(params PollingWorker[] threads)
        {
            AttachCollection(new WorkerCollection(threads));
        }

        protected void AttachCollection(WorkerCollection collection)
        {
            workers = collection;
            workers.Receive(this);
        }

        public void Subscribe(Action<int, object> handler)
        {
            workers.Subscribe(handler);
        }

        public void Dispose()
        {
            workers.DisposeAll();
        }
    }
}
