/*
 * Describes one attachment as a JSON object: its position in a list, a document name, a full path,
 * a file name and an extension, each bound by Newtonsoft.Json to the key in its attribute.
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
