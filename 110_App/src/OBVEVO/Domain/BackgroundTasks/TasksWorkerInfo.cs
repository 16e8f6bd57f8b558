using System;

namespace OBVEVO.Domain.BackgroundTasks
{
    /// <summary>
    /// Worker identity, the author id of the tasks it handles.
    /// </summary>
    public class TasksWorkerInfo
    {
        /// <summary>
        /// Идентификатор работника/пользователя / юзера на GoogleApi
        /// </summary>
        public Guid AuthorId { get; set; }
    }
}
