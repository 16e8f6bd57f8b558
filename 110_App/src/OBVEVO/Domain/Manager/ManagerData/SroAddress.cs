/*
 * Plain address under English JSON keys; locality is stored in City and the address value is
 * stored in Street.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Manager.ManagerData
{
   public class SroAddress
    {
        [JsonProperty("index")]
        public string PostIndex { get; set; }
        [JsonProperty("subject")]
        public string Subject { get; set; }
        [JsonProperty("locality")]
        public string City { get; set; }
        [JsonProperty("address")]
        public string Street { get; set; }
    }
}
