/*
 * Maps a Russian-keyed JSON address: subject, area, city and street each arrive as a
 * ManagerAddressField id/text pair, while the index, house, building and the remaining part are
 * plain strings.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Manager.ManagerData
{
    public class ManagerAddress
    {
        [JsonProperty("индекс")]
        public string PostIndex { get; set; }
        [JsonProperty("субъект")]
        public ManagerAddressField Subject { get; set; }
        [JsonProperty("район")]
        public ManagerAddressField Area { get; set; }
        [JsonProperty("город")]
        public ManagerAddressField City { get; set; }
        [JsonProperty("улица")]
        public ManagerAddressField Street { get; set; }
        [JsonProperty("дом")]
        public string House { get; set; }
        [JsonProperty("корпус")]
        public string Building { get; set; }
        [JsonProperty("квартира")]
        public string Housing { get; set; }
        /// <summary>
        /// The full address text is stored next to the parts; nothing here keeps the two
        /// consistent.
        /// </summary>
        [JsonProperty("полныйАдрес")]
        public string AddressString { get; set; }
    }
}
