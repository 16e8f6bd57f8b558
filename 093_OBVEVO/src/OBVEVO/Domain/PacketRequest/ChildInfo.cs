using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest
{
    /// <summary>
    /// Информация о детях (на которых нет суждения и ограничений)
    /// </summary>
    public class ChildInfo : RelativeInfo
    {
        /// <summary>
        /// Информация о сведетельстве
        /// </summary>
        [JsonProperty("certificate")]
        public OBVEVO.Domain.PassportDocument.CertificateInfo CertificateInfo { get; set; }

        /// <summary>
        /// Информация о доверительном управлении
        /// </summary>
        [JsonProperty("requestFoundation")]
        public FoundationInfo RequestFoundationInfo { get; set; }
    }
}
