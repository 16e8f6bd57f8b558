namespace App.Messages
{
    /// <summary>
    /// Заголовки столбцов
    /// </summary>
    internal class ColumnLabels
    {
        /// <summary>
        /// ФИО
        /// </summary>
        internal const string DebtorFullNameLabel = "ФИО должника";
        /// <summary>
        /// Номер дела
        /// </summary>
        internal const string CaseNumberLabel = "Номер дела";
        /// <summary>
        /// ИНН
        /// </summary>
        internal const string TaxIdLabel = "ИНН";
        /// <summary>
        /// ОП
        /// </summary>
        internal const string CourtPaymentLabel = "Оплата в суд";
        /// <summary>
        /// Куда Деп
        /// </summary>
        internal const string DepositSumLabel = "Сумма депозита";
        /// <summary>
        /// Дата Деп
        /// </summary>
        internal const string DepositDateLabel = "Дата перевода депозита с суда";
        /// <summary>
        /// Процедура
        /// </summary>
        internal const string ProcedureLabel = "Процедура";
        /// <summary>
        /// АУ
        /// </summary>
        internal const string AuLabel = "АУ";
    }
}
