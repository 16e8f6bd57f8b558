/*
 * Uses the same JSON keys as CreditorRepresentative but leaves out the procedure and debtor ids
 * and keeps identifiers as plain strings, so no Guid parsing happens.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings
{
    public class CreditorRepresentativeRegister
    {
        [JsonProperty("representativeId")]
        public string Id { get; set; }

        [JsonProperty("creditorContactId")]
        public string CreditorContactId { get; set; }

        [JsonProperty("fullName")]
        public string FullName { get; set; }

        [JsonProperty("document")]
        public string Document { get; set; }

        [JsonProperty("status")]
        public int Status { get; set; }
    }
}
