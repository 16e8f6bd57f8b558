/*
 * Short summary of a meeting as exchanged in JSON: its id and date are always written, while
 * IsAbsentee, IsCurrent, IsRepeated and BuildingName are left out when null. For the bool?
 * members, DefaultValueHandling.Ignore compares against null, so false is still emitted.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings
{    
    public class ShortMeeting
    {
        [JsonProperty("assembly_id")]
        public Guid Id { get; set; }
        [JsonProperty("assembly_date")]
        public DateTime MeetingDate { get; set; }
        [JsonProperty("is_absentee", NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore)]
        public bool? IsAbsentee { get; set; }
        [JsonProperty("is_current", NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore)]
        public bool? IsCurrent { get; set; }
        [JsonProperty("наименованиеОбъекта", NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore)]
        public string BuildingName { get; set; }
        [JsonProperty("is_repeated", NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore)]
        public bool? IsRepeated { get; set; }
    }
}
