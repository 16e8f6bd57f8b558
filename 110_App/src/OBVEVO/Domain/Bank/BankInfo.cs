/*
 * JSON model of a bank's details, where JsonProperty maps the lowercase payload keys, such as
 * korrschet, onto the properties.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Bank
{
    public class BankInfo
    {
        [JsonProperty("bankContactId")]
        public string ContactId { get; set; }

        [JsonProperty("bankName")]
        public string Name { get; set; }

        [JsonProperty("inn")]
        public string INN { get; set; }

        [JsonProperty("ogrn")]
        public string OGRN { get; set; }

        [JsonProperty("kpp")]
        public string KPP { get; set; }

        /// <summary>
        /// БИК
        /// </summary>
        [JsonProperty("bik")]
        public string BIK { get; set; }

        [JsonProperty("korrschet")]
        public string CorrespodentAccount { get; set; }

        [JsonProperty("address")]
        public string Address { get; set; }

        [JsonProperty("addressf")]
        public string Addressf { get; set; }

        [JsonProperty("director")]
        public string Director { get; set; }

        /// <summary>
        /// Возвращает true, если набор данных о банке пустой.
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                // Only the contact id and the name decide emptiness, so a record with just INN or
                // BIK filled still counts as empty.
                return string.IsNullOrEmpty(ContactId) && string.IsNullOrEmpty(Name);
            }
        }
    }
}
