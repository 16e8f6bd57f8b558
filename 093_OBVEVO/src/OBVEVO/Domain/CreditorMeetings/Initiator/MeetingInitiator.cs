/*
 * Describes who called the meeting: an id, an InitiatorType, and optional name parts and sex for
 * JSON exchange. Name fields and Sex are left out of the output when null, so an initiator known
 * only by its type writes just id and initiatorType. IsCreditor is computed from InitiatorType on
 * each read and never stored.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Initiator
{
    public class MeetingInitiator
    {
        [JsonProperty(PropertyName = "id")]
        public string Id { get; set; }
        [JsonProperty(PropertyName = "initiatorType")]
        public InitiatorType InitiatorType { get; set; }
        /// <summary>
        /// Missing keys read back as null through IgnoreAndPopulate, since no DefaultValue is
        /// declared.
        /// </summary>
        [JsonProperty(PropertyName = "fullName", DefaultValueHandling= DefaultValueHandling.IgnoreAndPopulate, NullValueHandling= NullValueHandling.Ignore)]
        public string FullName { get; set; }
        [JsonProperty(PropertyName = "shortName", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string ShortName { get; set; }
        [JsonProperty(PropertyName = "lastName", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string LastName { get; set; }
        [JsonProperty(PropertyName = "firstName", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string FirstName { get; set; }
        [JsonProperty(PropertyName = "middleName", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string MiddleName { get; set; }
        /// <summary>
        /// Three-state: null means unset and is not written, while true and false both are.
        /// </summary>
        [JsonProperty(PropertyName = "sex", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public bool? Sex { get; set; }
        /// <summary>
        /// A creditor (person or company) started the meeting; not part of the JSON.
        /// </summary>
        [JsonIgnore]
        public bool IsCreditor => InitiatorType == InitiatorType.CreditorPerson || InitiatorType == InitiatorType.CreditorCompany;
    }
}
