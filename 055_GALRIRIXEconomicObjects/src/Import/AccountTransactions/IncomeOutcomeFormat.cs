/*
 * Parser with id 'j' for a single signed amount column. Amount always receives the absolute value,
 * and IsOutcome reports the sign separately.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class IncomeOutcomeFormat : DoubleParser
    {
        public IncomeOutcomeFormat() : base('j', "Доход/Расход", "AccountTransaction") { }

        protected override void ApplyValue(double value, IEconomicItem em)
        {
            ((IAccountTransaction)em).Amount = Math.Abs(value);
        }

        /// <summary>
        /// Returns true only when the text parses to a negative number. For example, "-150" stores
        /// 150 and gives true, and unparsable text gives false.
        /// </summary>
        public bool IsOutcome(string txt)
        {
            double valuet;
            if (TryParse(txt, out valuet))
            {
                return valuet < 0;
            }
            return false;
        }
        
    }
}
