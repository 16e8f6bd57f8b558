namespace GARTARO.Data.CS.DebitorDebt.Model
{
    using Newtonsoft.Json;
    using OBVEVO.Data;
    using System.Collections.Generic;
    using System.Linq;
    using static OBVEVO.Data.DeptorsDebtDS;

    /// <summary>
    /// Модель погашения.
    /// </summary>
    public class RepaynmentDebtorDebtModel
    {
        /// <summary>
        /// Получить или задать список транзакций, относящихся к погашению дебиторской задолженности.
        /// </summary>
        [JsonProperty("repaynmentList")]
        public List<RepaynmentInfo> RepaynmentList { get; set; } = new List<RepaynmentInfo>();

        /// <summary>
        /// Получить или задать сумму, указанную при внесенни погашения. При наличии транзакций соотвествующие суммы используются
        /// для преобразования этого свойства.
        /// </summary>
        [JsonProperty("repaynmentSumWithoutTransaction")]
        public double RepaynmentSumWithoutTransaction { get; set; }

        /// <summary>
        /// Получить общую сумму погашения с учетом транзакций.
        /// </summary>
        [JsonProperty("totalAmount")]
        public double TotalAmount => RepaynmentList.Sum(g => g.Sum) + RepaynmentSumWithoutTransaction;

        /// <summary>
        /// Получить модель погашения дебиторской задолженности из JSON. 
        /// </summary>
        /// <param name="repaynmentJson">Модель погашения в JSON.</param>
        /// <returns>Модель погашения дебиторской задолженности.</returns>
        public static RepaynmentDebtorDebtModel GetRepaynmentDebtorDebt(string repaynmentJson)
        {
            // Null and empty input both yield an empty model rather than a deserializer call.
            if (!string.IsNullOrEmpty(repaynmentJson))
            {
                // Returns null if the JSON text is the literal null.
                return JsonConvert.DeserializeObject<RepaynmentDebtorDebtModel>(repaynmentJson);
            }

            return new RepaynmentDebtorDebtModel();
        }

        /// <summary>
        /// Получить модель погашения дебиторской задолженности из строки таблицы DeptorsDebtRow и списка транзакций, связанных 
        /// с дебиторской задолженностью. 
        /// </summary>
        /// <param name="debtRow">Строка с дебиторской задолженностью.</param>
        /// <param name="transactions">Список транзакций, имеющие отношение к дебиторской задолженности.</param>
        /// <returns>Модель погашения дебиторской задолженности.</returns>
        public static RepaynmentDebtorDebtModel GetRepaynmentDebtorDebt(DeptorsDebtRow debtRow, IEnumerable<AccountDS.AccountTransactionRow> transactions)
        {
            RepaynmentDebtorDebtModel result = new RepaynmentDebtorDebtModel();

            // Only transactions linked to this debt count as repayments; rows marked is_debt_exact
            // are left out.
            var transactionRows = transactions.Where(transactionRow => !transactionRow.Isdebtor_debt_idNull()
                                                                       && transactionRow.debtor_debt_id == debtRow.ID
                                                                       && !transactionRow.is_debt_exact);

            // A null repaid amount on the row counts as zero.
            double sumRepaymnent = debtRow.Issum_repaid_debtorNull() ? 0 : debtRow.sum_repaid_debtor;
            double transactionSum = 0;

            foreach (var transaction in transactionRows)
            {
                var repaynment = new RepaynmentInfo();

                if (!transaction.Ispayment_dateNull())
                {
                    repaynment.Date = transaction.payment_date;
                }

                // Decimal to double may lose precision on very large or long-fraction amounts.
                repaynment.Sum = (double)transaction.amount;
                repaynment.IdIncome = transaction.transaction_id;

                transactionSum += repaynment.Sum;
                result.RepaynmentList.Add(repaynment);
            }

            // The hand-entered part is what the stored total exceeds the transactions by: stored
            // 1000 with transactions 300 and 200 leaves 500. If transactions reach or pass the
            // stored total, it stays 0, so TotalAmount never drops below the transaction sum.
            if (sumRepaymnent > 0 && sumRepaymnent > transactionSum)
            {
                result.RepaynmentSumWithoutTransaction = sumRepaymnent - transactionSum;
            }

            return result;
        }
    }
}
