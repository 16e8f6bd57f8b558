/*
 * Cell parser with id 's' that fills the transaction's Account: non-empty text is wrapped in a new
 * UIParameter, while null or empty text clears Account to null.
 */
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class AccountFormat : TextParser
    {
        public AccountFormat() : base('s', "Учётная группа", "AccountTransaction") { }

        protected override void ApplyValue(string txt, IEconomicItem em)
        {
            if(string.IsNullOrEmpty(txt))
                ((IAccountTransaction)em).Account =null;
            else
                ((IAccountTransaction)em).Account =new UIParameter(txt);
        }
    }
}
