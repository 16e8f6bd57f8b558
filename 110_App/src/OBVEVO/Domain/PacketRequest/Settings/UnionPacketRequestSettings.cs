/*
 * Overrides the request's attachment flags with fixed JSON key names. Marriage/divorce and child
 * certificates default to attached, while passport data defaults to not attached.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest.Settings
{
    public class UnionPacketRequestSettings : PacketRequestSettings
    {
        [JsonProperty("isAttachSpousesPassportData")]
        public override bool IsAttachSpousesPassportData { get; set; }

        [JsonProperty("isAttachChildPassportData")]
        public override bool IsAttachChildPassportData { get; set; }

        /// <summary>
        /// Json.NET sets only keys present in the JSON, so a missing key leaves this true.
        /// </summary>
        [JsonProperty("isAttachMarrigeDivorceCertificate")]
        public override bool IsAttachMarrigeDivorceCertificate { get; set; } = true;

        [JsonProperty("isAttachChildCertificate")]
        public override bool IsAttachChildCertificate { get; set; } = true;
    }
}
