/*
 * Scheduler flags read from and written to JSON with Newtonsoft.Json under the camelCase keys
 * given by JsonProperty.
 */
using Newtonsoft.Json;

namespace GARTARO.Domain
{
    public class SchedullerSettings
    {
        /// <summary>
        /// The JSON key comes from the attribute string, not the property name. If the key is
        /// missing, the flag stays false.
        /// </summary>
        [JsonProperty("showCompleteTasks")]
        public bool ShowCompleteTasks { set; get; }

        [JsonProperty("syncAssembly")]
        public bool SyncAssembly { set; get; }
        [JsonProperty("syncCourtDates")]
        public bool SyncCourtDates { set; get; }
        [JsonProperty("syncTrades")]
        public bool SyncTrades { set; get; }
        [JsonProperty("syncOther")]
        public bool SyncOther { set; get; }

    }
}
