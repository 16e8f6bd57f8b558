/*
 * Adds a spouses array and an isOnlySpouses flag to the base packet request's JSON.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest
{
    public class DebtorSpousePacketRequestInfo : PacketRequestInfo
    {

        [JsonProperty("spouses")]
        public SpouseInfo[] Spouses { get; set; }

        [JsonProperty("isOnlySpouses")]
        public bool IsOnlySpouses { get; set; }
    }
}
