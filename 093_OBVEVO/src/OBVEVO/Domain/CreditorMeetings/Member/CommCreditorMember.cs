/*
 * Creditor-meeting participant that adds the person's last, first and middle names and the
 * creditor's name to CreditorMember; each starts as an empty string rather than null.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Member
{    
    public class CommCreditorMember : CreditorMember
    {
        [JsonProperty("участникФамилия")]
        public string LastName { get; set; } = string.Empty;
        
        [JsonProperty("участникИмя")]
        public string FirstName { get; set; } = string.Empty;
        
        [JsonProperty("участникОтчество")]
        public string MiddleName { get; set; } = string.Empty;
        
        [JsonProperty("наименованиеКредитора")]
        public string CreditorName { get; set; } = string.Empty;
    }
}
