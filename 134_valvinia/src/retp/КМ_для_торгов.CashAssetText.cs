/*
 * Builds a one-line text for a cash asset row: personal rows reuse the name text, and other rows
 * list the debtor's bank and account, then the sum and currency when a sum is present.
 */
using Npgsql;
using System;
using System.Linq;
using System.Text;

namespace valvinia.retp
{
    public partial class КМ_для_торгов
    {
        private static string получить_текст_денежных_активов(dynamic itemListRow, Информация_о_счете_должника debtorAccountInfo)
        {
            bool v = itemListRow.is_personal;
            if (v)
            {
                return получить_текст_наименования(itemListRow);
            }

            StringBuilder debtorAccountNumbers = new StringBuilder();
            if (debtorAccountInfo != null && !string.IsNullOrEmpty(debtorAccountInfo.BankName))
            {
                debtorAccountNumbers.AppendFormat("{0}, р/с {1}"
                    , debtorAccountInfo.BankName
                    , debtorAccountInfo.BankAccount);
            }
            else
            {
                // Without a bank name the whole text is empty, even if the row carries a sum.
                return string.Empty;
            }

            // A null sum converts to an empty string, so both the sum and currency parts are
            // skipped.
            if (!string.IsNullOrEmpty(Convert.ToString((object)itemListRow.item_sum)))
            {
                double itemSum = itemListRow.item_sum;
                string itemSumText = FormatCurrency(in itemSum);
                debtorAccountNumbers.AppendFormat(", сумма: {0}", itemSumText);
                // An empty currency, or "рубль" in any letter case, falls back to the fixed rouble
                // suffix.
                if (!string.IsNullOrEmpty(itemListRow.valuta)
                    && itemListRow.valuta.ToLower() != "рубль")
                {
                    debtorAccountNumbers.AppendFormat(", валюта: {0}", itemListRow.valuta);
                }
                else
                {
                    debtorAccountNumbers.Append(", валюта: рубль");
                }
            }

            return debtorAccountNumbers.ToString();
        }
    }
}
