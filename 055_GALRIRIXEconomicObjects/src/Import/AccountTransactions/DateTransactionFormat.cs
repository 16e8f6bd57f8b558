/*
 * Date parser with id 'd'. DateParser hands the parsed DateTime to ApplyValue, which stores it in
 * DateTransaction.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class DateTransactionFormat : DateParser
    {
        public DateTransactionFormat() : base('d', "Дата операции", "AccountTransaction") { }

        protected override void ApplyValue(DateTime value, IEconomicItem em)
        {
            ((IAccountTransaction)em).DateTransaction = value;
        }
    }
}
