/*
 * Models the debtor's spouse for JSON exchange: name, birth data, identifiers, a nested passport
 * and address, a list of previous full names, and optional death, marriage-contract, marriage and
 * divorce records. Only PreviousFio is initialized, to an empty list, so every other nested object
 * is null until set and must be checked before use.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.PassportDocument;
using System.Collections.Generic;

namespace OBVEVO.Domain.DebtorFamily.Spouse
{
    public class Spouse
    {
        [JsonProperty("lastName")]
        public string LastName { get; set; }

        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        [JsonProperty("passport")]
        public SpousePassport Passport { get; set; }

        [JsonProperty("birthDate")]
        public string BirthDate { get; set; }

        [JsonProperty("birthPlace")]
        public string BirthPlace { get; set; }

        [JsonProperty("inn")]
        public string INN { get; set; }

        [JsonProperty("snils")]
        public string SNILS { get; set; }

        [JsonProperty("address")]
        public SpouseAddress Address { get; set; }

        [JsonProperty("previousFio")]
        public IList<SpousePreviousFio> PreviousFio { get; set; } = new List<SpousePreviousFio>();

        [JsonProperty("id")]
        public string ID { get; set; }

        [JsonProperty("deathDataEntry")]
        public SpouseDeathDataEntryModel DeathDataEntry { get; set; }

        [JsonProperty("marriageContract")]
        public MarriageContract MarriageContract { get; set; }

        [JsonProperty("marriageCert")]
        /// <summary>
        /// Информация о о регистрации актов гражданского состояния -брака
        /// </summary>
        public CertificateInfo MarriageCert { get; set; }

        [JsonProperty("divorceCert")]
        /// <summary>
        /// Информация о регистрации актов гражданского состояния - разводе
        /// </summary>
        public CertificateInfo DivorceCert { get; set; }
    }
}
