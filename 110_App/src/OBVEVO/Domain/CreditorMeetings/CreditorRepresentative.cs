/*
 * Holds one creditor representative record, linked by Guid to a procedure, a debtor and a creditor
 * contact, and maps each property to its JSON key through JsonProperty.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings
{
    public class CreditorRepresentative
    {
        /// <summary>
        /// The Id is read and written under the key representativeId, not id.
        /// </summary>
        [JsonProperty("representativeId")]
        public Guid Id { get; set; }

        [JsonProperty("manProcId")]
        public Guid ManProcId { get; set; }

        [JsonProperty("debtorId")]
        public Guid DebtorId { get; set; }

        [JsonProperty("creditorContactId")]
        public Guid CreditorContactId { get; set; }

        [JsonProperty("fullName")]
        public string FullName { get; set; }

        [JsonProperty("document")]
        public string Document { get; set; }

        [JsonProperty("status")]
        public int Status { get; set; }
    }
}
