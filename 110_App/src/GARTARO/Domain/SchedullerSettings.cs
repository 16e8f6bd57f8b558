/*
 * Holds scheduler display and sync switches, serialized by Newtonsoft.Json under camelCase names;
 * each flag stays false when the JSON leaves it out.
 */
namespace GARTARO.Domain
{
    using Newtonsoft.Json;
    
    public class SchedullerSettings
    {
        [JsonProperty("showCompleteTasks")]
        public bool ShowCompleteTasks { get; set; }

        [JsonProperty("syncAssembly")]
        public bool SyncAssembly { get; set; }

        [JsonProperty("syncCourtDates")]
        public bool SyncCourtDates { get; set; }

        [JsonProperty("syncTrades")]
        public bool SyncTrades { get; set; }

        [JsonProperty("syncOther")]
        public bool SyncOther { get; set; }
    }
}
