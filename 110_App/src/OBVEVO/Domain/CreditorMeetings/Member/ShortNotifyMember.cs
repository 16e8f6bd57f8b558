/*
 * Compact notification entry: a member id, which may be null, and whether that member is selected.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Member
{
    public class ShortNotifyMember
    {
        [JsonProperty("id")]
        public Guid? Id {get; set;}

        [JsonProperty("выбран")]
        public bool IsChecked { get; set; }
    }
}
