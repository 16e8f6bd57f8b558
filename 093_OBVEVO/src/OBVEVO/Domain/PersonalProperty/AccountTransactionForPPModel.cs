/*
 * Carries one account transaction for JSON exchange under the camel-case names in its attributes;
 * the main-account flag is held as a string, not as a bool.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.PersonalProperty
{
    public class AccountTransactionForPPModel
    {
        [JsonProperty("transactionId")]
        public Guid TransactionId { get; set; }

        [JsonProperty("accountId")]
        public Guid AccountId { get; set; }

        [JsonProperty("transactionType")]
        public int TransactionType { get; set; }

        [JsonProperty("transactionTypeText")]
        public string TransactionTypetext { get; set; }

        [JsonProperty("isAccountMain")]
        public string IsAccountMain { get; set; }
    }
}
