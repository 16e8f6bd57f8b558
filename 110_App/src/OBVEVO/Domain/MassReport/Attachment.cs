/*
 * Describes one attached file by its list position, document name, full path, file name and
 * extension, all under fixed camelCase JSON keys.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.MassReport
{
    public class Attachment
    {
        [JsonProperty("numberInList")]
        public int NumberInList { get; set; }

        [JsonProperty("documentName")]
        public string DocumentName { get; set; }

        [JsonProperty("fullPath")]
        public string FullPath { get; set; }

        [JsonProperty("fileName")]
        public string FileName { get; set; }

        [JsonProperty("fileExtension")]
        public string FileExtension { get; set; }
    }
}
