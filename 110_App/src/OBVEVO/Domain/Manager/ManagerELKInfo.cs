/*
 * Carries an email and a phone with a HasData flag; a missing hasData key deserializes as false.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Manager
{
    public class ManagerELKInfo
    {
        [JsonProperty("hasData")]
        public bool HasData { get; set; }
        [JsonProperty("email")]
        public string Email { get; set; }
        [JsonProperty("phone")]
        public string Phone { get; set; }
    }
}
