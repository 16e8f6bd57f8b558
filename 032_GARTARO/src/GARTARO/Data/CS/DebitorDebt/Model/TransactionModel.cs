namespace GARTARO.Data.CS.DebitorDebt.Model
{
    using Newtonsoft.Json;
    using OBVEVO.Data;
    using System.Collections.Generic;
    using System.Linq;
    using System;

    /// <summary>
    /// Модель транзакции.
    /// </summary>
    public class TransactionModel
    {
        /// <summary>
        /// Получить или задать список транзакций.
        /// </summary>
        [JsonProperty("transactionList")]
        public List<TransactionInfo> TransactionList { get; set; }

        /// <summary>
        /// Получить модель транзакции из строки с транзакций.
        /// </summary>
        /// <param name="transactions">Строки с транзакциями для указанного предпринимателя.</param>
        /// <returns>Модель транзакции.</returns>
        public static TransactionModel GetTransactionModel(IEnumerable<AccountDS.AccountTransactionRow> transactions)
        {
            TransactionModel result = new TransactionModel();
            result.TransactionList = new List<TransactionInfo>();

            // Lists only transactions not yet tied to a debt: a null or empty debt id both mean
            // unassigned. Newest first; rows without a payment date take DateTime.MinValue and so
            // go last.
            foreach (var transactionRow in transactions.Where(g => g.Isdebtor_debt_idNull() || g.debtor_debt_id == Guid.Empty).OrderByDescending(g => g.Ispayment_dateNull() ? DateTime.MinValue : g.payment_date))
            {
                result.TransactionList.Add(TransactionInfo.GetTransactionInfo(transactionRow));
            }

            return result;
        }
    }
}
