/*
 * Json.NET model of a task status reply. ControlPersonTaskPoller reads StatusId to return the task
 * on Complete, and builds its error text from Id and Error otherwise. Id is nullable and stays
 * null when the reply omits it.
 */
using Newtonsoft.Json;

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
        public uint? Id { get; set; }

        [JsonProperty(PropertyName = "error")]
        public string Error { get; set; }
    }
}
