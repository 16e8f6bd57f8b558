using System;

namespace OBVEVO.Domain.BackgroundTasks.Operation
{
    /// <summary>
    /// Форматирование актов уведомлений.
    /// </summary>
    public class ManagerProcedureInfo
    {
        /// <summary>
        /// Идентификатор процедуры банкротства.
        /// </summary>
        public Guid ManProcId { get; set; }

        /// <summary>
        /// Мнформация об арбитражном управляющем.
        /// </summary>
        public ManagerInfo Manager { get; set; } = new ManagerInfo();

        /// <summary>
        /// Текущий статус генерация отчета.
        /// </summary>
        public GenerationReportStatusType GenerationReportStatus { get; set; }
    }
}
