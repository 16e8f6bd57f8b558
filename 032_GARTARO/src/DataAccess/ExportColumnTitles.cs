namespace DataAccess
{
    /// <summary>
    /// Строковые значения
    /// </summary>
    internal class ExportColumnTitles
    {
        /// <summary>
        /// Шаблон ФИО должника
        /// </summary>
        internal const string DebtorFioHeader = "ФИО должника";

        /// <summary>
        /// Шаблон Номера дела
        /// </summary>
        internal const string CaseNumberHeader = "Номер дела";

        /// <summary>
        /// Шаблон ИНН Должника
        /// </summary>
        internal const string DebtorInnHeader = "ИНН";

        /// <summary>
        /// Шаблон Оплаты в суд
        /// </summary>
        internal const string PaymentToCourtHeader = "Оплата в суд";

        /// <summary>
        /// Шаблон Суммы депозита
        /// </summary>
        internal const string DepositSumHeader = "Сумма депозита";

        /// <summary>
        /// Шаблон Дата перевода депозита судом
        /// </summary>
        internal const string DepositTransferDateHeader = "Дата перевода депозита с суда";

        /// <summary>
        /// Шаблон Процедуры дела
        /// </summary>
        internal const string ProcedureHeader = "Процедура";

        /// <summary>
        /// Шаблон АУ
        /// </summary>
        internal const string ArbitrationManagerHeader = "АУ";
    }
}
