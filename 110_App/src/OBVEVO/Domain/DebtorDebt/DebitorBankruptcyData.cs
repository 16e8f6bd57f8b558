namespace OBVEVO.Domain.DebtorDebt
{
    /// <summary>
    /// Банкротство должника
    /// </summary>
    public class DebitorBankruptcyData
    {
        /// <summary>
        /// Идентификатор статуса банкротства
        /// </summary>
        public string BankruptStatus { get; set; }
        /// <summary>
        /// Номер дела в процедуре банкротства
        /// </summary>
        public string CaseNumber { get; set; }
        /// <summary>
        /// Отправлено на включение в реестр
        /// </summary>
        public bool IsIncludeInRegistrySend { get; set; }
        /// <summary>
        /// Дата отправки на включение в реестр
        /// </summary>
        public string IncludeInRegistrySendDate { get; set; }
        /// <summary>
        /// Примечение
        /// </summary>
        public string Notes { get; set; }
    }
}
