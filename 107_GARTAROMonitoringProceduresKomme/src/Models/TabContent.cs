/*
 * Bundles a list of procedures with a count and an offset under the camelCase JSON keys
 * procedures, count and offset.
 */
namespace GARTARO.MonitoringProcedures.KommersantMessages.Models
{
    using System.Collections.Generic;
    using Newtonsoft.Json;

    public class TabContent
    {
        [JsonProperty("procedures")]
        public List<ProcedureInfo> Procedures { get; set; }

        [JsonProperty("count")]
        public int Count { get; set; }

        [JsonProperty("offset")]
        public int Offset { get; set; }
    }
}
