/*
 * Holds one document entry as three plain string properties that Newtonsoft.Json reads and writes
 * by explicit key; none is checked, so any may stay null.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.Manager
{
    public class ManagerDocument
    {
        private string type;
        private string name;
        private string filePath;

        [JsonProperty("type")]
        public string Type
        {
            get { return this.type; }
            set { this.type = value; }
        }

        [JsonProperty("name")]
        public string Name
        {
            get { return this.name; }
            set { this.name = value; }
        }

        /// <summary>
        /// Serialized under the JSON key "path", not under the property name.
        /// </summary>
        [JsonProperty("path")]
        public string FilePath
        {
            get { return filePath; }
            set { filePath = value; }
        }
    }
}
