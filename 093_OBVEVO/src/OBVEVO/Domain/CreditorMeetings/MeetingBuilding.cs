/*
 * Holds the same three fields as Building, but the name and address use Russian JSON keys while
 * the id keeps "building_id".
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings
{
    public class MeetingBuilding
    {
        [JsonProperty("building_id")]
        public Guid Id { get; set; }
        [JsonProperty("наименованиеОбъекта")]
        public string Name { get; set; }
        [JsonProperty("адресОбъекта")]
        public string Address { get; set; }
    }
}
