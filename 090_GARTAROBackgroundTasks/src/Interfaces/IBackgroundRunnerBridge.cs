/*
 * Contract for starting and stopping the background task worker and pushing updated task info to
 * it.
 */
using OBVEVO.Domain.BackgroundTasks;

namespace GARTARO.BackgroundTasks.Interfaces
{
    public interface IBackgroundRunnerBridge
    {
        void RunTasksWorker();

        void StopTasksWorker();

        void UpdateInfo(BackgroundTasksInfo info);
    }
}
