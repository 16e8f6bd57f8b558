/*
 * Numeric parser with id 'i' and output type Income. The parsed value goes into Amount unchanged,
 * and IsValid only reports whether the text parses.
 */
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class IncomeFormat:DoubleParser
    {
        public IncomeFormat() : base('i', "Доход", "Income") { }

        protected override void ApplyValue(double value, IEconomicItem em)
        {
            ((IAccountTransaction)em).Amount = value;
        }
        public bool IsValid(string txt)
        {
            double valuet;
            // The parsed value is discarded, so this check has no effect on any item.
            return base.TryParse(txt, out valuet);
        }
    }
}
