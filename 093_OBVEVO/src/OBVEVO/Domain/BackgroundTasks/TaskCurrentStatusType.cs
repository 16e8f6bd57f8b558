namespace OBVEVO.Domain.BackgroundTasks
{
    /// <summary>
    /// Тип текущего статуса фоновой задачи
    /// </summary>
    public enum TaskCurrentStatusType
    {
        /// <summary>
        /// Неизвестный статус
        /// </summary>
        None,

        /// <summary>
        /// Выполняется
        /// </summary>
        Executing,

        /// <summary>
        /// Ожидание 
        /// </summary>
        Waiting,

        /// <summary>
        /// Пауза
        /// </summary>
        Pause,

        /// <summary>
        /// Завершено
        /// </summary>
        Completed,

        /// <summary>
        /// Ошибка
        /// </summary>
        Error,

        /// <summary>
        /// Отменена
        /// </summary>
        Canceled,

        /// <summary>
        /// Completed with a warning: a status the program's background-task view waits on like
        /// Completed.
        /// </summary>
        CompletedWithWarning
    }
}
