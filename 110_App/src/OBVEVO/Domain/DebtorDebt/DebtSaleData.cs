namespace OBVEVO.Domain.DebtorDebt
{
    /// <summary>
    /// Sale of the debt; IsSold is kept apart from sum, date and contract number, which stay as
    /// strings.
    /// </summary>
    public class DebtSaleData
    {
        /// <summary>
        /// Реализовано
        /// </summary>
        public bool IsSold { get; set; }
        /// <summary>
        /// Реализованная сумма
        /// </summary>
        public string SoldSum { get; set; }
        /// <summary>
        /// Дата реализации
        /// </summary>
        public string SoldDate { get; set; }
        /// <summary>
        /// Номер договора
        /// </summary>
        public string SoldDocNum { get; set; }
        /// <summary>
        /// Примечение
        /// </summary>
        public string Notes { get; set; }
    }
}
