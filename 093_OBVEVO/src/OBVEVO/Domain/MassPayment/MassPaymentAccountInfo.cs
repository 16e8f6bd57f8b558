using System;
using Newtonsoft.Json;


namespace OBVEVO.Domain.MassPayment
{
    /// <summary>
    /// Single account offered as a payment source for mass repayment, serialized with camelCase
    /// JSON names.
    /// </summary>
    public class MassPaymentAccountInfo
    {
        /// <summary>
        /// Наименование банка
        /// </summary>
        [JsonProperty("bankName")]
        public string BankName { get; set; }

        /// <summary>
        /// Идентификатор счета
        /// </summary>
        [JsonProperty("id")]
        public Guid Id { get; set; }

        /// <summary>
        /// Номер счета
        /// </summary>
        [JsonProperty("accountNumber")]
        public string AccountNumber { get; set; }

        /// <summary>
        /// Признак осн.счета
        /// </summary>
        [JsonProperty("isMain")]
        public bool IsMain { get; set; }
    }
}
