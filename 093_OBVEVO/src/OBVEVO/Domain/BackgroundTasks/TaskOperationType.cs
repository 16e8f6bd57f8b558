namespace OBVEVO.Domain.BackgroundTasks
{
    /// <summary>
    /// Тип операции фоновой задачи
    /// </summary>
    public enum TaskOperationType
    {/// <summary>
     /// Неизвестная операция
     /// </summary>
        None,

        /// <summary>
        /// Генерация отчета АУ
        /// </summary>
        GenerationReportAU,

        /// <summary>
        /// Values are implicit, so this is 2; putting a new member in front of it would change the
        /// stored value.
        /// </summary>
        SendingReportToCreditorsViaEmail,

        /// <summary>
        /// The second report-generation type: its JSON is a GenerationReportAU too (see AllTasksInfo).
        /// </summary>
        GenerationReportAUV2
    }
}
