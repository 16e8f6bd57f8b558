/*
 * Extends PreambleParams with request settings and the last mail-out info, under the keys settings
 * and mailOutInfo.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.PacketRequest.Settings;

namespace OBVEVO.Domain.PacketRequest
{
    public class PacketRequestInfo: PreambleParams
    {
        [JsonProperty("settings")]
        public PacketRequestSettings Settings { get; set; }

        [JsonProperty("mailOutInfo")]
        public LastMailOutInfo MailOutInfo { get; set; }
    }
}
