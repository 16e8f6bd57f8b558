/*
 * Holds a payee's bank details and formats them as one Russian-language line.
 */
using System.Text;

namespace OBVEVO.Domain.Bank
{
    public class BankDetailsInfo
    {
        //Номер расчетного счета банка получателя
        public string PaymentAccount { get; set; }
        //Наименование банка получателя
        public string Name { get; set; }
        //Филиал банка получателя
        public string Branch { get; set; }
        //БИК банка получателя
        public string BIK { get; set; }
        //Номер корр.счета банка получателя
        public string CorrespondentAccount { get; set; }
        //Основание платежа
        public string UnstructuredDetails { get; set; }

        /// <summary>
        /// Returns empty when the account, name, branch and correspondent account are all empty,
        /// even if BIK is set, and UnstructuredDetails is never printed. Each part that is present
        /// adds its own fragment; for example, account A, name N and BIK B give "Счет № A в N , БИК
        /// B".
        /// </summary>
        public override string ToString()
        {
            var sb = new StringBuilder();
            if (string.IsNullOrEmpty(PaymentAccount) && string.IsNullOrEmpty(Branch) &&
                string.IsNullOrEmpty(Name) && string.IsNullOrEmpty(CorrespondentAccount))
                return string.Empty;
            if (!string.IsNullOrEmpty(PaymentAccount))
                sb.AppendFormat("Счет № {0} в ", PaymentAccount);
            if (!string.IsNullOrEmpty(Name))
                sb.AppendFormat("{0} ", Name);
            if (!string.IsNullOrEmpty(Branch))
                sb.AppendFormat("({0})", Branch);
            if (!string.IsNullOrEmpty(BIK))
                sb.AppendFormat(", БИК {0}", BIK);
            if (!string.IsNullOrEmpty(CorrespondentAccount))
                sb.AppendFormat(", к/с {0}", CorrespondentAccount);

            return sb.ToString();
        }
    }
}
