/*
 * Cell parser with id 'v' that copies a cell's text unchanged into the BasePayment field of an
 * IAccountTransaction item.
 */
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class BasePaymentFormat:TextParser
    {
        public BasePaymentFormat() : base('v', "Основание платежа", "AccountTransaction") { }

        protected override void ApplyValue(string txt, IEconomicItem em)
        {
            ((IAccountTransaction)em).BasePayment = txt;
        }
    }
}
