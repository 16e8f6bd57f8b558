/*
 * Holds one heir of the debtor for JSON exchange: name parts, birth data, identifiers, and nested
 * address, passport and certificate objects that start non-null. Id is a string here, unlike the
 * Guid used by Dependent.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.DebtorFamily.Heirs
{
    public class DebtorHeir
    {
        [JsonProperty("id")]
        public string Id { get; set; }

        [JsonProperty("lastName")]
        public string LastName { get; set; }

        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        /// <summary>
        /// Kept as text, so no date format is checked.
        /// </summary>
        [JsonProperty("birthDate")]
        public string BirthDate { get; set; }

        [JsonProperty("birthPlace")]
        public string BirthPlace { get; set; }

        [JsonProperty("isMale")]
        public bool IsMale { get; set; } = true;

        [JsonProperty("inn")]
        public string Inn { get; set; }

        [JsonProperty("snils")]
        public string Snils { get; set; }
        
        [JsonProperty("address")]
        public HeirAddress Address { get; set; } = new HeirAddress();

        [JsonProperty("passport")]
        public HeirPassport Passport { get; set; } = new HeirPassport();

        [JsonProperty("certificate")]
        public HeirCert Certificate { get; set; } = new HeirCert();
    }
}
