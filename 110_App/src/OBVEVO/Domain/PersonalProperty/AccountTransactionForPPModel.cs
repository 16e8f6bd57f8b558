using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.PersonalProperty
{
    /// <summary>
    /// A transaction on a debtor's personal account as exchanged in JSON.
    /// </summary>
    public class AccountTransactionForPPModel
    {
        /// <summary>
        /// ID транзакции
        /// </summary>
        [JsonProperty("transactionId")]
        public Guid TransactionId { get; set; }
        /// <summary>
        /// ID личного счета должника
        /// </summary>
        [JsonProperty("accountId")]
        public Guid AccountId { get; set; }
        /// <summary>
        /// Тип транзакции
        /// </summary>
        [JsonProperty("transactionType")]
        public int TransactionType { get; set; }
        /// <summary>
        /// Текст типа транзакции
        /// </summary>
        [JsonProperty("transactionTypeText")]
        public string TransactionTypetext { get; set; }
        
        /// <summary>
        /// Признак того, что счет был основным на текущий момент во
        /// время какой-либо транзакции
        /// </summary>
        [JsonProperty("isAccountMain")]
        public string IsAccountMain { get; set; }

    }
}
