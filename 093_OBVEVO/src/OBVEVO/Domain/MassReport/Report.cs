/*
 * Defines the JSON shape of one report record, and a subclass that adds inputs for generating it.
 * Every date is a nullable DateTime, so a report may lack any of them, and each is converted by
 * DateConverter instead of default Newtonsoft.Json date handling. GenerationReport inherits every
 * Report field and adds three object-typed members. When Newtonsoft.Json deserializes into those
 * members, it leaves them as JToken values such as JObject, so their shape is not checked here.
 */
using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace OBVEVO.Domain.MassReport
{
    public class Report
    {
        [JsonProperty("reportId")]
        public int ReportId { get; set; }
        [JsonProperty("manProcId")]
        public Guid ManProcId { get; set; }
        [JsonProperty("procedureId")]
        public Guid ProcedureId { get; set; }
        [JsonProperty("managerId")]
        public Guid ManagerId { get; set; }
        [JsonProperty("procedureShortName")]
        public string ProcedureShortName { get; set; }
        [JsonProperty("debtorName")]
        public string DebtorName { get; set; }
        [JsonProperty("author")]
        public string Author { get; set; }

        /// <summary>
        /// The attribute routes this date, and each later date, through DateConverter, so the text
        /// format depends on that converter.
        /// </summary>
        [JsonProperty("periodStartDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? PeriodStartDate { get; set; }
        [JsonProperty("periodEndDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? PeriodEndDate { get; set; }
        /// <summary>
        /// Unlike the status fields in the action and filter classes, this one is not nullable, so
        /// a missing key leaves the enum's default value.
        /// </summary>
        [JsonProperty("status")]
        public ReportStatus Status { get; set; }
        [JsonProperty("storedDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? StoredDate { get; set; }
        [JsonProperty("readyDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? ReadyDate { get; set; }
        [JsonProperty("approveDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? ApproveDate { get; set; }
        [JsonProperty("sentDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? SentDate { get; set; }
        [JsonProperty("creditorSentDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? CreditorSentDate { get; set; }
        [JsonProperty("fileName")]
        public string FileName { get; set; }
        [JsonProperty("hasManagerSign")]
        public bool HasManagerSign { get; set; }
        /// <summary>
        /// Kept as a raw string under the key "attachments" rather than a list of Attachment, and
        /// this property does no parsing of its own.
        /// </summary>
        [JsonProperty("attachments")]
        public string AttachmentsJson { get; set; }

        [JsonProperty("reportDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? ReportDate { get; set; }
        [JsonProperty("lastChangeDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? LastChangeDate { get; set; }

        [JsonProperty("isTooEarly")]
        public bool IsTooEarly { get; set; }
        [JsonProperty("inn")]
        public string INN { get; set; }
        [JsonProperty("isAddedInBackgroundTask")]
        public bool IsAddedInBackgroundTask { get; set; }
    }

    public class GenerationReport : Report
    {
        /// <summary>
        /// Typed as object, so any JSON token is accepted here, and the same holds for RenderConfig
        /// and SectionSettings below.
        /// </summary>
        [JsonProperty("reportModel")]
        public object ReportModel { get; set; }
        [JsonProperty("managerSign")]
        public string ManagerSign { get; set; }
        [JsonProperty("renderConfig")]
        public object RenderConfig { get; set; }
        [JsonProperty("sectionSettings")]
        public object SectionSettings { get; set; }
    }
}
