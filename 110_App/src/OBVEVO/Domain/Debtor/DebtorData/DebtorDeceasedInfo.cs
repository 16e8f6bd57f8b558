/*
 * Holds death data read from Cyrillic-keyed JSON; all dates stay unparsed strings, and
 * Deregistred, a non-nullable bool, reads as false when its key is absent.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor.DebtorData
{
    public class DebtorDeceasedInfo
    {
        [JsonProperty("снятСРегистрации")]
        public bool Deregistred { get; set; }

        [JsonProperty("датаСмерти")]
        public string DateOfDeath { get; set; }

        [JsonProperty("серияСвидОСмерти")]
        public string DeceasedInfoSeries { get; set; }

        [JsonProperty("номерСвидОСмерти")]
        public string DeceasedInfoNumber { get; set; }

        [JsonProperty("датаСвидОСмерти")]
        public string DeceasedInfoGivenDate { get; set; }
    }
}
