/*
 * Describes one scanned document by its type, name and file path, and can copy itself into a new
 * instance.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.DocumentScans
{
    /// <summary>
    /// Скан документов организации
    /// </summary>
    public class DocumentScan
    {
        [JsonProperty("type")]
        public string Type { get; set; }

        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("path")]
        public string FilePath { get; set; }

        /// <summary>
        /// Strings are immutable, so copying the three references gives a fully independent copy.
        /// </summary>
        public DocumentScan Clone()
        {
            return new DocumentScan()
            {
                Type = this.Type,
                Name = this.Name,
                FilePath = this.FilePath
            };
        }
    }
}
