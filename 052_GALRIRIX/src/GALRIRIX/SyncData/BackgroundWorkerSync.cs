/*
 * Adds success and error counters to the replica-creation worker, writable only within this
 * assembly.
 */
using System.Timers;

namespace GALRIRIX.SyncData
{
    public class BackgroundWorkerSync : BackgroundWorkerCreateReplica
    {
        public int CountSuccess { get; internal set; }

        public int CountError { get; internal set; }

        public BackgroundWorkerSync()
            : base()
        {
        }
    }
}
