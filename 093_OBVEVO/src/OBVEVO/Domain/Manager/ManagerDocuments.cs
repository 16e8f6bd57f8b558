/*
 * Wraps the list of document entries under the JSON key "documents" for Newtonsoft.Json.
 */
using Newtonsoft.Json;
using System.Collections.Generic;

namespace OBVEVO.Domain.Manager
{
    public class ManagerDocuments
    {
        private List<ManagerDocument> _managerDocuments;

        /// <summary>
        /// Stays null until set or deserialized.
        /// </summary>
        [JsonProperty("documents")]
        public List<ManagerDocument> ManagerDocumentsList
        {
            get { return _managerDocuments; }
            set { _managerDocuments = value; }
        }
    }
}
