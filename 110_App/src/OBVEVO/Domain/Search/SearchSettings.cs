/*
 * Holds the search service settings read from JSON: token, URL, support and availability flags and
 * a version string. MimelioServer is marked JsonIgnore, so it is neither read from nor written to
 * JSON and must be set in code.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Search
{
    public class SearchSettings
    {
        [JsonProperty("token")]
        public string Token { get; set; }

        [JsonProperty("searchUrl")]
        public string SearchUrl { get; set; }

        [JsonProperty("supportIsActive")]
        public bool SupportIsActive { get; set; }

        [JsonProperty("searchAvailable")]
        public bool SearchAvailable { get; set; }

        [JsonProperty("version")]
        public string Version { get; set; }

        [JsonIgnore]
        public string MimelioServer { get; set; }
    }
}
