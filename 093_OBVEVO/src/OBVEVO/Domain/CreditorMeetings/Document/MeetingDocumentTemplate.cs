/*
 * Ties an action id to a document's id and display name, exchanged as JSON under the keys
 * actionId, documentId and documentName.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Document
{
    /// <summary>
    /// Шаблон документа, связанного с собранием
    /// </summary>
    public class MeetingDocumentTemplate
    {
        [JsonProperty(PropertyName = "actionId")]
        public Guid ActionId { get; set; }
        [JsonProperty(PropertyName = "documentId")]
        public Guid DocumentId { get; set; }
        [JsonProperty(PropertyName = "documentName")]
        public string DocumentName { get; set; }
    }
}
