/*
 * Takes a background task info object through its single Report method.
 */
using OBVEVO.Domain.BackgroundTasks;

namespace App.Shared
{
	public interface IBackgroundTaskReporter
	{
		void Report(BackgroundTasksInfo info);
	}
}
