namespace OBVEVO.Domain.BackgroundTasks.Operation
{
    /// <summary>
    /// Перечисление для статуса генерации отчета
    /// </summary>
    public enum GenerationReportStatusType
    {
        /// <summary>
        /// None
        /// </summary>
        None,

        /// <summary>
        /// Выполнено
        /// </summary>
        Completed,

        /// <summary>
        /// Нету данных
        /// </summary>
        Missed,

        /// <summary>
        /// Есть ошибка
        /// </summary>
        Error,

        /// <summary>
        /// Пропущен
        /// </summary>
        Skipped
    }
}
