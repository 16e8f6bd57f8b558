/*
 * Holds split-generation choices: SelectedNumbers defaults to {1}, FromCount defaults to 1, and
 * ProcedureCount is never serialized.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.MassReport.Settings
{
    public class SplitGenerationModel
    {
        [JsonIgnore]
        public int ProcedureCount { get; set; }
        [JsonProperty("selectedNumbers")]
        public int[] SelectedNumbers { get; set; } = { 1 };
        [JsonProperty("fromCount")]
        public int FromCount { get; set; } = 1;
    }
}
