/*
 * Maps an address object whose JSON keys are Cyrillic. The postal index and house parts are plain
 * strings, while subject, area, city and street are DebtorAddressField objects that carry an
 * identifier next to their text. AddressString holds the whole address as one line.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor.DebtorData
{
    public class DebtorAddress
    {
        [JsonProperty("индекс")]
        public string PostIndex { get; set; }

        [JsonProperty("субъект")]
        public DebtorAddressField Subject { get; set; }

        [JsonProperty("район")]
        public DebtorAddressField Area { get; set; }

        [JsonProperty("город")]
        public DebtorAddressField City { get; set; }

        [JsonProperty("улица")]
        public DebtorAddressField Street { get; set; }

        [JsonProperty("дом")]
        public string House { get; set; }

        [JsonProperty("корпус")]
        public string Building { get; set; }

        [JsonProperty("квартира")]
        public string Housing { get; set; }

        [JsonProperty("полныйАдрес")]
        public string AddressString { get; set; }
    }

    /// <summary>
    /// Pairs an identifier with display text; both are strings, and either may be null.
    /// </summary>
    public class DebtorAddressField
    {
        [JsonProperty("id")]
        public string Id { get; set; }

        [JsonProperty("text")]
        public string Text { get; set; }
    }
}
