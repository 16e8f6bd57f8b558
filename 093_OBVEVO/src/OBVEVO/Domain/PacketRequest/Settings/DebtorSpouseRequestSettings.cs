/*
 * Overrides two base settings so they serialize under explicit JSON keys, and leaves passport-data
 * attaching off by default.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest.Settings
{
    public class DebtorSpouseRequestSettings : PacketRequestSettings
    {
        [JsonProperty("isAttachSpousesPassportData")]
        public override bool IsAttachSpousesPassportData { get; set; }

        [JsonProperty("isAttachMarrigeDivorceCertificate")]
        public override bool IsAttachMarrigeDivorceCertificate { get; set; } = true;
    }
}
