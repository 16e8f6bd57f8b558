using Newtonsoft.Json;

namespace OBVEVO.Domain.Creditor
{
    /// <summary>
    /// The flag and Requisites are separate, so a reader should check both, because the flag alone
    /// doesn't guarantee a non-null Requisites.
    /// </summary>
    public class CreditorRequisiteResponse
    {
        /// <summary>
        /// Признак наличия банковских реквизитов
        /// </summary>
        [JsonProperty("isBankRequisites")]
        public bool IsBankRequistites { get; set; }

        /// <summary>
        /// Банковские реквизиты кредитора
        /// </summary>
        [JsonProperty("requisites")]
        public CreditorBankRequisites Requisites { get; set; }
    }
}
