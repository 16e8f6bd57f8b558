/*
 * Defaults select number 1 of 1; ProcedureCount is ignored by JSON, so it stays 0 after
 * deserialization until code sets it.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.MassReport.Settings
{
    public class SplitGenerationModel
    {
        [JsonProperty("selectedNumbers")]
        public int[] SelectedNumbers { get; set; } = new int[] { 1 };

        [JsonProperty("fromCount")]
        public int FromCount { get; set; } = 1;

        [JsonIgnore]
        public int ProcedureCount { get; set; }
    }
}
