/*
 * Turns payment data into repayment form. ToJson writes a whole RepaymentSchedule with
 * Newtonsoft.Json, and ToRepayments builds one RepaymentItem for each selected Transaction2.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Accounts
{
    /// <summary>
    /// Repayment extensions.
    /// </summary>
    public static class RepaymentExtensions
    {
        /// <summary>
        /// To json.
        /// </summary>
        public static string ToJson(this RepaymentSchedule schedule)
        {
            return Newtonsoft.Json.JsonConvert.SerializeObject(schedule);
        }

        /// <summary>
        /// Returns repayments for the selected payments.
        /// </summary>
        public static System.Collections.Generic.IEnumerable<RepaymentItem> ToRepayments(System.Collections.Generic.IEnumerable<Transaction2> transactions)
        {
            System.Collections.Generic.List<RepaymentItem> result = new System.Collections.Generic.List<RepaymentItem>();
            // Only payments with Selected set pass. An empty or fully unselected input yields an
            // empty list, and the result is built eagerly rather than deferred.
            foreach (Transaction2 transaction in System.Linq.Enumerable.Where(transactions, (Transaction2 t) => t.Selected))
            {
                RepaymentItem item = new RepaymentItem();
                item.Date = transaction.PaymentDate;
                item.GetIncomeId = new System.Nullable<System.Guid>(transaction.TransactionId);
                // The decimal Amount is cast to double, so a value such as 0.1 is stored as its
                // nearest double.
                item.GetSum = (double)transaction.Amount;
                result.Add(item);
            }

            return result;
        }
    }
}
