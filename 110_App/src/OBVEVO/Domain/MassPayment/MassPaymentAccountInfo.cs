/*
 * Holds one payment account as a JSON record; the JsonProperty attributes fix the camelCase keys,
 * so renaming a C# property leaves the wire format unchanged.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.MassPayment
{
    public class MassPaymentAccountInfo
    {
        [JsonProperty("bankName")]
        public string BankName { get; set; }

        [JsonProperty("id")]
        public Guid Id { get; set; }

        [JsonProperty("accountNumber")]
        public string AccountNumber { get; set; }

        [JsonProperty("isMain")]
        public bool IsMain { get; set; }
    }
}
