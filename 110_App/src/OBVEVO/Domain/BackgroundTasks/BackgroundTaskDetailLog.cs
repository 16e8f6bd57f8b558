/*
 * Plain record of one timestamped message in a background task's detail log.
 */
using System;

namespace OBVEVO.Domain.BackgroundTasks
{
    public class BackgroundTaskDetailLog
    {
        public string MessageText { get; set; }
        public DateTime MessageDate { get; set; }
    }
}
