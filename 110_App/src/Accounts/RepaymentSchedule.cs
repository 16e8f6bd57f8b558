/*
 * Records what one debtor has repaid: RepaymentItem entries plus a sum not backed by any
 * transaction, with TotalAmount adding the two. FromJson restores a serialized schedule.
 * FromPayments builds one from a debtor row and its transaction rows, and tops the extra sum up to
 * the debtor's Ceiling.
 */
using System;
using System.Linq;
using DebtorsRow = CreditorRegistry.DebtorsDataSet.DebtorsRow;
using TransactionRow = DataSync.AccountDataSet.TransactionRow;

namespace Accounts
{
    /// <summary>
    /// Взыскано по репортеру.
    /// </summary>
    public class RepaymentSchedule
    {
        private double repaymentSumWithoutTransaction;

        /// <summary>
        /// The initializer gives each new schedule an empty list, so FromPayments can call Add and
        /// TotalAmount can call Sum without a null check.
        /// </summary>
        [Newtonsoft.Json.JsonIgnoreAttribute]
        private System.Collections.Generic.List<RepaymentItem> repaymentList = new System.Collections.Generic.List<RepaymentItem>();

        /// <summary>
        /// Данные о произведённых в репортёре выплатах.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("repaynmentList")]
        public System.Collections.Generic.List<RepaymentItem> RepaymentList
        {
            get
            {
                return repaymentList;
            }

            set
            {
                repaymentList = value;
            }
        }

        /// <summary>
        /// Взыскано сверх суммы поступлений.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("repaynmentSumWithoutTransaction")]
        public double RepaymentSumWithoutTransaction
        {
            get
            {
                return repaymentSumWithoutTransaction;
            }

            set
            {
                repaymentSumWithoutTransaction = value;
            }
        }

        /// <summary>
        /// Возвращает сумму все выплат.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("totalAmount")]
        public double TotalAmount
        {
            get
            {
                // Computed on each read and written to JSON, but with no setter it is never read
                // back from JSON. Example: items of 300 and 200 plus 500 extra give 1000.
                return this.RepaymentList.Sum((RepaymentItem item) => item.GetSum) + this.RepaymentSumWithoutTransaction;
            }
        }

        /// <summary>
        /// Получает данные из json.
        /// </summary>
        /// <param name="json">Строка в зарезервированном формате.</param>
        public static RepaymentSchedule FromJson(string json)
        {
            // Null or empty input yields a fresh empty schedule instead of calling the
            // deserializer.
            if (!string.IsNullOrEmpty(json))
            {
                return Newtonsoft.Json.JsonConvert.DeserializeObject<RepaymentSchedule>(json);
            }

            return new RepaymentSchedule();
        }

        /// <summary>
        /// Возвращает данные о произведённых поступлениях по должнику.
        /// </summary>
        public static RepaymentSchedule FromPayments(DebtorsRow debtor, System.Collections.Generic.IEnumerable<TransactionRow> transactions)
        {
            RepaymentSchedule result = new RepaymentSchedule();
            // Keeps rows where aP() and N are false and m equals the debtor's RecordId.
            System.Collections.Generic.IEnumerable<TransactionRow> payments = System.Linq.Enumerable.Where(transactions, (TransactionRow t) => !t.aP() && t.m == debtor.RecordId && !t.N);
            // A null Ceiling counts as 0, which turns off the top-up below.
            double ceiling = ((!debtor.IsCeilingNull()) ? debtor.Ceiling : 0d);
            double paid = 0d;
            foreach (TransactionRow payment in payments)
            {
                RepaymentItem item = new RepaymentItem();
                // When aG() is true, Date stays null.
                if (!payment.aG())
                {
                    item.Date = new System.Nullable<System.DateTime>(payment.I);
                }

                item.GetSum = (double)payment.Fee;
                item.GetIncomeId = new System.Nullable<System.Guid>(payment.TransactionId);
                paid += item.GetSum;
                result.RepaymentList.Add(item);
            }

            // Tops up only when a positive ceiling exceeds the paid total. A ceiling of 1000 with
            // payments of 300 and 200 gives 500 extra, so TotalAmount equals the ceiling; a paid
            // total of 1200 leaves the extra at 0.
            if (ceiling > 0.0 && ceiling > paid)
            {
                result.RepaymentSumWithoutTransaction = ceiling - paid;
            }

            return result;
        }
    }
}
