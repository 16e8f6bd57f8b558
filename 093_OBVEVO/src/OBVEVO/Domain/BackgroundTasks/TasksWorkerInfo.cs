using System;


namespace OBVEVO.Domain.BackgroundTasks
{
    /// <summary>
    /// Информация о сотруднике, и что он сейчас выполняет.
    /// </summary>
    public class TasksWorkerInfo
    {
        /// <summary>
        /// Идентификатор пользователя.
        /// </summary>
        public Guid AuthorId { get; set; }
    }
}
