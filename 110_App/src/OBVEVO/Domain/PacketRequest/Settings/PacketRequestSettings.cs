/*
 * Holds the per-request options for attachments, address choice, highlighting and font. Debtor and
 * spouse passport copies, spouse and child passport data, both post-address flags and the debtor
 * passport start false; the manager passport copy, both certificates, juridical address, court
 * act, manager sign, highlighting and death info start true. Four flags are virtual, so a subclass
 * can override them and their defaults.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest.Settings
{
    public class PacketRequestSettings
    {
        [JsonProperty("isAttachDebtorPassportCopy")]
        public bool IsAttachDebtorPassportCopy { get; set; }

        [JsonProperty("isAttachManagerPassportCopy")]
        public bool IsAttachManagerPassportCopy { get; set; } = true;

        [JsonProperty("isAttachSpousesPassportCopy")]
        public bool IsAttachSpousesPassportCopy { get; set; }

        [JsonProperty("isAttachSpousesPassportData")]
        public virtual bool IsAttachSpousesPassportData { get; set; }

        [JsonProperty("isAttachChildPassportData")]
        public virtual bool IsAttachChildPassportData { get; set; }

        /// <summary>
        /// Key and property both spell Marrige; a client must send that exact key or the default
        /// true stays.
        /// </summary>
        [JsonProperty("isAttachMarrigeDivorceCertificate")]
        public virtual bool IsAttachMarrigeDivorceCertificate { get; set; } = true;

        [JsonProperty("isAttachChildCertificate")]
        public virtual bool IsAttachChildCertificate { get; set; } = true;

        /// <summary>
        /// UseJuridicalAddress and UsePostAddress are independent, so both can be true at once;
        /// nothing here enforces a single choice.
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
        /// The default is a CSS font-family list whose first name is quoted because it contains
        /// spaces; the escaped quotes are part of the value.
        /// </summary>
        [JsonProperty("font")]
        public string FontFamily { get; set; } = "\"Times New Roman\", Times, serif";

        /// <summary>
        /// Stored as short, so a JSON value above 32767 fails to deserialize.
        /// </summary>
        [JsonProperty("fontSize")]
        public short FontSize { get; set; } = 10;
        
        [JsonProperty("isAttachDeathInfo")]
        public bool IsAttachDeathInfo { get; set; } = true;
    }
}
