/*
 * Builds a one-line text about a debtor's receivable: the remaining debt is the row's summ minus
 * its exactsumm, sum_debited, sum_exacted and sum_repaid_debtor, then formatted with the debtor's
 * name, INN and the suffix from не_включен_в_КМ.
 */
using System;
using System.Collections.Generic;

namespace valvinia.retp
{
public partial class КМ_для_торгов
{
    /// <summary>
    /// Получить текст дебиторской задолженности
    /// </summary>
    private static string получить_текст_дебиторской_задолженности(dynamic debtorDebtRow)
    {
			// Rows without a debtor name give no text.
			if (!string.IsNullOrEmpty(debtorDebtRow.debitorname))
			{
				// When item_sold is true this stays 0 and the text still prints a zero amount.
				decimal суммаДД = 0;

				if (!debtorDebtRow.item_sold)
				{
					// The row must also be a string-keyed dictionary, so absent fields are
					// skipped.
					if (((IDictionary<string, object>)debtorDebtRow).ContainsKey("summ") && debtorDebtRow.summ != null && debtorDebtRow.summ != 0)
						суммаДД += Convert.ToDecimal(debtorDebtRow.summ);
					if (((IDictionary<string, object>)debtorDebtRow).ContainsKey("exactsumm") && debtorDebtRow.exactsumm != null && debtorDebtRow.exactsumm != 0)
						суммаДД -= Convert.ToDecimal(debtorDebtRow.exactsumm);
					if (((IDictionary<string, object>)debtorDebtRow).ContainsKey("sum_debited") && debtorDebtRow.sum_debited != null && debtorDebtRow.sum_debited != 0)
						суммаДД -= Convert.ToDecimal(debtorDebtRow.sum_debited);
					if (((IDictionary<string, object>)debtorDebtRow).ContainsKey("sum_exacted") && debtorDebtRow.sum_exacted != null && debtorDebtRow.sum_exacted != 0)
						суммаДД -= Convert.ToDecimal(debtorDebtRow.sum_exacted);
					if (((IDictionary<string, object>)debtorDebtRow).ContainsKey("sum_repaid_debtor") && debtorDebtRow.sum_repaid_debtor != null && debtorDebtRow.sum_repaid_debtor != 0)
						суммаДД -= Convert.ToDecimal(debtorDebtRow.sum_repaid_debtor);

					// Example: summ 1000, exactsumm 200, sum_repaid_debtor 300 gives 500; a fully
					// repaid debt gives no text.
					if (суммаДД == 0)
						return String.Empty;

				}

				// N2 prints two decimals with the current culture's grouping, e.g. 500.00.
				return String.Format("Дебиторская задолженность в размере {0:N2} руб., дебитор: {1}, ИНН дебитора: {2}",
					суммаДД,
					debtorDebtRow.debitorname, debtorDebtRow.inn) +
					не_включен_в_КМ(debtorDebtRow);
			}
			return String.Empty;
		}	
	}
}
