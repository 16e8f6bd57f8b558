/*
 * Lists the confirmed incoming transfers to a procedure's debtor-funds account as report receipts,
 * optionally cut off at an end date. Only the first account of that group is read, and a procedure
 * without such an account yields an empty array.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Data.CS.ManagerProcedure.Report.Helpers;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using static OBVEVO.Data.InternalDS;

namespace App.Procedures
{
    internal class ReceiptsBuilder
    {
        public static Поступление[] GetReceipts(Guid manprocId, DateTime? dateEnd = null)
        {
            var result = new List<Поступление>();
            AccountDS accountDS = AccountBO.GetByGroupAndManprocId(manprocId, GARTARO.Domain.AccountingGroupsEnum.DebtorsFounds);
            if (accountDS.Account.Count > 0)
            {
                // Ordered by payment date; undated rows sort ahead of dated ones.
                var incomes = AccountTransactionBO.GetIncomesTransferIsConfirmed(manprocId, accountDS.Account[0].account_id).AccountingAll.OrderBy(t => t.Ispayment_dateNull() ? (DateTime?)null : t.payment_date).ToList();

                foreach (var row in incomes)
                {
                    // Only dated rows later than dateEnd are skipped; undated rows are always
                    // kept.
                    if (!row.Ispayment_dateNull() && dateEnd.HasValue && row.payment_date > dateEnd.Value)
                        continue;

                    var source = string.Empty;
                    // The source is the trimmed category, with the trimmed payer appended when it
                    // differs: category "Rent " and payer "X" give "Rent - X", and payer "Rent"
                    // gives just "Rent". Without a category the source stays empty even when a
                    // payer is set.
                    if (!row.IscategoryNull())
                    {
                        source = row.category.Trim();
                        if (!row.IspayerNull() && row.payer.Length > 0 && source != row.payer.Trim())
                            source = $"{source} - {row.payer.Trim()}";
                    }

                    var doh = new Поступление
                    {
                        Источник = source,
                        Дата = !row.Ispayment_dateNull() ? XMLModelDateHelper.GetDateString(row.payment_date) : null,
                        Сумма = !row.IsamountNull() ? Convert.ToString(row.amount) : null
                    };
                    // Date and amount stay null when their columns are null.
                    result.Add(doh);
                }
            }

            return result.ToArray();
        }
    }
}
