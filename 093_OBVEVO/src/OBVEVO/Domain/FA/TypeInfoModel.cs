/*
 * JSON pair of a type text and a note, both defaulting to empty strings.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.FA
{
    public class TypeInfoModel
    {
        [JsonProperty("typeText")]
        public string TypeText { get; set; } = string.Empty;

        [JsonProperty("info")]
        public string Info { get; set; } = string.Empty;
    }
}
