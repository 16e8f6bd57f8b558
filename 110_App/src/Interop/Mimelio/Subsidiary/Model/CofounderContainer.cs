/*
 * Json.NET target for a reply that holds a list of CofounderData under result. The top level and
 * the nested result each have their own error string, and id maps to a nullable number that stays
 * null when absent.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace Interop.Mimelio.Subsidiary.Model
{
    internal class CofounderContainer
    {
        public ResultContainer result { get; set; }

        [JsonProperty(PropertyName = "id")]
        public uint? Id { get; set; }

        public string error { get; set; }

        internal class ResultContainer
        {
            public List<CofounderData> cofounders { get; set; }

            public string error { get; set; }
        }
    }
}
