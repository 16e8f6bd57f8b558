/*
 * Cell parser with id 'b' that copies a cell's text unchanged into the Category field of an
 * IAccountTransaction item.
 */
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class CategoryFormat : TextParser
    {
        public CategoryFormat() : base('b', "Категория операции", "AccountTransaction") { }

        protected override void ApplyValue(string txt, IEconomicItem em)
        {
            ((IAccountTransaction)em).Category = txt;
        }
    }
}
