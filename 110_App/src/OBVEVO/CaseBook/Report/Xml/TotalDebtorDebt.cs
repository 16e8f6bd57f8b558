using System.Xml.Serialization;


namespace OBVEVO.CaseBook.Report.Xml
{   
    /// <summary>
    /// Totals block for the debtor list; DebtSumTotal and PaidSumTotal are strings and nothing here
    /// recomputes them from DebtorDebts.
    /// </summary>
    public class TotalDebtorDebt
    {
        /// <summary>
        /// Список должников
        /// </summary>
        public DebtorDebt[] DebtorDebts { get; set; }

        /// <summary>
        /// Сумма долга итоговая.
        /// </summary>
        public string DebtSumTotal { get; set; }

        
        /// <summary>
        /// Выплаченная сумма итоговая
        /// </summary>
        public string PaidSumTotal { get; set; }

    }
}
