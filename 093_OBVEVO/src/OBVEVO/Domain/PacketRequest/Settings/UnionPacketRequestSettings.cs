/*
 * Sets the document-attachment defaults for one kind of packet request by overriding four flags
 * from the base settings: marriage/divorce certificate and child certificate are on, while spouse
 * and child passport data are off.
 */
namespace OBVEVO.Domain.PacketRequest.Settings
{
    /// <summary>
    /// Since each flag is an override, code holding a PacketRequestSettings reference sees these
    /// defaults. When Newtonsoft.Json deserializes into this type, a missing key leaves the
    /// initializer value in place.
    /// </summary>
    public class UnionPacketRequestSettings : PacketRequestSettings
    {
        /// <summary>
        /// 是否附加户主配偶信息
        /// </summary>
        [Newtonsoft.Json.JsonProperty("isAttachSpousesPassportData")]
        public override bool IsAttachSpousesPassportData { get; set; } = false;

        /// <summary>
        /// 是否附加结婚证
        /// </summary>
        [Newtonsoft.Json.JsonProperty("isAttachMarrigeDivorceCertificate")]
        public override bool IsAttachMarrigeDivorceCertificate { get; set; } = true;

        /// <summary>
        /// 是否附加儿童身份信息
        /// </summary>
        [Newtonsoft.Json.JsonProperty("isAttachChildPassportData")]
        public override bool IsAttachChildPassportData { get; set; } = false;

        /// <summary>
        /// 是否附加身产证或者出生照片
        /// </summary>
        [Newtonsoft.Json.JsonProperty("isAttachChildCertificate")]
        public override bool IsAttachChildCertificate { get; set; } = true;

    }
}
