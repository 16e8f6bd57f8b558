/*
 * Adds nothing to BackgroundWorkerTimer beyond its own parameterless constructor.
 */
namespace GALRIRIX.SyncData
{
    public class BackgroundWorkerCreateReplica : BackgroundWorkerTimer
    {
        public BackgroundWorkerCreateReplica()
            : base()
        {
        }
    }
}
