/*
 * Carries the message data between the form and its web page as JSON, using camelCase keys. The
 * date fields are read and written through DateConverter. A lookup by MessageNumber can refill
 * MessageDate and MessageGuidText.
 */
using Interop.Elrolor.Model;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace GARTARO.AutomationEFRSB.Models
{
    public class DataAboutMessageEfrsbModel
    {  
        [JsonProperty("messageType")]
        public MessageType MessageType { get; set; }

        [JsonProperty("arbitralDecreeType")]
        public ArbitralDecreeType ArbitralDecreeType { get; set; }

        [JsonProperty("debtorId")]
        public Guid DebtorId { get; set; }

        [JsonProperty("manProcId")]
        public Guid ManProcId { get; set; }

        /// <summary>
        /// Nullable, so a missing item is serialized as null, unlike the two non-nullable Guid ids.
        /// </summary>
        [JsonProperty("itemId")]
        public Guid? ItemId { get; set; }

        [JsonProperty("procedureName")]
        public string ProcedureName { get; set; }

        [JsonProperty("eventName")]
        public string EventName { get; set; }

        [JsonProperty("eventToolTipText")]
        public string EventToolTipText { get; set; }

        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("dateInEventName")]
        public DateTime? DateInEventName { get; set; }

        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("needOccurrenceDate")]
        public DateTime? NeedOccurrenceDate { get; set; }

        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("estimatedDate")]
        public DateTime? EstimatedDate { get; set; }

        [JsonProperty("messageTypeName")]
        public string MessageTypeName { get; set; }

        /// <summary>
        /// The lookup key in FindInfoByMessageNumber; a null or empty value blocks the search.
        /// </summary>
        [JsonProperty("messageNumber")]
        public string MessageNumber { get; set; }

        /// <summary>
        /// Overwritten with the publish date when a lookup finds the message and its date parses.
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("messageDate")]
        public DateTime? MessageDate { get; set; }

        /// <summary>
        /// Holds 32 hex digits without hyphens after a successful lookup; otherwise it keeps
        /// whatever the page sent.
        /// </summary>
        [JsonProperty("messageGuidText")]
        public string MessageGuidText { get; set; }
    }
}
