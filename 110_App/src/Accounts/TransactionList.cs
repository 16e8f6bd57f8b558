/*
 * Builds the list of payments offered for selection, as Transaction2 items under the JSON key
 * "transactionList", newest first.
 */
using System;
using System.Linq;
using TransactionRow = DataSync.AccountDataSet.TransactionRow;

namespace Accounts
{
    /// <summary>
    /// Modelt to view payments in form.
    /// </summary>
    public class TransactionList
    {
        private System.Collections.Generic.List<Transaction2> transactions;

        /// <summary>
        /// List of payments from 'repaymentform'.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("transactionList")]
        public System.Collections.Generic.List<Transaction2> Transactions
        {
            get
            {
                return transactions;
            }

            set
            {
                transactions = value;
            }
        }

        public static TransactionList FromPayments(System.Collections.Generic.IEnumerable<TransactionRow> payments)
        {
            TransactionList result = new TransactionList();
            // Set before the loop, so an empty input still gives an empty list rather than null.
            result.Transactions = new System.Collections.Generic.List<Transaction2>();
            // Keeps rows where aP() is true or m is Guid.Empty, then sorts them by date with the
            // newest first. Rows where aG() is true map to null, which sorts below any date, so
            // they come last.
            foreach (TransactionRow payment in System.Linq.Enumerable.OrderByDescending(System.Linq.Enumerable.Where(payments, (TransactionRow t) => t.aP() || t.m == System.Guid.Empty), (TransactionRow t) => t.aG() ? (System.DateTime?)null : t.I))
            {
                result.Transactions.Add(Transaction2.FromPayment(payment));
            }

            return result;
        }
    }
}
