namespace OBVEVO.Domain.DataExchange
{
    /// <summary>
    /// Настройки выполнения фоновых, автоматических задач
    /// </summary>
    public class BackgroundTasksSettings
    {
        /// <summary>
        /// Сохранение отчетов в Word
        /// </summary>
        public bool IsSaveReportInWord { get; set; }
        /// <summary>
        /// Задержка перед сохранением отчетов в Word в днях
        /// </summary>
        public short? SaveReportInWordForDaysBefore { get; set; }
        /// <summary>
        /// Автоматическая отправка отчетов на email конкурсных кредиторов
        /// </summary>
        public bool IsAutomaticSendingReportsToCreditorsByEmail { get; set; }
        /// <summary>
        /// Задержка перед автоматической отправкой отчетов на email конкурсных кредиторов в днях
        /// </summary>
        public short? AutomaticSendingReportsToCreditorsByEmailForDaysBefore { get; set; }
    }
}
