/*
 * Flat form of an address: every component is a plain string under a capitalised Russian key, with
 * Region where ManagerAddress has a subject, plus the full address text under a lowercase key.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Manager.ManagerData
{
    public class ManagerAddressPart
    {
        [JsonProperty("Индекс")]
        public string PostIndex { get; set; }
        [JsonProperty("Район")]
        public string Area { get; set; }
        [JsonProperty("Регион")]
        public string Region { get; set; }
        [JsonProperty("Город")]
        public string City { get; set; }
        [JsonProperty("Улица")]
        public string Street { get; set; }
        [JsonProperty("Дом")]
        public string House { get; set; }
        [JsonProperty("Корпус")]
        public string Building { get; set; }
        [JsonProperty("Квартира")]
        public string Housing { get; set; }
        [JsonProperty("полныйАдрес")]
        public string AddressString { get; set; }
    }
}
