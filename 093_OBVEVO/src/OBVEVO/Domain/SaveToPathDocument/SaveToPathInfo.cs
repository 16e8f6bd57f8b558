/*
 * Carries options for saving a document to disk, bound by Newtonsoft.Json to camelCase keys; the
 * four flags start false, so JSON that omits them leaves them off, while PathToSave and Extension
 * stay null.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.SaveToPathDocument
{
    public class SaveToPathInfo
    {
        [JsonProperty("saveAsOne")]
        public bool SaveAsOne { get; set; } = false;

        [JsonProperty("saveAsZip")]
        public bool SaveAsZip { get; set; } = false;

        [JsonProperty("openAfterSave")]
        public bool OpenAfterSave { get; set; } = false;

        [JsonProperty("pathToSave")]
        public string PathToSave { get; set; }

        [JsonProperty("extension")]
        public string Extension { get; set; }

        /// <summary>
        /// The JSON key is "certificate", not the C# property name, and the value is a string.
        /// </summary>
        [JsonProperty("certificate")]
        public string CertificateSerialNumber { get; set; }

        [JsonProperty("addToMailOut")]
        public bool AddToMailOut { get; set; } = false;
    }
}
