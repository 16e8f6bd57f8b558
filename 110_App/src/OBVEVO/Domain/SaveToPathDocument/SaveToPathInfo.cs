/*
 * Carries save options bound to camelCase JSON keys. These include single-file and zip flags, the
 * target path and extension, whether to open the result or add it to outgoing mail, and a
 * certificate serial.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.SaveToPathDocument {
    public class SaveToPathInfo
    {
        [JsonProperty("saveAsOne")]
        public bool SaveAsOne { get; set; }

        [JsonProperty("saveAsZip")]
        public bool SaveAsZip { get; set; }

        [JsonProperty("openAfterSave")]
        public bool OpenAfterSave { get; set; }

        [JsonProperty("pathToSave")]
        public string PathToSave { get; set; }

        [JsonProperty("extension")]
        public string Extension { get; set; }

        /// <summary>
        /// The JSON key is "certificate", but the value is kept as the certificate serial number
        /// string.
        /// </summary>
        [JsonProperty("certificate")]
        public string CertificateSerialNumber { get; set; }

        [JsonProperty("addToMailOut")]
        public bool AddToMailOut { get; set; }
    }
}
