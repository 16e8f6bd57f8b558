/*
 * Cell parser with id 'a' that copies a cell's text into the DoumentNumber field of an
 * IAccountTransaction item.
 */
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class NumberFormat : TextParser
    {
        public NumberFormat() : base('a', "Номер документа", "AccountTransaction") { }

        protected override void ApplyValue(string txt, IEconomicItem em)
        {
            ((IAccountTransaction)em).DoumentNumber = txt;
        }
    }
}
