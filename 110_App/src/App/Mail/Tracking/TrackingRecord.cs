/*
 * Carries one letter's tracking details for JSON exchange, exposing its dates as formatted strings
 * while the DateTime values stay out of the JSON.
 */
namespace App.Mail.Tracking
{
    using Newtonsoft.Json;
    using OBVEVO.Domain.Mail.RPSS;
    using System;
    using global::App.Resources;

    public class TrackingRecord
    {
        [JsonProperty("rpssId")]
        public string RpssId { get; set; }

        [JsonProperty("trackNumber")]
        public string TrackNumber { get; set; }

        /// <summary>
        /// MinValue marks an unset date and is written as an empty string; any other value is
        /// formatted with a pattern from the string table. createDate and postSendedDate follow the
        /// same rule.
        /// </summary>
        [JsonProperty("updateDate")]
        public string UpdateDate { get => UpdatedAt == DateTime.MinValue ? string.Empty : UpdatedAt.ToString(StringTable.BT()); }

        /// <summary>
        /// Excluded from JSON, so only the string form above is written.
        /// </summary>
        [JsonIgnore]
        public DateTime UpdatedAt { get; set; }

        [JsonProperty("createDate")]
        public string CreateDate { get => CreatedAt == DateTime.MinValue ? string.Empty : CreatedAt.ToString(StringTable.BT()); }
        [JsonIgnore]
        public DateTime CreatedAt { get; set; }

        [JsonProperty("postSendedDate")]
        public string PostSendedDate { get => PostSendedAt == DateTime.MinValue ? string.Empty : PostSendedAt.ToString(StringTable.BT()); }
        [JsonIgnore]
        public DateTime PostSendedAt { get; set; }

        [JsonProperty("status")]
        public LetterTracking.Status Status { get; set; }

        [JsonProperty("docName")]
        public string DocName { get; set; }

        [JsonProperty("docPath")]
        public string DocPath { get; set; }

        [JsonProperty("transportDocsName")]
        public string TransportDocsName { get; set; }

        [JsonProperty("transportDocsPath")]
        public string TransportDocsPath { get; set; }
    }
}
