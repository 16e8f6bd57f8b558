/*
 * Mark definition used by both the database layer and the editor page; its JSON names are
 * camelCase, and ToString returns the name.
 */
using Newtonsoft.Json;

namespace GARTARO.MailMark.Model
{
    public class MailMarkModel
    {
        [JsonProperty("codeNumber")]
        public short CodeNumber { get; set; }

        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("colorCode")]
        public string ColorCode { get; set; }

        public override string ToString() => Name;
    }
}
