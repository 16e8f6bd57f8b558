using System;

namespace OBVEVO.Domain.BackgroundTasks
{
    /// <summary>
    /// Этап выполнения задачи.
    /// </summary>
    public class BackgroundTaskDetailLog
    {
        /// <summary>
        /// Сообщение.
        /// </summary>
        public string MessageText { get; set; }

        /// <summary>
        /// Дата сообщения.
        /// </summary>
        public DateTime MessageDate { get; set; }
    }
}
