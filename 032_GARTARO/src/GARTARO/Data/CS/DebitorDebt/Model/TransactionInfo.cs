namespace GARTARO.Data.CS.DebitorDebt.Model
{
    using Newtonsoft.Json;
    using OBVEVO.Data;
    using System;

    /// <summary>
    /// Класс, хранящий информацию о транзакции.
    /// </summary>
    public class TransactionInfo
    {
        /// <summary>
        /// Получить или установить значение, указывающее на выбранный или нет объект.
        /// </summary>
        [JsonProperty("selected")]
        public bool Selected { get; set; }

        /// <summary>
        /// Получить или установить идентификатор транзакции.
        /// </summary>
        [JsonProperty("transactionId")]
        public Guid TransactionId { get; set; }

        /// <summary>
        /// Получить или установить дату проведения транзакции.
        /// </summary>
        /// <remarks>В JSON отдается только дата, без времени.</remarks>
        [JsonProperty("paymentDate")]
        [JsonConverter(typeof(JsonConvertorAddition.DateConverter))]
        public DateTime? PaymentDate { get; set; }

        /// <summary>
        /// Получить или установить данные о счете или контрагенте - плательщике по ДС.
        /// </summary>
        [JsonProperty("contactName")]
        public string ContactName { get; set; }

        /// <summary>
        /// Получить или установить сумму транзакции.
        /// </summary>
        [JsonProperty("amount")]
        public decimal Amount { get; set; }

        /// <summary>
        /// Получить информацию о транзакции из строки таблицы AccountTransaction.
        /// </summary>
        /// <param name="transactionRow">Строка с транзакцией.</param>
        /// <param name="selected">Значение, указавающее на то, была ли выбрана транзакция.</param>
        public static TransactionInfo GetTransactionInfo(AccountDS.AccountTransactionRow transactionRow, bool selected = false)
        {
            // Builds one screen item from a transaction row; selected defaults to false so fresh
            // lists start unticked.
            TransactionInfo result = new TransactionInfo();
            result.Selected = selected;
            result.TransactionId = transactionRow.transaction_id;

            if (!transactionRow.Ispayment_dateNull())
            {
                // Left null when the row has no payment date, since reading a null typed column
                // throws.
                result.PaymentDate = transactionRow.payment_date;
            }

            // A missing payer becomes an empty string so the screen never gets null.
            result.ContactName = transactionRow.IspayerNull() ? string.Empty : transactionRow.payer;
            // Amount stays decimal here; conversion to double happens only when a repayment is
            // built.
            result.Amount = transactionRow.amount;

            return result;
        }
    }
}
