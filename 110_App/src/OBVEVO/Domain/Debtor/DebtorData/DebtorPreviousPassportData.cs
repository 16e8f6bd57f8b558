/*
 * Adds birth date and birth place, both as strings, to the passport wrapper for an earlier
 * passport.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor.DebtorData
{
    public class DebtorPreviousPassportData:DebtorPassportData
    {
        [JsonProperty("датаРожд")]
        public string BirthDate { get; set; }

        [JsonProperty("местоРожд")]
        public string BirthPlace { get; set; }
    }
}
