/*
 * An id/text pair for one address component, bound to the JSON keys id and text.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Manager.ManagerData
{
    public class ManagerAddressField
    {
        [JsonProperty("id")]
        public string Id { get; set; }
        [JsonProperty("text")]
        public string Text { get; set; }
    }
}
