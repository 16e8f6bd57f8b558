/*
 * Wraps the list of scans, serialized as "documents", and makes deep copies in which every scan is
 * cloned.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace OBVEVO.Domain.DocumentScans
{
    /// <summary>
    /// Сканы документов организации
    /// </summary>
    public class DocumentScanList
    {
        /// <summary>
        /// Starts as an empty list, but the setter below accepts any value, including null.
        /// </summary>
        private List<DocumentScan> _documentsInfo = new List<DocumentScan>();

        [JsonProperty("documents")]
        public List<DocumentScan> DocumentsList
        {
            get => _documentsInfo;
            set => _documentsInfo = value;
        }

        public DocumentScanList Clone()
        {
            var result = new DocumentScanList()
            {
                DocumentsList = new List<DocumentScan>()
            };

            // A null or empty source gives an empty list in the copy, never null.
            if (DocumentsList != null
                && DocumentsList.Count > 0)
            {
                foreach (var item in DocumentsList)
                {
                    result.DocumentsList.Add(item.Clone());
                }
            }

            return result;
        }
    }
}
