namespace App.DebtorContacts
{
    using System;

    /// <summary>
    /// Строка в отчете о перечислениях с депозита.
    /// </summary>
    internal class DebtorReportRow
    {
        /// <summary>
        /// Получает или задает ИНН должника.
        /// </summary>
        public string DebtorINN { get; set; }

        /// <summary>
        /// Получает или задает полное имя должника.
        /// </summary>
        public string DebtorName { get; set; }

        /// <summary>
        /// Получает или задает полное имя АУ
        /// </summary>
        public string ManagerName { get; set; }

        /// <summary>
        /// Получает или задает имя проц. дела.
        /// </summary>
        public string ProcedureTypeName { get; set; }

        /// <summary>
        /// Получает или задает номер дела.
        /// </summary>
        public string CaseNumber { get; set; }

        /// <summary>
        /// Получает или задает дату завершения проц. дела.
        /// </summary>
        public DateTime? ProcedureFinishDate { get; set; }
    }
}
