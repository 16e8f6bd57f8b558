using System;
using Newtonsoft.Json;
using System.Collections.Generic;

namespace OBVEVO.Domain.DocumentScans
{
    /// <summary>
    /// Скан копии документов
    /// </summary>
    public class DocumentScanList
    {
        /// <summary>
        /// список документов
        /// </summary>
        [JsonProperty("documents")]
        public List<DocumentScan> DocumentsList { get; set; } = new List<DocumentScan>();

        /// <summary>
        /// клонирование объекта
        /// </summary>
        /// <returns></returns>
        public DocumentScanList Clone()
        {
            // Deep copy: the new list and every DocumentScan in it are new objects, so edits to
            // the copy do not reach the original.
            var newData = new DocumentScanList
            {
                DocumentsList = new List<DocumentScan>()
            };

            // A null source list still yields an empty list in the copy, never null.
            if (this.DocumentsList != null && this.DocumentsList.Count > 0)
            {
                foreach (var document in this.DocumentsList)
                {
                    // A null element in the list would throw here.
                    newData.DocumentsList.Add(document.Clone());
                }
            }

            return newData;
        }
    }

    /// <summary>
    /// Скан копия документа
    /// </summary>
    public class DocumentScan
    {
        /// <summary>
        /// тип документа
        /// </summary>
        [JsonProperty("type")]
        public string Type { get; set; }

        /// <summary>
        /// имя документа
        /// </summary>
        [JsonProperty("name")]
        public string Name { get; set; }

        /// <summary>
        /// путь к файлу в файловом хранилище
        /// </summary>
        [JsonProperty("path")]
        public string FilePath { get; set; }        

        /// <summary>
        /// Copies the three strings field by field; a new field must be added here or it is lost on
        /// clone.
        /// </summary>
        public DocumentScan Clone()
        {
            var newData = new DocumentScan
            {
                Type = this.Type,
                Name = this.Name,
                FilePath = this.FilePath
            };
            return newData;
        }
    }
}
