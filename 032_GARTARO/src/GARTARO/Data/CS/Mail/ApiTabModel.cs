/*
 * Carries one letter's tracking data to the page as JSON with camelCase names; the DateTime values
 * are hidden from JSON and sent as preformatted strings instead.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Mail.RPSS;
using System;

namespace GARTARO.Data.CS.Mail
{
    public class ApiTabModel
    {
        [JsonProperty("rpssId")]
        public string RpssId { get; set; }

        [JsonProperty("trackNumber")]
        public string TrackNumber { get; set; }

        private DateTime _updateDate;
        [JsonProperty("updateDate")]
        public string UpdateDateFormat => (UpdateDate != DateTime.MinValue) ? UpdateDate.ToString("dd.MM.yyyy HH:mm") : string.Empty;
        /// <summary>
        /// The getter-only format properties are written but never read back, so deserialized JSON
        /// leaves the dates unset.
        /// </summary>
        [JsonIgnore]
        public DateTime UpdateDate { get => _updateDate; set => _updateDate = value; }

        private DateTime _createDate;
        [JsonProperty("createDate")]
        public string CreateDateFormat => (CreateDate != DateTime.MinValue) ? CreateDate.ToString("dd.MM.yyyy HH:mm") : string.Empty;
        [JsonIgnore]
        public DateTime CreateDate { get => _createDate; set => _createDate = value; }

        [JsonProperty("postSendedDate")]
        public string PostSendedDateFormat => (PostSendedDate != DateTime.MinValue) ? PostSendedDate.ToString("dd.MM.yyyy HH:mm") : string.Empty;
        [JsonIgnore]
        public DateTime PostSendedDate { get; set; }

        private LetterTracking.Status _status;
        [JsonProperty("status")]
        public LetterTracking.Status Status { get => _status; set => _status = value; }

        private string _docName;
        [JsonProperty("docName")]
        public string DocName { get => _docName; set => _docName = value; }

        [JsonProperty("docPath")]
        public string DocPath { get; set; }

        [JsonProperty("transportDocsName")]
        public string TransportDocsName { get; set; }

        [JsonProperty("transportDocsPath")]
        public string TransportDocsPath { get; set; }
    }
}
