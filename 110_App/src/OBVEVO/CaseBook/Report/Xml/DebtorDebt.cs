namespace OBVEVO.CaseBook.Report.Xml
{
    /// <summary>
    /// One row of a debtor's debt for the auction-results XML; every amount and the percent are
    /// kept as text, so no parsing or rounding is done here.
    /// </summary>
    public class DebtorDebt
    {
        /// <summary>
        /// Наименование должника.
        /// </summary>
        public string DebtorName { get; set; }

        /// <summary>
        /// Сумма долга.
        /// </summary>
        public string DebtSum { get; set; }

        /// <summary>
        /// Процент.
        /// </summary>
        public string Percent { get; set; }

        
        /// <summary>
        /// Выплаченная сумма
        /// </summary>
        public string PaidSum { get; set; }

        /// <summary>
        /// Примечания
        /// </summary>
        public string Notes { get; set; }
    }
}
