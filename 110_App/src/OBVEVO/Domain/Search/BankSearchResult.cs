/*
 * Receives one bank found by a search, bound by Json.NET to lowercase and snake_case keys. Names,
 * registration numbers, city and address come as strings, together with the BIK and correspondent
 * account.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Search
{
    public class BankSearchResult
    {
        [JsonProperty("id")]
        public string Id { get; set; }

        [JsonProperty("title")]
        public string Title { get; set; }

        /// <summary>
        /// The short title comes under the key "stitle", and BIK and CorrespondentAccount under
        /// "bank_bik" and "bank_korrschet".
        /// </summary>
        [JsonProperty("stitle")]
        public string ShortTitle { get; set; }

        [JsonProperty("inn")]
        public string INN { get; set; }

        [JsonProperty("ogrn")]
        public string OGRN { get; set; }

        [JsonProperty("city")]
        public string City { get; set; }

        [JsonProperty("address")]
        public string Address { get; set; }

        /// <summary>
        /// The "is_structured" flag carries the same key as BankRequisites.IsStructured in the
        /// contact result.
        /// </summary>
        [JsonProperty("is_structured")]
        public bool IsStructured { get; set; }

        [JsonProperty("bank_bik")]
        public string BIK { get; set; }

        [JsonProperty("bank_korrschet")]
        public string CorrespondentAccount { get; set; }
    }
}
