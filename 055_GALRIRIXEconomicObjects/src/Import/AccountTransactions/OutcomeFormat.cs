/*
 * Numeric parser with id 'o' and output type Outcome. The parsed value goes into Amount unchanged,
 * and IsValid only reports whether the text parses.
 */
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class OutcomeFormat:DoubleParser
    {
        public OutcomeFormat() : base('o', "Расход", "Outcome") { }

        protected override void ApplyValue(double value, IEconomicItem em)
        {
            ((IAccountTransaction)em).Amount = value;
        }

        public bool IsValid(string txt)
        {
            double valuet;
            return base.TryParse(txt, out valuet);
        }
    }
}
