/*
 * Identifies a person by id, SNILS, INN and a boolean sex flag, with full and short names as
 * Declension<string> and a PassportInfo. The three object properties start as fresh instances, so
 * they are non-null unless JSON sets them to null; SpouseInfo extends this type.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.JuridicalPerson.Management;
using OBVEVO.Domain.PassportDocument;

namespace OBVEVO.Domain.PacketRequest
{
    public class PersonInfo
    {
        [JsonProperty("personId")]
        public string PersonId { get; set; }

        [JsonProperty("snils")]
        public string SNILS { get; set; }

        [JsonProperty("inn")]
        public string INN { get; set; }

        [JsonProperty("sex")]
        public bool Sex { get; set; }

        [JsonProperty("fullNames")]
        public Declension<string> FullNames { get; set; } = new Declension<string>();

        [JsonProperty("shortNames")]
        public Declension<string> ShortNames { get; set; } = new Declension<string>();

        [JsonProperty("passport")]
        public PassportInfo Passport { get; set; } = new PassportInfo();
    }
}
