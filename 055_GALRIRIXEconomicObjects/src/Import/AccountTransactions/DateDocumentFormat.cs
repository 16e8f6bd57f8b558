/*
 * Date parser with id 'f'. DateParser hands the parsed DateTime to ApplyValue, which stores it in
 * DateDocument.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class DateDocumentFormat : DateParser
    {
        public DateDocumentFormat() : base('f', "Дата документа", "AccountTransaction") { }

        protected override void ApplyValue(DateTime value, IEconomicItem em)
        {
            ((IAccountTransaction)em).DateDocument = value;
        }
    }
}
