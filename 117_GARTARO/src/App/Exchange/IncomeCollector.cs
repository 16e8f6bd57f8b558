/*
 * Builds a report's income list from confirmed incoming transfers on the debtor-funds accounting
 * group. GetIncomes queries the database for a procedure id, and GetIncomesFromBuffer reads a
 * preloaded data buffer. Both then run the same steps. They drop payments dated after the report
 * date and label each payment with its category and payer. They format the date and amount as
 * strings and return the list sorted ascending by the parsed date string.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Domain;
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.Helpers;
using GARTARO.ReportPreviewPersonal.Report.Models;
using OBVEVO.Data.BO;

namespace App.Exchange
{
    internal class IncomeCollector
    {
        /// <summary>
        /// Queries the accounts of the group for the procedure and reads transactions from the
        /// first account only. When no account exists, the result is an empty array.
        /// </summary>
        public static Поступление[] GetIncomes(Guid manProcId, DateTime? dateReport = null)
        {
            var incomes = new List<Поступление>();

            var accounts = AccountBO.GetByGroupAndManprocId(manProcId, AccountingGroupsEnum.DebtorsFounds, null);
            if (accounts.Account.Count > 0)
            {
                var transactions = AccountTransactionBO.GetIncomesTransferIsConfirmed(manProcId, accounts.Account[0].account_id).AccountingAll;
                foreach (var row in transactions.OrderByDescending(x => x.Ispayment_dateNull() ? (DateTime?)null : x.payment_date))
                {
                    // Rows without a payment date pass this filter and are kept even when a report
                    // date is given. With a null report date, every row is kept.
                    if (!row.Ispayment_dateNull() && dateReport != null)
                    {
                        var paymentDate = row.payment_date;
                        if (paymentDate > dateReport)
                            continue;
                    }

                    var source = string.Empty;
                    if (!row.IscategoryNull())
                    {
                        source = row.category.Trim();
                        // The payer is appended only when a category exists, so a row with a payer
                        // but no category gets an empty source. Example: category "Sale " and
                        // payer "Buyer" give "Sale - Buyer". A payer equal to the trimmed category
                        // is not repeated.
                        if (!row.IspayerNull() && row.payer.Length != 0 && source != row.payer.Trim())
                        {
                            source = string.Format("{0} - {1}", source, row.payer.Trim());
                        }
                    }

                    incomes.Add(new Поступление()
                    {
                        Источник = source,
                        Дата = !row.Ispayment_dateNull() ? XMLModelDateHelper.GetDateString(row.payment_date) : null,
                        Сумма = !row.IsamountNull() ? Convert.ToString(row.amount) : null
                    });
                }
            }

            // The final order comes from re-parsing the formatted date strings. A null or
            // unparseable Дата leaves date at DateTime.MinValue, so undated rows sort first.
            // Because OrderBy is stable, rows with equal dates keep the loop's order.
            return incomes.OrderBy(x =>
            {
                DateTime date;
                DateTime.TryParse(x.Дата, out date);
                return date;
            }).ToArray();
        }

        /// <summary>
        /// Produces the same result as GetIncomes, but takes the account and transactions from the
        /// buffer. It returns an empty array when the buffer has no account of the group.
        /// </summary>
        public static Поступление[] GetIncomesFromBuffer(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            var incomes = new List<Поступление>();

            var account = dataBuffer.GetAccountByGroup(AccountingGroupsEnum.DebtorsFounds);
            if (account == null)
            {
                return incomes.ToArray();
            }

            foreach (var row in dataBuffer.GetIncomesTransferIsConfirmed(account.account_id).OrderByDescending(x => x.Ispayment_dateNull() ? (DateTime?)null : x.payment_date))
            {
                if (!row.Ispayment_dateNull() && dateReport != null)
                {
                    var paymentDate = row.payment_date;
                    if (paymentDate > dateReport)
                        continue;
                }

                var source = string.Empty;
                if (!row.IscategoryNull())
                {
                    source = row.category.Trim();
                    if (!row.IspayerNull() && row.payer.Length != 0 && source != row.payer.Trim())
                    {
                        source = string.Format("{0} - {1}", source, row.payer.Trim());
                    }
                }

                incomes.Add(new Поступление()
                {
                    Источник = source,
                    Дата = !row.Ispayment_dateNull() ? XMLModelDateHelper.GetDateString(row.payment_date) : null,
                    Сумма = !row.IsamountNull() ? Convert.ToString(row.amount) : null
                });
            }

            return incomes.OrderBy(x =>
            {
                DateTime date;
                DateTime.TryParse(x.Дата, out date);
                return date;
            }).ToArray();
        }
    }
}
