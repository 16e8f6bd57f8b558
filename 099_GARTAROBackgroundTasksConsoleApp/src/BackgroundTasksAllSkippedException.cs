/*
 * Defines an exception that carries only a message and marks a run where every background task was
 * skipped.
 */
using System;

namespace GARTARO.BackgroundTasks.ConsoleApp.Core
{
    [Serializable]
    public class BackgroundTasksAllSkippedException: Exception
    {
        public BackgroundTasksAllSkippedException(string message): base(message)
        { }
    }
}
