/*
 * Holds the switches for assembling a packet request, along with font settings. Property
 * initializers supply the defaults. Newtonsoft.Json builds the object through its default
 * constructor, so any key missing from the JSON keeps its initialized value.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest.Settings
{
    public class PacketRequestSettings
    {
        [JsonProperty("isAttachManagerPassportCopy")]
        public bool IsAttachManagerPassportCopy { get; set; } = true;
        [JsonProperty("isAttachDebtorPassportCopy")]
        public bool IsAttachDebtorPassportCopy { get; set; }
        [JsonProperty("isAttachSpousesPassportCopy")]
        public bool IsAttachSpousesPassportCopy { get; set; }
        /// <summary>
        /// Four attachment flags are virtual so a subclass can override them, and two of those four
        /// default to true.
        /// </summary>
        [JsonProperty("isAttachSpousesPassportData")]
        public virtual bool IsAttachSpousesPassportData { get; set; }
        [JsonProperty("isAttachMarrigeDivorceCertificate")]
        public virtual bool IsAttachMarrigeDivorceCertificate { get; set; } = true;
        [JsonProperty("isAttachChildPassportData")]
        public virtual bool IsAttachChildPassportData { get; set; }
        [JsonProperty("isAttachChildCertificate")]
        public virtual bool IsAttachChildCertificate { get; set; } = true;
        /// <summary>
        /// The juridical address defaults to on and the post address to off, and nothing in this
        /// class stops both from being true.
        /// </summary>
        [JsonProperty("useJuridicalAddress")]
        public bool UseJuridicalAddress { get; set; } = true;
        [JsonProperty("usePostAddress")]
        public bool UsePostAddress { get; set; }
        [JsonProperty("addPostAddressToRequest")]
        public bool AddPostAddressToRequest { get; set; }
        [JsonProperty("isAttachCourtAct")]
        public bool IsAttachCourtAct { get; set; } = true;
        [JsonProperty("isAttachDebtorPassport")]
        public bool IsAttachDebtorPassport { get; set; }
        [JsonProperty("isAttachManagerSign")]
        public bool IsAttachManagerSign { get; set; } = true;
        [JsonProperty("isHighlightData")]
        public bool IsHighlightData { get; set; } = true;
        /// <summary>
        /// A CSS-style font-family list: the quoted family name contains spaces, so it needs the
        /// escaped quotes, and the names after it are fallbacks.
        /// </summary>
        [JsonProperty("font")]
        public string FontFamily { get; set; } = "\"Times New Roman\", Times, serif";
        /// <summary>
        /// A short with a default of 10, and this class does not state its unit.
        /// </summary>
        [JsonProperty("fontSize")]
        public short FontSize { get; set; } = 10;
        [JsonProperty("isAttachDeathInfo")]
        public bool IsAttachDeathInfo { get; set; } = true;
    }
}
