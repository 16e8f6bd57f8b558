/*
 * Cell parser with id 'c' that copies a cell's text into the Contact field of an
 * IAccountTransaction item.
 */
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class ContactFormat : TextParser
    {
        public ContactFormat() : base('c', "Контрагент", "AccountTransaction") { }

        protected override void ApplyValue(string txt, IEconomicItem em)
        {
            ((IAccountTransaction)em).Contact = txt;
        }
    }
}
