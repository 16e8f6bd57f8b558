/*
 * Keeps the debtor's name in nominative and genitive case; both start as empty strings, not null.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Info
{
    public class DebtorNameCase
    {
        [JsonProperty("именительный")]
        public string Nominative { get; set; } = string.Empty;
        [JsonProperty("родительный")]
        public string Genitive { get; set; } = string.Empty;
    }
}
