/*
 * Task status record read from JSON by the lowercase keys below. Id is nullable, so a missing or
 * null id stays null instead of becoming 0.
 */
using Newtonsoft.Json;
using System;

namespace Interop.Mimelio.Subsidiary.Model
{
    public class ControlPersonTaskData
    {
        [JsonProperty(PropertyName = "statusid")]
        public ControlPersonTaskStatuses StatusId { get; set; }

        [JsonProperty(PropertyName = "statusname")]
        public string StatusName { get; set; }

        [JsonProperty(PropertyName = "datecreate")]
        public string DateCreate { get; set; }

        [JsonProperty(PropertyName = "id")]
        public Nullable<uint> Id { get; set; }

        [JsonProperty(PropertyName = "error")]
        public string Error { get; set; }
    }
}
