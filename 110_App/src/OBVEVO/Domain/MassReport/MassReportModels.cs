/*
 * Defines report records and the parameters for printing one. Report carries ids, status, author,
 * a series of dates through a report's life, and flags. GenerationReport extends it with untyped
 * model, render and section payloads plus a sign string, and PacketReport extends it with a
 * creditor. Each Report date is nullable and goes through DateConverter, while Quarter's two dates
 * are non-nullable and use the serializer's default handling.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace OBVEVO.Domain.MassReport
{
    /// <summary>
    /// Print request for one procedure, identified by its ManProcId, with a template name and a
    /// confirmation flag.
    /// </summary>
    public class PrintParams
    {
        [JsonProperty("manProcId")]
        public System.Guid ManProcId { get; set; }

        [JsonProperty("template")]
        public string Template { get; set; }

        [JsonProperty("needToConfirm")]
        public bool NeedToConfirm { get; set; }
    }

    public class Report
    {
        [JsonProperty("reportId")]
        public int ReportId { get; set; }

        [JsonProperty("manProcId")]
        public System.Guid ManProcId { get; set; }

        [JsonProperty("procedureId")]
        public System.Guid ProcedureId { get; set; }

        [JsonProperty("managerId")]
        public System.Guid ManagerId { get; set; }

        [JsonProperty("procedureShortName")]
        public string ProcedureShortName { get; set; }

        [JsonProperty("debtorName")]
        public string DebtorName { get; set; }

        [JsonProperty("author")]
        public string Author { get; set; }

        /// <summary>
        /// Being nullable, an absent date stays null instead of becoming DateTime.MinValue;
        /// DateConverter governs its JSON text form.
        /// </summary>
        [JsonProperty("periodStartDate")]
        [JsonConverter(typeof(DateConverter))]
        public System.DateTime? PeriodStartDate { get; set; }

        [JsonProperty("periodEndDate")]
        [JsonConverter(typeof(DateConverter))]
        public System.DateTime? PeriodEndDate { get; set; }

        /// <summary>
        /// Non-nullable, unlike MassReportAction.ReportAction and MassReportFiltering.StatusFilter,
        /// so a missing status key leaves the enum's zero value.
        /// </summary>
        [JsonProperty("status")]
        public ReportStatus Status { get; set; }

        [JsonProperty("storedDate")]
        [JsonConverter(typeof(DateConverter))]
        public System.DateTime? StoredDate { get; set; }

        [JsonProperty("readyDate")]
        [JsonConverter(typeof(DateConverter))]
        public System.DateTime? ReadyDate { get; set; }

        [JsonProperty("approveDate")]
        [JsonConverter(typeof(DateConverter))]
        public System.DateTime? ApproveDate { get; set; }

        [JsonProperty("sentDate")]
        [JsonConverter(typeof(DateConverter))]
        public System.DateTime? SentDate { get; set; }

        [JsonProperty("creditorSentDate")]
        [JsonConverter(typeof(DateConverter))]
        public System.DateTime? CreditorSentDate { get; set; }

        [JsonProperty("fileName")]
        public string FileName { get; set; }

        [JsonProperty("hasManagerSign")]
        public bool HasManagerSign { get; set; }

        /// <summary>
        /// Holds attachments as one string rather than a typed list; the C# name AttachmentsJson
        /// differs from the key attachments.
        /// </summary>
        [JsonProperty("attachments")]
        public string AttachmentsJson { get; set; }

        [JsonProperty("reportDate")]
        [JsonConverter(typeof(DateConverter))]
        public System.DateTime? ReportDate { get; set; }

        [JsonProperty("lastChangeDate")]
        [JsonConverter(typeof(DateConverter))]
        public System.DateTime? LastChangeDate { get; set; }

        [JsonProperty("isTooEarly")]
        public bool IsTooEarly { get; set; }

        [JsonProperty("inn")]
        public string INN { get; set; }

        [JsonProperty("isAddedInBackgroundTask")]
        public bool IsAddedInBackgroundTask { get; set; }
    }

    /// <summary>
    /// Inherits every Report key, so one JSON object carries both the report fields and these
    /// generation fields.
    /// </summary>
    public class GenerationReport: Report
    {
        /// <summary>
        /// Typed as object, so it serializes with whatever runtime type it holds, and on reading
        /// Json.NET fills it with JToken structures such as JObject.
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

    /// <summary>
    /// One reporting quarter with its year, start and end bounds and display name; its dates lack
    /// DateConverter, so they use the serializer's default date format.
    /// </summary>
    public class Quarter
    {
        [JsonProperty("year")]
        public int Year { get; set; }

        [JsonProperty("startDate")]
        public System.DateTime StartDate { get; set; }

        [JsonProperty("endDate")]
        public System.DateTime EndDate { get; set; }

        [JsonProperty("quarterName")]
        public string QuarterName { get; set; }
    }
}
