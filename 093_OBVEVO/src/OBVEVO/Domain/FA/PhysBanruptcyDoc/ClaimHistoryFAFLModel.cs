/*
 * Records a claim history entry: a decimal sum paid and a date kept as plain text.
 */
namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    public class ClaimHistoryFAFLModel
    {
        public decimal SumPaid { get => _SumPaid; set => _SumPaid = value; }
        public string DateIn { get => _DateIn; set => _DateIn = value; }

        private decimal _SumPaid;
        private string _DateIn;
    }
}
