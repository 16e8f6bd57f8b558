/*
 * Committee member record: CreditorMember plus participant name parts and creditor name, each
 * starting as an empty string, so missing JSON keys give "" instead of null.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.CreditorMeetings.Converters;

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
