/*
 * One debtor's report row; amounts and percent are plain strings, so nothing here computes or
 * formats them.
 */
namespace OBVEVO.CaseBook.Report.Xml
{
    public class DebtorDebt
    {
        public string DebtorName { get; set; }

        public string DebtSum { get; set; }

        public string Percent { get; set; }

        public string PaidSum { get; set; }

        public string Notes { get; set; }
    }
}
