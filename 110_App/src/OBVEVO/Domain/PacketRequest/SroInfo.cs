/*
 * Holds a number, INN and OGRN, full and short names as Declension<string>, and an AddressModel;
 * the three object properties start as fresh instances, so they are non-null unless JSON sets them
 * to null.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Declension;

namespace OBVEVO.Domain.PacketRequest
{
    public class SroInfo
    {
        [JsonProperty("number")]
        public string Number { get; set; }

        [JsonProperty("inn")]
        public string INN { get; set; }

        [JsonProperty("ogrn")]
        public string OGRN { get; set; }

        [JsonProperty("fullNames")]
        public Declension<string> FullNames { get; set; } = new Declension<string>();

        [JsonProperty("shortNames")]
        public Declension<string> ShortNames { get; set; } = new Declension<string>();

        [JsonProperty("address")]
        public AddressModel Address { get; set; } = new AddressModel();
    }
}
