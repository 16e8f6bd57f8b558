/*
 * Holds one passport's series, number, issuer, issuer code and issue date, all as strings mapped
 * from Cyrillic JSON keys.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor.DebtorData
{
    public class DebtorPassport
    {
        [JsonProperty("серия")]
        public string Serial { get; set; }

        [JsonProperty("номер")]
        public string Number { get; set; }

        [JsonProperty("выдан")]
        public string GivenBy { get; set; }

        [JsonProperty("код")]
        public string GivenCode { get; set; }

        [JsonProperty("дата")]
        public string GivenDate { get; set; }
    }
}
