namespace GARTARO.Data.CS.AnalysisOfCompletedProcedure.Model
{
    using System;

    /// <summary>
    /// Строка с информацией должника и его дела, взятая из ФПБК перечислений с депозита
    /// </summary>
    public class ImportedDepositInfoRow
    {
        /// <summary>
        /// Получает или задает ФИО должника
        /// </summary>
        public string DebtorFIO { get; set; }

        /// <summary>
        /// Получает или задает номер дела
        /// </summary>
        public string CaseNumber { get; set; }

        /// <summary>
        /// Получает или задает ИНН должника
        /// </summary>
        public string DebtorINN { get; set; }

        /// <summary>
        /// Получает или задает сумму оплаты в суд
        /// </summary>
        public double? PaymentToCourt { get; set; }

        /// <summary>
        /// Получает или задает "сырую" строку, соответствующую сумме оплаты в суд
        /// </summary>
        public string PaymentToCourtRaw { get; set; }

        /// <summary>
        /// Получает или задает сумму депозита
        /// </summary>
        public double? DepositSum { get; set; }

        /// <summary>
        /// Получает или задает "сырую" строку, соответствующую сумме депозита
        /// </summary>
        public string DepositSumRaw { get; set; }

        /// <summary>
        /// Получает или задает дату перечисления депозита с суда
        /// </summary>
        public DateTime? DepositTransferFromCourtDate { get; set; }

        /// <summary>
        /// Получает или задает "сырую" строку, соответствующую дате перечисления депозита с суда
        /// </summary>
        public string DepositTransferFromCourtDateRaw { get; set; }

        /// <summary>
        /// Получает или задает "сырую" строку, соответствующую дате завершения конкурсного производства
        /// </summary>
        public string ProcedureFinishDateRaw { get; set; }

        /// <summary>
        /// Получает или задает название типа процедуры
        /// </summary>
        public string ProcedureTypeName { get; set; }

        /// <summary>
        /// Получает или задает ФИО АУ
        /// </summary>
        public string ManagerFIO { get; set; }
    }
}
