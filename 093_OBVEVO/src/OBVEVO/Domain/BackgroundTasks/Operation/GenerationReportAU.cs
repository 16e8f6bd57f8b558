using OBVEVO.Domain.MassReport;
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.BackgroundTasks.Operation
{
    /// <summary>
    /// Формирование актов уведомлений.
    /// </summary>
    public class GenerationReportAU
    {
        /// <summary>
        /// Приблизительное время выполнения.
        /// </summary>
        public const byte PLANNED_COMPLETION_TIME = 5;

        /// <summary>
        /// Список АУ для обработки.
        /// </summary>
        public Dictionary<Guid, ManagerProcedureInfo> ManagerProcedures { get; set; }

        /// <summary>
        /// Дата отчета.
        /// </summary>
        public DateTime ReportDate { get; set; }

        /// <summary>
        /// Тип отчета.
        /// </summary>
        public ReportStatus AssignedReportStatus { get; set; }
    }
}
