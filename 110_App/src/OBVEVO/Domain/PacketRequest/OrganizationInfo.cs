/*
 * Identifies an organization by title, short title, address, UID, INN and OGRN, plus an IsPerson
 * flag; the identifiers are strings, so leading zeros survive.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest
{
    public class OrganizationInfo
    {
        [JsonProperty("title")]
        public string Title { get; set; }

        [JsonProperty("shortTitle")]
        public string ShortTitle { get; set; }

        [JsonProperty("address")]
        public string Address { get; set; }

        [JsonProperty("uid")]
        public string UID { get; set; }

        [JsonProperty("inn")]
        public string INN { get; set; }

        [JsonProperty("ogrn")]
        public string OGRN { get; set; }

        [JsonProperty("isPerson")]
        public bool IsPerson { get; set; }
    }
}
