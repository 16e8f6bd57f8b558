/*
 * Groups debtor rows with debt and paid totals, which are stored strings and not computed from the
 * rows.
 */
namespace OBVEVO.CaseBook.Report.Xml
{
    public class TotalDebtorDebt
    {
        public DebtorDebt[] DebtorDebts { get; set; }

        public string DebtSumTotal { get; set; }

        public string PaidSumTotal { get; set; }
    }
}
