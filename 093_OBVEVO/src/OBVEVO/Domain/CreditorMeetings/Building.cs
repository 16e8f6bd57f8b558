/*
 * Maps a building's id, name and address to and from JSON, using Newtonsoft.Json with snake_case
 * property names.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings
{
    public class Building
    {
        [JsonProperty("building_id")]
        public System.Guid Id { get; set; }
        [JsonProperty("building_name")]
        public string Name { get; set; }
        [JsonProperty("building_address")]
        public string Address { get; set; }
    }
}
