/*
 * Maps a building's id, name and address to the JSON keys building_id, building_name and
 * building_address for Newtonsoft serialization.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings
{
    public class Building
    {
        [JsonProperty("building_id")]
        public Guid Id { get; set; }
        
        [JsonProperty("building_name")]
        public String Name { get; set; }
        
        [JsonProperty("building_address")]
        public String Address { get; set; }
    }
}
