namespace OBVEVO.Domain.BackgroundTasks
{
    /// <summary>
    /// Тип события канала фоновых задач
    /// </summary>
    public enum BackgroundTasksPipeEventType
    {
        /// <summary>
        /// Завершение работы
        /// </summary>
        Shutdown,

        /// <summary>
        /// Запуск обработчика задач
        /// </summary>
        RunTasksWorker,

        /// <summary>
        /// Остановка обработчика задач
        /// </summary>
        StopTasksWorker,

        /// <summary>
        /// Обновление представления для новых данных
        /// </summary>
        UpdateViewForNewData,

        /// <summary>
        /// Произошла ошибка
        /// </summary>
        ErrorOccurred
    }
}
