/*
 * Cell parser with id 'm' that copies a cell's text into the SubCategory field of an
 * IAccountTransaction item.
 */
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class SubCategoryFormat : TextParser
    {
        public SubCategoryFormat() : base('m', "Подкатегория операции", "AccountTransaction") { }

        protected override void ApplyValue(string txt, IEconomicItem em)
        {
            ((IAccountTransaction)em).SubCategory = txt;
        }
    }
}
