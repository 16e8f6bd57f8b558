using OBVEVO.Domain.BackgroundTasks;

namespace GARTARO.Data.CS.BackgroundTasks
{
    // Интерфейс обратного вызова для UI-части
    public interface IBackgroundProcessManagerBridge
    {
        /// <summary>
        /// Called so the UI can refresh with new background task info.
        /// </summary>
        void UpdateViewForNewData(BackgroundTasksInfo info);
    }
}
